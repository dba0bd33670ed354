' Computes the concepts of a termination settlement: day counts, perceptions, exemptions and
' deductions. Each method reads and writes entries of one shared concept collection, keyed by
' string codes. It fills Total, and often Exento and Gravado, and adds taxable remainders to
' accumulators such as "PGR1" and "PGR3". ProcesarCalculoFiniquito runs them in a fixed order, so
' a step can read Totals an earlier step wrote (DVAC feeds DVIG and DNOM, "42" feeds "44" and
' "44A", "56" gates "66"). The calculation methods catch their own exceptions and show them in a
' message box, so a failing step leaves its concepts half-set and the sequence goes on.
Imports LORVAVEX.Data
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

''' <summary>
''' Extends CLS_OBMEVAN with the settlement variants of its concept methods; inherited methods such
''' as p_01_Sueldo and the c_ totals are mixed in by ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_OBMEVAN_fin
    Inherits CLS_OBMEVAN
    Dim OPERACION As String
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Computes concepts "10", "11", "17" and "18" from captured hours or days, or from a captured
    ''' amount. It splits "10", "17" and "18" into exempt and taxable parts against one shared
    ''' ceiling F. Only "10", "11" and "EX10" are zeroed on entry, so "17", "18", "EX17" and "EX18"
    ''' keep their earlier Total when their Capturado flag is off. The mCONCEPTOSHrs argument is not
    ''' read here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim F As Double
                Dim factor As Integer
                ' The multiplier comes only from concept "10"'s Cap1 and is reused for "17" and
                ' "18". For example, Cap1 = 6 gives 1 and Cap1 = 10 gives 2. IIf evaluates both
                ' branches, which is harmless here because both are constants.
                factor = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 counts hours, priced at one eighth of the daily wage, doubled. For
                    ' SueldoDiario 400 and Cap1 3: 400 / 8 * 2 * 3 = 300. When both Cap1 and Cap2
                    ' are non-zero, neither branch runs and Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The ceiling is five daily units times the factor, using the UMA or the
                    ' minimum wage as Exento_UMA picks. For example, a unit of 250 with factor 1
                    ' gives F = 1250.
                    F = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor

                    ' A worker earning at or below the minimum wage gets the whole amount exempt,
                    ' and nothing is added to "PGR1" for this concept.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the amount is exempt while that half fits under F. For example,
                        ' Total 300 and F 1250 give exempt 150 and add 150 to "PGR1". With Total
                        ' 3000, half is 1500 > 1250, so exempt is 1250 and "PGR1" gets 1750.
                        If (.Item("10").Total / 2) <= (F) Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = F
                            .Item("PGR1").Total += (.Item("10").Total - F)
                            .Item("10").Exento = (F)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Triple hours are always fully taxable: SueldoDiario / 8 * 3 * Cap1, all of it
                ' added to "PGR1". For example, 400 with 2 hours gives 300. Unlike "10", a
                ' captured Cap2 is ignored.
                If .Item("11").Capturado Then
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept "17" prices Cap1 as whole days at twice the daily wage, not as hours. A
                ' Cap2 amount is taken when Cap1 is zero. Its exemption shares F with what "EX10"
                ' already used.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    F = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the room left after EX10 is available. With F 1250 and EX10 150, a
                        ' Total of 800 gives 400 + 150 = 550 <= 1250, so 400 is exempt. A Total of
                        ' 3000 gives EX17 = 1250 - 150 = 1100, and 1900 goes to "PGR1".
                        If (.Item("17").Total / 2 + .Item("EX10").Total) <= F Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = F - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = (F - .Item("EX10").Total)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    F = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * factor
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept "18" draws from the room left after both EX10 and EX17, so "17"
                        ' must be computed before "18" in this method.
                        If (.Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total) <= F Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = F - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = (F - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When EX10 and EX17 already exceed F, the subtraction goes negative and
                        ' EX18 is floored at zero.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            ' The error is only shown, not rethrown, so ProcesarCalculoFiniquito continues with
            ' whatever totals were set before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap2, as an amount, wins over Cap1 hours; hours are priced at SueldoDiario / 8 * 2. Total is
    ''' clamped at zero and then added to "PGR1" even when the concept is not captured, so any Total
    ''' already present is counted as taxable. Exento is always zero.
    ''' </summary>
    Public Function p_10B_HorasDobles_SemanaAnterior_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                If .Item("10B").Capturado Then
                    If .Item("10B").Cap2 > 0 Then
                        .Item("10B").Total = .Item("10B").Cap2
                    ElseIf .Item("10B").Cap1 > 0 Then
                        .Item("10B").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10B").Cap1
                    End If
                End If
                If .Item("10B").Total < 0 Then .Item("10B").Total = 0
                .Item("PGR1").Total += .Item("10B").Total
                .Item("10B").Exento = 0
                .Item("10B").Gravado = .Item("10B").Total - .Item("10B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDobles_SemanaAnterior_Fin : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same shape as p_10B with a triple rate: for SueldoDiario 400 and Cap1 2, 400 / 8 * 3 * 2 =
    ''' 300. Any non-negative Total, captured or preset, is added in full to "PGR1".
    ''' </summary>
    Public Function p_11B_HorasTriples_SemanaAnterior_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                If .Item("11B").Capturado Then
                    If .Item("11B").Cap2 > 0 Then
                        .Item("11B").Total = .Item("11B").Cap2
                    ElseIf .Item("11B").Cap1 > 0 Then
                        .Item("11B").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11B").Cap1
                    End If
                End If
                If .Item("11B").Total < 0 Then .Item("11B").Total = 0
                .Item("PGR1").Total += .Item("11B").Total
                .Item("11B").Exento = 0
                .Item("11B").Gravado = .Item("11B").Total - .Item("11B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_11B_HorasTriples_SemanaAnterior_Fin : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs when Cap1 or Cap2 is non-zero or the concept is captured. Cap2 counts Sundays and
    ''' bypasses every exclusion check. Cap1 is honoured only after the worker passes the type,
    ''' department, position and rest-day filters. In both paths the exempt part is one daily unit
    ''' per Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    Dim F As Double
                    If .Item("19").Cap2 <> 0 Then
                        ' Amount is Sundays times daily wage times the PrimaDominical rate. For
                        ' example, Cap2 2, SueldoDiario 400 and a rate of 0.25 give 200. With a
                        ' unit of 250, the exempt limit is 500, so all 200 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        F = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > F * .Item("19").Cap2 Then
                            .Item("EX19").Total = F * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - F * .Item("19").Cap2)
                            .Item("19").Exento = F * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr is a substring test, so a match anywhere inside the parameter
                        ' string excludes the worker. In that case Capturado is cleared and the
                        ' method exits with Total and the exempt fields as they were.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker who rests on Sunday gets no premium through the Cap1 path.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        F = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The excess over one unit per Sunday is taxable. For example, Cap1 3,
                        ' SueldoDiario 1200 and rate 0.25 give 900. With a unit of 250, the limit
                        ' is 750, so 750 is exempt and 150 goes to "PGR1".
                        If .Item("19").Total > F * .Item("19").Cap1 Then
                            .Item("EX19").Total = F * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - F * .Item("19").Cap1)
                            .Item("19").Exento = F * .Item("19").Cap1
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
    ''' Fills concept "20A" in one of three ways. A captured Cap1 counts days at the daily wage, or
    ''' Cap2 is taken as an amount. Otherwise, for any settlement key but "F09", days are accrued
    ''' since the last anniversary. For "F09", days come from a factor table. Afterwards "DVAC"
    ''' takes the day count, and concept "21" is seeded with it so the vacation premium method later
    ''' takes its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            With CONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = (.Item("20A").Cap1 * TRABAJADOR.SueldoDiario)
                    Else
                        .Item("20A").Total = (.Item("20A").Cap2)
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim saldo As Double = 0
                    ' If the termination date falls before the anniversary returned for the hire
                    ' date, the start steps back one year so the window never starts after the
                    ' termination.
                    Dim fecha As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < fecha Then fecha = DateAdd(DateInterval.Year, -1, fecha)

                    ' Day count is inclusive: an anniversary on the same day as the termination
                    ' gives plazo 1.
                    Dim plazo As Integer = DateDiff(DateInterval.Day, fecha, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1

                    ' Entitled days accrue pro rata over a 365-day year. For example, 12 entitled
                    ' days and plazo 73 give 12 / 365 * 73 = 2.4 days, worth 960 at a daily wage
                    ' of 400. saldo starts at zero, so only the accrual counts.
                    Dim factor As Double = TRABAJADOR.PrestacionVacaciones / 365

                    Dim dias As Double = saldo
                    dias += (factor * plazo)

                    Dim importe As Double = dias * TRABAJADOR.SueldoDiario
                    Dim Prima As Double = (.Item("20A").Total * (TRABAJADOR.PrestacionPrimaVacacional / 100))
                    .Item("20A").Cap1 = dias
                    .Item("20A").Total = importe
                    .Item("PGR1").Total += importe
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    ' Clearing "21" here lets the block at the end of this method seed it with the
                    ' days just computed.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Years of service are the inclusive days over 365, rounded by Math.Round,
                    ' which rounds halves to even. Zero becomes 1. For example, 913 days give 2.5
                    ' and then 2, and 100 days give 0.27, then 0, then 1.
                    Dim plazo As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                    plazo = Math.Round(plazo / 365)
                    plazo = CInt(Math.Truncate(plazo))
                    plazo = IIf(plazo <= 0, 1, plazo)

                    Dim dias As Double = 0
                    ' Only the first row of the returned table is read. A null table leaves dias
                    ' at zero, but a table with no rows makes Rows(0) throw, and the catch below
                    ' shows the message. This path does not add to "PGR1".
                    Dim tabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", plazo)
                    If Not tabla Is Nothing Then
                        Dim r As DataRow = tabla.Rows(0)
                        dias = IIf(Not IsDBNull(r.Item("VACACIONES_DIF")), r.Item("VACACIONES_DIF"), 0)
                    End If

                    .Item("20A").Cap1 = dias
                    .Item("20A").Total = dias * TRABAJADOR.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If

                ' "DVAC" mirrors the vacation days of "20A"; later steps such as p_45A and d_56
                ' add it into their day counts.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Seeding happens only when "21" has no Cap3 and is not captured. Setting
                ' Capturado True routes p_21_PRIMA_VACACIONAL_FIN_ to its captured branch with
                ' these days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the pending vacation balance. A captured Cap1 is the day balance. Otherwise, when
    ''' PagaVac is "SI", the first matching row of gdtVACACIONESSALDOS supplies balance, entitlement
    ''' and duration. Values land in Integer locals, so fractional days are rounded. The amount is
    ''' fully taxable but is not added to "PGR1" here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                Dim FINIQUITO = mFINIQUITO

                Dim Rows() As DataRow
                Dim saldo As Integer = 0
                Dim prestacion As Integer = 0
                Dim duracion As Integer = 0

                If .Item("20B").Capturado = True Then
                    saldo = .Item("20B").Cap1
                ElseIf FINIQUITO.PagaVac = "SI" Then
                    Rows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + FINIQUITO.ClaveTrabajador + "'")
                    If Rows.Length > 0 Then
                        saldo = Rows(0).Item("SALDO")
                        prestacion = Rows(0).Item("PRESTACION")
                        duracion = Rows(0).Item("DURACION")
                        .Item("20B").Cap1 = saldo
                        .Item("20B").Cap2 = prestacion
                        .Item("20B").Cap3 = duracion
                    End If
                End If

                ' These assignments run on every path. A captured entry therefore ends with Cap2
                ' and Cap3 zeroed, and a worker without a balance row gets all three at zero.
                .Item("20B").Cap1 = saldo
                .Item("20B").Cap2 = prestacion
                .Item("20B").Cap3 = duracion

                ' For example, a balance of 5 days at a daily wage of 400 gives 2000. With no
                ' balance, Total is zero.
                .Item("20B").Total = saldo * TRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Dispatches the vacation premium. The captured variant runs when "21" is captured or has a
    ''' non-zero Cap3, which includes the seeding done by p_20A_VacacionesProporcion. Otherwise the
    ''' proportional variant runs. Both variants are inherited.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                Dim PERIODO = mPERIODO
                Dim ANUALES = mCONCEPTOSANUALES
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, ANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, ANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional Christmas bonus. A captured Cap1 is taken as an amount, not as days. The
    ''' computed path counts days from the start of the termination year, or from the hire date
    ''' if that is later, up to the termination date. Key "F09" uses the fixed table instead.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)

        ' The whole Total is split against an annual ceiling at the end, and nothing is added to
        ' "PGR1" in this method.
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            conceptos = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            ' When captured with both caps at zero, the Total is forced to zero rather than left
            ' as it was.
            If conceptos.Item("30").Capturado = True Then
                If conceptos.Item("30").Cap1 <> 0 Then
                    conceptos.Item("30").Total = (conceptos.Item("30").Cap1)
                ElseIf conceptos.Item("30").Cap2 <> 0 Then
                    conceptos.Item("30").Total = (conceptos.Item("30").Cap2)
                Else
                    conceptos.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The year comes from the termination date, not from the system clock.
                    Dim fecha As Date = "01/01/" + mFINIQUITO.FechaBaja.Year.ToString

                    ' A hire date inside the termination year moves the start of the window
                    ' forward to that date.
                    If mFINIQUITO.FechaIngreso >= fecha Then
                        fecha = mFINIQUITO.FechaIngreso
                    End If

                    ' Absences of types F, P, X and S between the start and the termination reduce
                    ' the paid days. Dates use the MM/dd/yyyy form inside # marks, which
                    ' DataTable.Select reads as date literals. A missing absence table counts as
                    ' zero.
                    Dim T As DataTable = TRABAJADOR.GetAusentismos
                    Dim totalausentismosIMSS As Integer = 0
                    If Not T Is Nothing Then
                        Dim Query As String
                        Query = "(fecha_ausentismo>=#" + Format(fecha, "MM/dd/yyyy") + "#) AND " + _
                                "(fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " + _
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                        totalausentismosIMSS = T.Select(Query).Length
                    End If

                    ' Inclusive span less absences, then one more day when the termination is on
                    ' or after the start. For example, a 31-day inclusive span with 2 absences
                    ' gives 31 - 2 + 1 = 30. A termination before the start gives zero.
                    Dim dias As Integer = (DateDiff(DateInterval.Day, fecha, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1)
                    dias -= totalausentismosIMSS

                    If mFINIQUITO.FechaBaja >= fecha Then
                        dias += 1
                    Else
                        dias = 0
                    End If

                    ' Cap1 stores the equivalent days, not the span. With PrestacionAguinaldo 15
                    ' and 30 days: 15 / 365 * 30 ≈ 1.233 days, worth about 493.15 at a daily wage
                    ' of 400.
                    Dim factor As Double = TRABAJADOR.PrestacionAguinaldo / 365
                    Dim ndias As Integer = (dias)
                    Dim importe As Double = factor * ndias * TRABAJADOR.SueldoDiario

                    conceptos.Item("30").Cap1 = factor * ndias
                    conceptos.Item("30").Total = importe

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Same years-of-service rounding as p_20A (half to even, minimum 1). This
                    ' branch checks the row count before reading the first row, so an empty table
                    ' leaves ndias at zero.
                    Dim plazo As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                    plazo = Math.Round(plazo / 365)
                    plazo = CInt(Math.Truncate(plazo))
                    plazo = IIf(plazo <= 0, 1, plazo)

                    Dim ndias As Integer = 0
                    Dim tabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", plazo)
                    If Not tabla Is Nothing AndAlso tabla.Rows.Count > 0 Then
                        Dim r As DataRow = tabla.Rows(0)
                        ndias = IIf(Not IsDBNull(r.Item("AGUINALDO_DIF")), r.Item("AGUINALDO_DIF"), 0)
                    End If

                    conceptos.Item("30").Cap1 = ndias
                    conceptos.Item("30").Total = ndias * TRABAJADOR.SueldoDiario
                End If
            End If

            ' The exempt ceiling is 30 daily units less the exempt amount already accumulated this
            ' year, floored at zero. For example, unit 250 gives 7500; after 2000 already exempt,
            ' 5500 remains. A Total of 6000 then gives 5500 exempt and 500 taxable. A ceiling of
            ' zero makes it all taxable.
            Dim Tope As Double = (IIf(conceptos.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            Tope -= mANUALES.Item("EX30").AcumuladoAnual
            Tope = IIf(Tope < 0, 0, Tope)

            If conceptos.Item("30").Total > Tope And Tope > 0 Then
                conceptos.Item("EX30").Total = Tope
                conceptos.Item("30").Exento = (Tope)
                conceptos.Item("30").Gravado = conceptos.Item("30").Total - conceptos.Item("30").Exento
            ElseIf conceptos.Item("30").Total <= Tope And Tope > 0 Then
                conceptos.Item("EX30").Total = conceptos.Item("30").Total
                conceptos.Item("30").Exento = (conceptos.Item("30").Total)
                conceptos.Item("30").Gravado = conceptos.Item("30").Total - conceptos.Item("30").Exento
            ElseIf Tope = 0 Then
                conceptos.Item("EX30").Total = 0
                conceptos.Item("30").Exento = 0
                conceptos.Item("30").Gravado = conceptos.Item("30").Total - conceptos.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept "32" without touching Exento or Gravado; c_EXENTOS_INDEMNIZACION_ runs
    ''' later in the sequence. Key "F05" always goes to the last branch, even when the concept is
    ''' captured, and prices days at Cap3 instead of the daily wage. The sources are tried in order:
    ''' fixed amount, months × 30, days, then seniority days.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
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
                    ' When the amount is given, Cap1 back-computes days as the amount over the
                    ' daily wage. For example, 12000 at 400 gives 30. If no source is set, Total
                    ' and Cap1 keep their prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' For example, 3 months at a daily wage of 400 give Cap1 90 and Total
                        ' 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Here Cap3 serves as the daily rate. A zero Cap3 makes this Double
                        ' division yield an infinite or undefined Cap1 instead of raising an
                        ' error.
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
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "32A". A captured Cap1 or Cap2 is taken as an amount. Otherwise it computes
    ''' for key "F03", for 15 or more years of service, or for both, in which case the second block
    ''' overwrites the first. With neither, Total keeps its earlier value. The result always goes
    ''' whole into "PGR3" and is fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim Antiguedad As Double
            With mCONCEPTOS
                Dim Tope As Double = (IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                If mCONCEPTOS.Item("32A").Capturado = True Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else : mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    '3) En Liquidaciones por Renuncia (F03): se proporciona la antigüedad en años,
                    '   redondeando hacia arriba desde .49
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        Antiguedad = mFINIQUITO.AntiguedadDias
                        Antiguedad = Antiguedad / 365
                        ' A fraction of at least 0.49 rounds the years up; otherwise the unrounded
                        ' years are kept, not truncated. For example, 2010 days give 5.507 and
                        ' then 6, while 2000 days give 5.479, kept as is.
                        If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = (mFINIQUITO.AntiguedadDias / 365)
                        End If
                        ' Cap1 multiplies the rounded settlement years by the worker's Antiguedad
                        ' times 365, and Total prices Cap1 at the daily wage.
                        mCONCEPTOS.Item("32A").Cap1 = (Antiguedad * (mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    '4) Con 15 años o más de antigüedad
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        Antiguedad = mFINIQUITO.AntiguedadDias
                        Antiguedad = Antiguedad / 365
                        If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                            Antiguedad = Decimal.Truncate(Antiguedad) + 1
                        Else
                            Antiguedad = (mFINIQUITO.AntiguedadDias / 365)
                        End If
                        mCONCEPTOS.Item("32A").Cap1 = (Antiguedad * (mTRABAJADOR.Antiguedad * 365))

                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                ' "PGR3" is added to even when neither computing condition held, so any Total left
                ' from before is counted.
                .Item("PGR3").Total += .Item("32A").Total

                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes concept "33", with the daily base capped at twice c33 (UMA or minimum wage per
    ''' AplicaUma). A captured Cap1 is days at that capped wage, and Cap2 an amount. Otherwise it
    ''' computes for key "F03" and for 15 or more years; when both hold, the second result
    ''' overwrites the first. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim c33 As Double = (IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' For example, c33 250 caps the base at 500. A worker at 600 with Cap1 12 gets
                    ' 12 * 500 = 6000, while one at 450 gets 12 * 450 = 5400.
                    If mTRABAJADOR.SueldoDiario > (c33 * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (c33 * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else : mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim Antiguedad As Double
                '3) En Liquidaciones por Renuncia (F03) : si Paga íntegro la prima de antigüedad
                '                                         Fórmula: SD * 12 dias * Antigüedad mínimo 1 año.
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    Antiguedad = mFINIQUITO.Antiguedad
                    ' A fraction of 0.49 or more rounds the years up; otherwise they are
                    ' truncated. For example, 7.5 gives 8 and 7.3 gives 7.
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > (c33 * 2) Then
                        'Salario Mínimo
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total is base times PrimaAntiguedad days per year times rounded years,
                        ' for example 500 * 12 * 8 = 48000. Cap1 records the days per year, not
                        ' the total days.
                        mCONCEPTOS.Item("33").Total = (c33 * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad)
                    Else
                        'Salario Diario
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad)
                    End If
                End If

                '4) Con 15 años o más de antigüedad
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Antiguedad = mFINIQUITO.Antiguedad
                    If (Antiguedad - Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > (c33 * 2) Then
                        'Salario Mínimo
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (c33 * 2 * mFINIQUITO.PrimaAntiguedad * Antiguedad)
                    Else
                        'Salario Diario
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the Total. The Total is then added to "PGR1" even when not
    ''' captured, so a value left by an earlier step is taxed. p_41C_PREMIO_ASISTENCIA_CC_FIN_ later
    ''' overwrites "40B" after this addition has already happened.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap2, when non-zero, wins over Cap1 as the amount. A captured result is copied into "53E".
    ''' The Total is added to "PGR1" whether captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Cap1 as days at the daily wage and copies the result into "40B" with zero exempt. The
    ''' Total goes to "PGR1" whether captured or not.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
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
    ''' Sets the worker side of the savings fund settlement, always fully exempt. A captured entry
    ''' takes the first non-zero cap. Otherwise it uses the balance of "54" plus the current Total
    ''' of "42", so p_42_FondoAhorro must run first. "EX44" is assigned here and only added to by
    ''' p_44A, so this method must run before that one.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' A missing "54" balance leaves Total and Exento as they were, and the "42"
                    ' amount is then added on top of those values.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The company-side counterpart of p_44: balance "54A" plus the same "42" Total, or the first
    ''' non-zero cap when captured. Its exempt amount is added to "EX44" rather than assigned, so
    ''' the two methods together hold the combined exemption.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "45" from a day count, either captured (Cap2 overrides Cap1) or as daily
    ''' wage times days times a rate. The rate depends on whether the worker type starts with "S".
    ''' The exemption is then limited to a ceiling of one daily unit per paid day, including what
    ''' was already paid this month.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Dim dias As Integer
        Dim Tope As Double
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            conceptos = mCONCEPTOS
            ANUALES = mANUALES


            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            ' "DNOM" wins when both day counters are non-zero. When both are zero, dias keeps its
            ' default of zero. Seventh days and pending days are then added.
            If (conceptos.Item("DVIG").Total <> 0) And (conceptos.Item("DNOM").Total = 0) Then
                dias = (conceptos.Item("DVIG").Total)
            ElseIf conceptos.Item("DVIG").Total = 0 And conceptos.Item("DNOM").Total <> 0 Then
                dias = (conceptos.Item("DNOM").Total)
            ElseIf conceptos.Item("DVIG").Total <> 0 And conceptos.Item("DNOM").Total <> 0 Then
                dias = (conceptos.Item("DNOM").Total)
            End If

            dias = dias + conceptos.Item("SEPD").Total + conceptos.Item("DPEND").Total
            ' Thirty units divided back by 30 leave one unit per day. For example, a unit of 250
            ' and 15 days give a ceiling of 3750.
            Tope = (IIf(conceptos.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

            Tope = Tope / 30 * dias

            Dim factor As Double
            Dim total As Double = 0
            conceptos.Item("45").Total = total

            If conceptos.Item("45").Capturado Then
                total = conceptos.Item("45").Cap1
                If conceptos.Item("45").Cap2 <> 0 Then total = conceptos.Item("45").Cap2
            Else
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    factor = gPARAMS02.ValesDespensaSp
                Else
                    factor = gPARAMS02.ValesDespensaCp
                End If

                total = (TRABAJADOR.SueldoDiario * dias * factor)
            End If

            conceptos.Item("45").Total = total

            If total <> 0 And conceptos.Item("45").Cap2 = 0 Then
                If (Tope > 0) Then
                    If (total + ANUALES.Item("45").AcumuladoMensual > Tope) Then
                        total = Tope
                    End If
                End If
                ' A fraction strictly above 0.5 rounds up; exactly 0.5 rounds down. For example,
                ' 1200.5 becomes 1200 and 1200.6 becomes 1201.
                If (total - Decimal.Truncate(total)) > 0.5 Then
                    total = Decimal.Truncate(total) + 1
                Else
                    total = Decimal.Truncate(total)
                End If

                ' The exempt amount is the whole "45" Total if it, plus this month's accumulation,
                ' fits under the ceiling; otherwise it is the ceiling. The rest of "45" goes to
                ' "PGR1".
                Dim V As Double = IIf(conceptos.Item("45").Total + ANUALES.Item("45").AcumuladoMensual <= Tope, conceptos.Item("45").Total, Tope)
                conceptos.Item("EX49").Total = V
                conceptos.Item("EXEN").Total += conceptos.Item("EX49").Total
                conceptos.Item("PGR1").Total += (conceptos.Item("45").Total - conceptos.Item("EX49").Total)
                conceptos.Item("49").Exento = (V)
                conceptos.Item("49").Gravado = conceptos.Item("49").Total - conceptos.Item("49").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "45A", fully taxable and added to "PGR1". It is zeroed first, so without a
    ''' capture it contributes nothing. A captured Cap2 is an amount. Otherwise Cap1 is a monthly
    ''' amount, prorated over 30 days by the paid days and capped at 30 daily units rounded to
    ''' whole.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                Dim ANUALES = mANUALES
                Dim PERIODO = mPERIODO
                .Item("45A").Total = 0
                TRABAJADOR.LoadKardexBasico()

                Dim DIAS_MES As Double = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim dias As Double
                Dim diasanuales As Double

                ' Paid days add vacation, seventh and pending days, subtract absences and add back
                ' "DIASO". DVAC is available because p_20A_VacacionesProporcion runs earlier in
                ' the sequence.
                dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dias -= .Item("DAUS").Total
                dias += .Item("DIASO").Total


                diasanuales = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                diasanuales -= ANUALES.Item("DAUS").AcumuladoMensual
                diasanuales += ANUALES.Item("DIASO").AcumuladoMensual

                Dim Tope As Double
                Tope = (IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                Tope = Math.Round(Tope, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' For example, a monthly Cap1 of 3000 and 12 days give 3000 / 30 * 12 =
                        ' 1200. With a unit of 250 the cap is 7500, so nothing is cut.
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * dias
                        If .Item("45A").Total > Tope Then .Item("45A").Total = Tope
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
    ''' Sets concept "49Y" from the first non-zero captured cap or, when not captured, from balance
    ''' "64". A missing balance leaves Total untouched. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry changes "49Z", taking the first non-zero of Cap1, Cap2 and Cap3.
    ''' Otherwise Total keeps its prior value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable hook that hands the whole tax calculation to CalculaISRFiniquitoIncisoC. The
    ''' subsidy flag comes from the settlement record in ProcesarCalculoFiniquito.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise "53" mirrors the "45" Total, with a negative Total read as
    ''' zero.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
    ''' The uncaptured refund is balance "54", plus "54A" (zero when missing), plus twice the
    ''' current "42" Total, minus the annual "54B" accumulation. For example, 5000 + 5000 + 2 * 200
    ''' - 1000 = 9400. The doubling matches p_44 and p_44A each adding "42" once. Without a "54"
    ''' balance, Total is untouched.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Accumulado As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                Dim conceptos = mCONCEPTOS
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
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (conceptos.Item("42").Total * 2) - Accumulado
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing credit deduction "56". It is called only when "DVIG" is positive. A
    ''' captured entry takes the first non-zero cap. When Tipo_mov_infonavit is 1, the deduction is
    ''' zero. Otherwise the credit type picks a percentage of integrated wage, a monthly value
    ''' prorated by calendar days, or a bimonthly formula. Credit types outside the four listed
    ''' leave Total as it was.
    ''' </summary>
    Public Function d_56_CreditoInfonavitFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim concepto As CLS_CONCEPTO
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim dias As Double
        Dim diasdelmes As Double
        Dim ValorUMA As Double
        Dim SueldoEnUmas As Double
        Dim Rows() As DataRow
        Dim factor As Double = 0
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            diasdelmes = DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            concepto = mCONCEPTOS.Item("56")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else : concepto.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If (mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.PorcentajeSueldoIntegrado Or
                        mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.VsmPorSueldoIntegrado Or
                        mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.DsPorSueldoIntegrado Or
                        mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.PorcentajeSueldoIntegrado13) Then

                        ' Proportional credits start from DiasCalculoInfonavit and subtract
                        ' absences and disabilities recorded since the credit started, flooring at
                        ' zero. Other credits add up worked, vacation, paid-leave, pending and
                        ' seventh days.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            dias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim query As String
                            Dim total As Integer
                            query = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " + _
                                    "(fha194>='" + Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(PERIODO.FechaFinal, "dd/MM/yyyy") + "') and " + _
                                    "(tipo IN ('F','O','P','R','S'))"
                            Rows = gdtFALTAS.Select(query)
                            total = Rows.Length

                            query = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and " + _
                                    "(FECHA>='" + Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(PERIODO.FechaFinal, "dd/MM/yyyy") + "') and " + _
                                    "(tipo in ('I','M','T'))"
                            Rows = gdtINCAPACIDADES.Select(query)
                            total += Rows.Length

                            dias -= total
                            If dias <= 0 Then dias = 0
                        Else
                            dias = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total)
                        End If

                        If mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.PorcentajeSueldoIntegrado Or mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.PorcentajeSueldoIntegrado13 Then
                            If TRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                ValorUMA = (IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                SueldoEnUmas = TRABAJADOR.SueldoIntegrado / ValorUMA
                                ' The integrated wage is expressed in daily units to find its band
                                ' in gdtDESCUENTOsINFONAVIT. A credit value of 20, 25 or 30 picks
                                ' the matching column; any other value is used directly as the
                                ' percentage. When no band matches, factor stays zero and so does
                                ' the deduction.
                                Rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " + CStr(SueldoEnUmas) + " AND Rango_superior >= " + CStr(SueldoEnUmas))
                                If Rows.Length > 0 Then
                                    If TRABAJADOR.ValorCredito = 20 Then
                                        factor = Rows(0).Item("20%")
                                    ElseIf TRABAJADOR.ValorCredito = 25 Then
                                        factor = Rows(0).Item("25%")
                                    ElseIf TRABAJADOR.ValorCredito = 30 Then
                                        factor = Rows(0).Item("30%")
                                    Else : factor = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                factor = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, factor 20, integrated wage 500 and 15 days give 20 *
                            ' 500 * 15 / 100 = 1500.
                            concepto.Total = ((factor * (mTRABAJADOR.SueldoIntegrado * dias)) / 100)
                            Dim SD = mTRABAJADOR.SueldoIntegrado
                            Dim X = factor / 100
                        ElseIf mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.VsmPorSueldoIntegrado Then
                            ' The monthly value is prorated by the calendar days of the month the
                            ' period starts in. For example, 3100 over 31 days times 15 days gives
                            ' 1500.
                            concepto.Total = ((mTRABAJADOR.ValorCredito / diasdelmes) * dias)
                            Dim SD = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = gTipoCreditoInfonavit.DsPorSueldoIntegrado Then
                            Dim umi As Double = (IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' Twice the monthly amount is spread over the bimester days, and
                            ' absences are added back to the days. For example, 250 * 10 * 2 / 61
                            ' * 15 ≈ 1229.5.
                            concepto.Total = (umi * mTRABAJADOR.ValorCredito * 2) / (PERIODO.Dias_Bim) * (dias + mCONCEPTOS.Item("DAUS").Total)
                            Dim SD = (umi * mTRABAJADOR.ValorCredito) / 30
                        End If
                    End If
                Else
                    concepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitFIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Zeroes "58" and then takes a captured Cap1, or computes only when "DVIG" is non-zero. VB's
    ''' And binds tighter than Or, so the first test is either "category S, non-zero fixed amount
    ''' and company outside the listed keys", or "company 005 with branch other than 005". Workers
    ''' of category S that fail it pay 3% of their daily wage per day.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim Tope As Double
        Try
            conceptos = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            Tope = (IIf(conceptos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            conceptos.Item("58").Total = 0

            If conceptos.Item("58").Capturado = True Then
                conceptos.Item("58").Total = conceptos.Item("58").Cap1
            Else
                If conceptos.Item("DVIG").Total <> 0 Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009") Or (TRABAJADOR.ClaveCompania.Trim = "005") And TRABAJADOR.ClaveSucursal.Trim <> "005" Then
                        conceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Days are worked plus pending minus absences. For example, 400 * 0.03 *
                        ' 14 = 168.
                        Dim days As Double = conceptos.Item("DVIG").Total + conceptos.Item("DPEND").Total - conceptos.Item("DAUS").Total
                        conceptos.Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * days
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUAL = mANUALES
            Dim TRABAJADOR = mTRABAJADOR

            ' Only for companies "009" or "012", category "S" and at least one paid day. A
            ' captured Cap1 wins. Otherwise the month's total is topped up to 69: with 40 already
            ' deducted, 29 is charged. When 69 or more is already reached, Total is left as it
            ' was.
            If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And conceptos.Item("DNOM").Total >= 1) Then
                If conceptos.Item("58A").Capturado = True Then
                    conceptos.Item("58A").Total = conceptos.Item("58A").Cap1
                ElseIf mANUAL.Item("58A").AcumuladoMensual < 69 Then
                    conceptos.Item("58A").Total = 69 - mANUAL.Item("58A").AcumuladoMensual
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            conceptos = mCONCEPTOS
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS
            mANUAL = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            ' Same rule as d_58A with a monthly total of 5. For example, 2 already deducted gives
            ' 3, while 5 or more leaves Total untouched.
            If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And conceptos.Item("DNOM").Total >= 1) Then
                If conceptos.Item("58B").Capturado = True Then
                    conceptos.Item("58B").Total = conceptos.Item("58B").Cap1
                ElseIf mANUAL.Item("58B").AcumuladoMensual < 5 Then
                    conceptos.Item("58B").Total = 5 - mANUAL.Item("58B").AcumuladoMensual
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUAL = mANUALES

            ' The deduction applies only when "56" has a Total, which is why the sequence runs
            ' d_56 first. A captured entry takes the first non-zero cap. Otherwise the bimester is
            ' topped up to PolizaSeguroInfonavit, and reaching it yields zero.
            If conceptos.Item("56").Total <> 0 Then
                If conceptos.Item("66").Capturado = True Then
                    If conceptos.Item("66").Cap1 <> 0 Then
                        conceptos.Item("66").Total = conceptos.Item("66").Cap1
                    ElseIf conceptos.Item("66").Cap2 <> 0 Then
                        conceptos.Item("66").Total = conceptos.Item("66").Cap2
                    ElseIf conceptos.Item("66").Cap3 <> 0 Then
                        conceptos.Item("66").Total = conceptos.Item("66").Cap3
                    Else
                        conceptos.Item("66").Total = conceptos.Item("66").Cap1
                    End If
                Else
                    If mANUAL.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        conceptos.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUAL.Item("66").AcumuladoBimestral
                    Else
                        conceptos.Item("66").Total = 0
                    End If
                End If
            Else
                conceptos.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets "99"; otherwise its Total is kept.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives paid days "DNOM". A captured DNOM also forces "DVIG" to the same count, and a
    ''' captured DVIG is copied as is. With PagoVigencia "SI", days are DiasTrabajados - DVAC +
    ''' SEPD, because the subtracted locals are still zero there. Otherwise absence counters are
    ''' mirrored into Cap1 and summed into "DAUS", and that sum is subtracted. The result never goes
    ''' below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNominaFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL_RESTAR As Double = 0
        Dim DiasDeAntiguedad As Double = 0
        Dim TOTAL_SUMAR As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            conceptos = mCONCEPTOS

            If conceptos.Item("DNOM").Capturado = True Then
                conceptos.Item("DNOM").Total = conceptos.Item("DNOM").Cap1
                conceptos.Item("DVIG").Total = conceptos.Item("DNOM").Cap1

            ElseIf conceptos.Item("DVIG").Capturado = True Then
                conceptos.Item("DNOM").Total = conceptos.Item("DVIG").Total
            Else

                If gPARAMS02.PagoVigencia = "SI" Then
                    conceptos.Item("DNOM").Total = (TRABAJADOR.DiasTrabajados - conceptos.Item("DVAC").Total)
                    TOTAL_SUMAR = conceptos.Item("DNOM").Total
                    conceptos.Item("DNOM").Total = TOTAL_SUMAR - (TOTAL_RESTAR + DiasDeAntiguedad) + conceptos.Item("SEPD").Total
                Else
                    TOTAL_SUMAR = (TRABAJADOR.DiasTrabajados) + conceptos.Item("SEPD").Total
                    ' For example, 15 worked days, 0 seventh days, 2 vacation days and 0
                    ' paid-leave days give 13. Absences F 1 and INCAP 2 then make DAUS 3 and DNOM
                    ' 10.
                    TOTAL_RESTAR = (conceptos.Item("DVAC").Total + conceptos.Item("DIASC").Total)

                    DiasDeAntiguedad = conceptos.Item("DIASF").Total + conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total + conceptos.Item("DIASO").Total + conceptos.Item("DIASP").Total + conceptos.Item("DIASR").Total + conceptos.Item("DIASS").Total

                    conceptos.Item("DNOM").Total = TOTAL_SUMAR - (TOTAL_RESTAR)

                    If conceptos.Item("DNOM").Total < 0 Then conceptos.Item("DNOM").Total = 0

                    conceptos.Item("DIASF").Cap1 = conceptos.Item("DIASF").Total
                    conceptos.Item("DINCAP").Cap1 = conceptos.Item("DINCAP").Total
                    conceptos.Item("DIASM").Cap1 = conceptos.Item("DIASM").Total
                    conceptos.Item("DIAST").Cap1 = conceptos.Item("DIAST").Total
                    conceptos.Item("DIASO").Cap1 = conceptos.Item("DIASO").Total
                    conceptos.Item("DIASP").Cap1 = conceptos.Item("DIASP").Total
                    conceptos.Item("DIASR").Cap1 = conceptos.Item("DIASR").Total
                    conceptos.Item("DIASS").Cap1 = conceptos.Item("DIASS").Total

                    conceptos.Item("DAUS").Cap1 = (conceptos.Item("DINCAP").Cap1 + conceptos.Item("DIASM").Cap1 + conceptos.Item("DIAST").Cap1 + conceptos.Item("DIASF").Cap1 + conceptos.Item("DIASO").Cap1 + conceptos.Item("DIASP").Cap1 + conceptos.Item("DIASR").Cap1 + conceptos.Item("DIASS").Cap1)
                    conceptos.Item("DAUS").Total = (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total + conceptos.Item("DIASF").Total + conceptos.Item("DIASO").Total + conceptos.Item("DIASP").Total + conceptos.Item("DIASR").Total + conceptos.Item("DIASS").Total)
                    conceptos.Item("DAUS").Total = (conceptos.Item("DIASF").Total + conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total + conceptos.Item("DIASO").Total + conceptos.Item("DIASP").Total + conceptos.Item("DIASR").Total + conceptos.Item("DIASS").Total)

                    conceptos.Item("DNOM").Total = conceptos.Item("DNOM").Total - conceptos.Item("DAUS").Total
                End If

            End If

            If conceptos.Item("DNOM").Total < 0 Then conceptos.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise worked days exclude vacation, paid leave and the DPXP, DMAT
    ''' and DDEF counters. With PagoVigencia "NO", a period category starting with "Q" and 15 or
    ''' more listed absence days, the count is set to 15. For example, 15 worked days with 2
    ''' vacation days give 13. The result is floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS

        Dim TVac As Double = 0
        Dim tDnom As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            conceptos = mCONCEPTOS

            If conceptos.Item("DVIG").Capturado = True Then
                conceptos.Item("DVIG").Total = conceptos.Item("DVIG").Cap1
            Else
                TVac = (conceptos.Item("DVAC").Total + conceptos.Item("DIASC").Total + conceptos.Item("DPXP").Total + conceptos.Item("DMAT").Total + conceptos.Item("DDEF").Total)
                tDnom = (conceptos.Item("DIASF").Total + conceptos.Item("DIASO").Total + conceptos.Item("DIASP").Total + conceptos.Item("DIASR").Total + conceptos.Item("DIASS").Total)
                conceptos.Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - (TVac))
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(PERIODO.Categoria, 1, 1) = "Q" And tDnom >= 15) Then
                    conceptos.Item("DVIG").Total = 15
                End If
                If conceptos.Item("DVIG").Total < 0 Then conceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability days of type 'I' in the worker's absence table. The window is the cut
    ''' dates when TipoCorteIncapacidades is "A", otherwise the period dates. Its start moves to
    ''' FechaUltimoMov when that date falls inside. A missing table gives zero. Unlike DIASM and
    ''' DIAST, this count is made whatever PagoVigencia holds.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            conceptos = mCONCEPTOS
            PERIODO = mPERIODO
            Dim fecha1 As Date
            Dim fecha2 As Date
            Dim T As DataTable
            Dim Query As String
            Dim totalausentismosIMSS As Integer = 0

            If conceptos.Item("DINCAP").Capturado = True Then
                conceptos.Item("DINCAP").Total = conceptos.Item("DINCAP").Cap1
            Else

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fecha1 = PERIODO.FechaCorteInicial
                    fecha2 = PERIODO.FechaCorteFinal
                Else
                    fecha1 = PERIODO.FechaInicial
                    fecha2 = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= fecha1) And (TRABAJADOR.FechaUltimoMov <= fecha2) Then
                    fecha1 = TRABAJADOR.FechaUltimoMov
                End If

                T = TRABAJADOR.GetAusentismos
                If Not T Is Nothing Then
                    Query = "(fecha_ausentismo>=#" + Format(fecha1, "MM/dd/yyyy") + "#) AND " + _
                            "(fecha_ausentismo<=#" + Format(fecha2, "MM/dd/yyyy") + "#) AND " + _
                            "(tipo_ausentismo IN ('I'))"
                    totalausentismosIMSS = T.Select(Query).Length
                End If

                conceptos.Item("DINCAP").Total = totalausentismosIMSS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'M' rows of gdtINCAPACIDADES in the same kind of window, capped at 6 for payroll type
    ''' "1". It runs only when PagoVigencia is "NO"; otherwise uncaptured values are left untouched.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidadFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim total As Integer = 0

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            conceptos = mCONCEPTOS

            If conceptos.Item("DIASM").Capturado = True Then
                conceptos.Item("DIASM").Total = conceptos.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim query As String
                    Dim fecha1 As Date
                    Dim fecha2 As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= fecha1) And (TRABAJADOR.FechaUltimoMov <= fecha2) Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    query = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and " + _
                               "(FECHA>='" + Format(fecha1, "dd/MM/yyyy") + "' and FECHA<='" + Format(fecha2, "dd/MM/yyyy") + "') and " + _
                               "(clasificacion ='M')"
                    total = gdtINCAPACIDADES.Select(query).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And total > 6 Then total = 6
                    conceptos.Item("DIASM").Cap1 = total
                    conceptos.Item("DIASM").Total = total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidadFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as the maternity count but for classification 'T', also capped at 6 for payroll type
    ''' "1" and skipped when PagoVigencia is not "NO".
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRTFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim total As Integer = 0

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            conceptos = mCONCEPTOS

            If conceptos.Item("DIAST").Capturado = True Then
                conceptos.Item("DIAST").Total = conceptos.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim query As String
                    Dim fecha1 As Date
                    Dim fecha2 As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= fecha1) And (TRABAJADOR.FechaUltimoMov <= fecha2) Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    query = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and " + _
                               "(FECHA>='" + Format(fecha1, "dd/MM/yyyy") + "' and FECHA<='" + Format(fecha2, "dd/MM/yyyy") + "') and " + _
                               "(clasificacion ='T')"
                    total = gdtINCAPACIDADES.Select(query).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And total > 6 Then total = 6
                    conceptos.Item("DIAST").Cap1 = total
                    conceptos.Item("DIAST").Total = total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRTFIN : " + ex.Message)
        End Try
    End Function

    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim total As Integer = 0

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            conceptos = mCONCEPTOS

            If conceptos.Item("DIASF").Capturado = True Then
                conceptos.Item("DIASF").Total = conceptos.Item("DIASF").Cap1
            Else
                ' Counts type 'F' rows within the window dates, capped at 6 for payroll type "1".
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim query As String
                    Dim fecha1 As Date
                    Dim fecha2 As Date

                    ' This window follows TipoCorteAusentismo, not the disability cut setting used
                    ' by the other counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= fecha1) And (TRABAJADOR.FechaUltimoMov <= fecha2) Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    query = "(cve146='" + TRABAJADOR.Clave + "') and " + _
                            "(fha194>='" + Format(fecha1, "dd/MM/yyyy") + "' and fha194<='" + Format(fecha2, "dd/MM/yyyy") + "') and " + _
                            "(tipo='F')"
                    total = gdtFALTAS.Select(query).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And total > 6 Then total = 6
                    conceptos.Item("DIASF").Cap1 = total
                    conceptos.Item("DIASF").Total = total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A non-zero Cap1 or a capture wins. With PagoConfianza, a non-"SA" worker in a month-end
    ''' period of 15 or more days who worked over 15 days gets 15 - DVAC: 16 worked days and 3
    ''' vacation days give 12. Every other case gets DiasTrabajados - DVAC, floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (conceptos.Item("DVIG").Cap1 <> 0) Or conceptos.Item("DVIG").Capturado = True Then
                conceptos.Item("DVIG").Total = conceptos.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza = True Then
                If TRABAJADOR.TipoTrabajador.Trim <> "SA" And Periodo.IsMesFin Then
                    If Periodo.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                        conceptos.Item("DVIG").Total = 15 - conceptos.Item("DVAC").Total
                    Else
                        conceptos.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - conceptos.Item("DVAC").Total
                    End If
                Else : conceptos.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - conceptos.Item("DVAC").Total
                End If
            Else
                conceptos.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - conceptos.Item("DVAC").Total
            End If
            If conceptos.Item("DVIG").Total < 0 Then conceptos.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            conceptos = mCONCEPTOS
            PERIODO = mPERIODO
            Dim MesAcumula As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString()) - 1
            Dim Ejercicio As Integer = CInt(PERIODO.FechaCorteFinal.Year.ToString())

            If MesAcumula <= 0 Then
                MesAcumula = 12
                Ejercicio = Ejercicio - 1
            End If

            Dim fechainicioausentismos As Date = CDate("23/" + CStr(MesAcumula) + "/" + CStr(Ejercicio))
            Dim fechafinausentismos As Date = CDate("22/" + PERIODO.FechaCorteFinal.Month.ToString() + "/" + PERIODO.FechaCorteFinal.Year.ToString())

            Dim totalausentismosIMSS As Integer = 0

            Dim T As DataTable = TRABAJADOR.GetAusentismos
            If Not T Is Nothing Then
                Dim Query As String
                ' Absences of types F, I, O, P, R, S and PE between the period cut dates make up
                ' "DAUS", and that count is subtracted from "DVIG" with a floor of zero. Calling
                ' this after a DVIG step would subtract absences a second time from any count that
                ' already excludes them.
                Query = "(fecha_ausentismo>=#" + Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND " + _
                        "(fecha_ausentismo<=#" + Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " + _
                        "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                totalausentismosIMSS = T.Select(Query).Length
            End If
            conceptos.Item("DAUS").Total = 0

            conceptos.Item("DAUS").Total = totalausentismosIMSS

            With conceptos.Item("DVIG")
                .Total -= conceptos.Item("DAUS").Total
                If conceptos.Item("DVIG").Total < 0 Then conceptos.Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and books the rounding in "REDO", added to deductions
    ''' so PERC - DEDU still equals TOTA. For example, net 1234.56 gives TOTA 1235 and REDO -0.44,
    ''' lowering DEDU by 0.44. Math.Round rounds halves to even, so 1234.5 becomes 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim REDO As Double = .Item("TOTA").Total - TOTA
                REDO = Math.Round(REDO, 2)

                .Item("REDO").Total = REDO
                .Item("TOTA").Total = TOTA

                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exemption split of the severance concepts to EXENTOS_INDEMNIZACION_G_. The
    ''' sequence calls it after concepts 32 through 33 are computed.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full settlement for one worker against one shared concept collection. It goes from
    ''' day counters, to perceptions and their exemptions, to totals, tax and deductions, and ends
    ''' with provisions and final totals. Reordering calls changes results, because most steps read
    ''' Totals written earlier. Unlike the other methods, this one rethrows after showing the error.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mFINIQUITO As CLS_FINIQUITO,
                                 ByVal LiqPrestamos As Boolean)
        Try
            ' Absence and leave counters come first, because DVIG and DNOM subtract them.
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                              '#DAF
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  '#DEG
            c_DIASM_DiasIncapacidadMaternidadFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIAST_DiasIncapacidadRTFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DMAT_DiasMatrimonio(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDEF_DiasDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '#DPD
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '#DPXV
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG is computed before DNOM, because a captured DVIG is copied into DNOM.
            c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '#DVG
            c_DNOM_DiasDeNominaFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          '#DIAS A PAGAR
            ' The seventh-day counter exists only for weekly periods; other categories keep
            ' whatever SEPD held.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      '#SEP

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'Septimo Dia 
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'FALTA INJUSTIFICADA
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'INCAPACIDAD ENF
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'INCAPACIDAD MATERNIDAD
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'INCAPACIDAD RIESGO TRABAJO
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'PermisoSolidario
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'PermisoSinSueldo
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'Retardos
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'Suspensiones
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'PermisoConSueldo
            p_02S_PermisoDefunsion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           'Permiso por Defunsión
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'COMISIONES
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'CUARTO EXTRAS
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'REMBOLSO INFONAVIT
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'COMPENSACION RETARDOS
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'COMPENSACION EXTRAORDINARIO
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                                     'HRS EXTRAS
            p_10B_HorasDobles_SemanaAnterior_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_11B_HorasTriples_SemanaAnterior_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                                     'HRS EXTRAS
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'COMPENSACION SALARIO
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'COMPENSACION SALARIO
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'COMPENSACION EJECUTIVA
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               '#CR
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                    '#TD
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               '#DFC
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 21 because it seeds concept "21" and sets "DVAC" for later day
            ' counts.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          'P_VAC
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                          '#PP
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            'grat
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     '#FF
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     '#INC
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                   '#AR
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)   'INDEMNIZACION DESPIDO INJUSTIFICADO
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)   'INDEMNIZACION 20 DIAS POR AÑO
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'GRATIFICACION POR RETIRO
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO) 'PRIMA DE ANTIGÜEDAD
            ' The severance exemption runs after 32, 32A, 32B and 33 have their Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     'Exentos de la INDEMNIZACION
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'PREMIO A LA PUNTUALIDAD
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'PREMIO A LA PUNTUALIDAD
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'PREMIO A LA ASISTENCIA
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)      'PREMIO A LA ASISTENCIA
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'PREMIO ASISTENCIA PERFECTA
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'PREMIO ASISTENCIA CENTRO DE COSTOS
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Both fund settlements read "42", computed just above. 44 assigns EX44 and 44A adds
            ' to it, so this order must hold.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                           'FONDO DE AHORRO
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                           'FONDO DE AHORRO

            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'VALES
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              '#SPI
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                            '#ASN
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                          'AJUSTE
            ' Perception, exempt and taxable totals are built before the deductions and the tax
            ' step that depend on them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                  'PERCEPCIONES
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               'EXENTOS
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                           'PERCEPCION GRAVADA
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The subsidy flag comes from the settlement record, not from the period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)  'CALCULO DEL ISPT
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                         'CALCULO DEL IMSS
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                                'CALCULO DE FONDO DE AHORRO
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                             '#PAL
            ' The housing credit is computed only when there are worked days. d_66 below is gated
            ' the same way and also needs "56" to have a Total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavitFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                             '#DMO
            d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                    'DVI
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                 '#DAS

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
            ' Perceptions are summed again after the provisions, followed by the deduction totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
            ' Rethrowing lets the caller stop or mark this worker as failed. Failures inside the
            ' methods of this class that have their own Try blocks never reach this handler.
            Throw
        End Try
    End Sub

End Class
