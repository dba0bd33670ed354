' Computes a set of payroll perception concepts for one worker and one period by reading and
' writing entries of the keyed concept collection mCONCEPTOS, looked up by code strings such as
' "05", "10" or "PGR1". Each public function fills or resets a concept's Total and then splits it
' into Exento and Gravado. Several also add into the shared accumulator concepts "PGR1", "PGR2"
' and "EXEN" with +=, so those accumulators keep whatever value they held before the call. The
' overtime routine first merges the incoming overtime records into one summary per week. For each
' week it calls the private helpers, which return arrays of amounts, and carries an exemption cap
' (MontoMinimas) and a running exempt sum (AcumEx) through double hours, holidays, rest days and
' fixed hours, in that order. Every function catches its own exceptions and shows them in a
' message box instead of rethrowing; the public ones never assign a return value, so they return
' Nothing.
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO
    ''' <summary>
    ''' Pending days are taken from the first source that applies: the captured day count of
    ''' "DPEND", then a captured amount on "05", then, for Operacion "N" only, a day count derived
    ''' from dates. Example: FechaUltimoMov of the 10th and a period starting on the 16th gives 6
    ''' days; with SueldoDiario 300, "05".Total becomes 1800.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) As Object
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so when no branch below applies the concept ends with
                ' a Total, Exento and Gravado of 0.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' "05".Cap1 receives the day count while its Total holds the money amount.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' In this branch Cap1 of "05" is used as an amount, not as days, and "DPEND" stays
                ' at 0.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If Operacion.Trim = "N" Then
                        ' Applies only when the worker had no perception in the previous period
                        ' and the last movement code is "A" or "R".
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall inside the previous period, with both
                            ' ends inclusive; otherwise nothing is paid.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement date later than the period start would give a
                                ' negative count, so the count is clamped to 0.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With no movement code, the hiring date replaces the movement date
                            ' under the same range test.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                'Resulta que cuando el periodo es semanal, hay momentos donde el fin de periodo especialmente supera el ultimo quincenal
                                'Y anteriormente nos aplicaron una regla comercial, por lo cual existe algunos quincenales en que muy pocos días de ultimo periodo se han colado
                                'al proceso semanal anterior, para tratar de tener parejo el proceso,  se ha tomado un criterio de interpretacion solo para el caso de un 
                                'trabajador sea de ingreso en reaingreso en el periodo anterior de quincena, inmediatamente anterior al primer semanal, que en su calculo 
                                'se considere su prima vacacional únicamente al rango de dias, y no al final del periodo anterior quincenal
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' "05" is fully taxable: Exento is always 0, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When a value was captured it replaces Total; otherwise Total keeps whatever it already held.
    ''' The whole amount is always exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount replaces Total, the whole amount is taxable, and it is added to "PGR1"; a
    ''' second call in the same run adds it again.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as the previous function, for concept "08": the captured value replaces Total, all
    ''' of it is taxed and it is added to "PGR1".
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tops up concept "31" to a floor of 16 times the daily UMA or minimum wage, chosen by
    ''' AplicaUma. Example: a daily base of 100 gives Mox 1600, and "31".Total of 1200 gives "08A"
    ''' 400. When "31" is 0 or at least 1600, "08A" stays 0. This relies on "31" having been
    ''' computed earlier.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim Mox As Double
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Mox = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    If .Item("31").Total <> 0 AndAlso .Item("31").Total < Mox Then
                        .Item("08A").Total = Mox - .Item("31").Total
                    End If
                End If
                ' Unlike "07" and "08", this amount goes into the "PGR2" accumulator and is fully
                ' taxable.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when overtime records were supplied. It resets "10", "EX10" and "11" Totals, but
    ''' the Cap1 values and the "17", "18", "10C", "EX17" and "EX18" figures are added with += and
    ''' are not reset here, so their starting values carry into the result.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If mCONCEPTOSHrs Is Nothing = False Then
            Try
                Dim cCategoria As String
                With mPERIODO
                    cCategoria = .Categoria
                End With
                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    .Item("11").Total = 0
                    Dim vExcenta As Integer
                    Dim HorasExt() As Double
                    Dim HorasTrp() As Double
                    Dim HorasFij() As Double
                    Dim Descanso() As Double
                    Dim Festivos() As Double
                    Dim nExentos As Double
                    Dim AcumEx As Double
                    Dim Exentas As Double
                    AcumEx = 0

                    Dim TiempoExtra As CLS_TIEMPoEXTRA
                    Dim TiempoSemana As CLS_TIEMPoEXTRA
                    Dim mSemanasHrs As CLS_TIEMPoEXTRA_COLLECTION
                    mSemanasHrs = New CLS_TIEMPoEXTRA_COLLECTION

                    ' Clave ends as the count of raw records, not of weeks, and is passed to the
                    ' helpers as nExentos.
                    Dim Clave As Integer = 0
                    'Vamos a resumir todas las semanas obtenidas
                    Dim SemanaLeida As Integer
                    ' The merge assumes records of the same week arrive one after another: a new
                    ' summary starts whenever Semana differs from the previous record. Because
                    ' SemanaLeida starts at 0, a first record with Semana 0 would be looked up by
                    ' key before any summary exists.
                    For Each TiempoExtra In mCONCEPTOSHrs
                        Clave += 1
                        If TiempoExtra.Semana <> SemanaLeida Then
                            TiempoSemana = New CLS_TIEMPoEXTRA With {.ClaveConcepto = TiempoExtra.Semana.ToString}
                        Else
                            TiempoSemana = mSemanasHrs.Item(TiempoExtra.Semana.ToString)
                        End If
                        With TiempoSemana
                            .DescansoActuales += TiempoExtra.DescansoActuales
                            .DescansoAnteriores += TiempoExtra.DescansoAnteriores
                            .DescansoTotal += TiempoExtra.DescansoTotal

                            .FestivoActual += TiempoExtra.FestivoActual
                            .FestivoAnteriores += TiempoExtra.FestivoAnteriores
                            .FestivoTotal += TiempoExtra.FestivoTotal

                            .HorasExtraActuales += TiempoExtra.HorasExtraActuales
                            .HorasExtraAnteriores += TiempoExtra.HorasExtraAnteriores
                            .HorasExtraTotales += TiempoExtra.HorasExtraTotales
                            .HorasExtra_fijas += TiempoExtra.HorasExtra_fijas
                            ' One truncated record marks the whole merged week as truncated.
                            .IsSemanaTrunca = .IsSemanaTrunca Or TiempoExtra.IsSemanaTrunca
                            .ClavePeriodo = TiempoExtra.ClavePeriodo
                            .Semana = TiempoExtra.Semana
                        End With
                        ' The summary is added only on a week's first record; later records of
                        ' that week update the same object fetched by key.
                        If TiempoExtra.Semana <> SemanaLeida Then mSemanasHrs.Add(TiempoSemana)
                        SemanaLeida = TiempoExtra.Semana
                    Next

                    SemanaLeida = 0
                    Dim CantidadMinimos As Integer
                    Dim Importe As Double
                    ' The exemption base is the daily UMA or the minimum wage, chosen by the "10"
                    ' concept's Exento_UMA flag.
                    Importe = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MontoMinimas As Double
                    For Each TiempoExtra In mSemanasHrs
                        ' The weekly exemption cap is recomputed for every week: 10 times the base
                        ' for categories starting with "Q", otherwise 5. Example: a base of 100 in
                        ' a non-"Q" category gives MontoMinimas 500.
                        CantidadMinimos = IIf(Mid(cCategoria, 1, 1) = "Q", 10, 5)
                        MontoMinimas = Importe * CantidadMinimos
                        ' AcumEx restarts whenever the week differs from the last processed one.
                        If TiempoExtra.Semana <> SemanaLeida Then
                            AcumEx = 0
                        End If
                        nExentos = Clave
                        ' Hours up to the threshold (18 for "Q" categories, 9 otherwise) are
                        ' double and the rest are triple. Example: 12 hours in a non-"Q" category
                        ' gives 9 double and 3 triple.
                        vExcenta = IIf(Mid(cCategoria, 1, 1) = "Q", 18, 9)
                        TiempoExtra.HorasExtraDobles += IIf(TiempoExtra.HorasExtraActuales >= vExcenta, vExcenta, TiempoExtra.HorasExtraActuales)
                        TiempoExtra.HorasExtraTriples += IIf(TiempoExtra.HorasExtraActuales >= vExcenta, (TiempoExtra.HorasExtraActuales - vExcenta), 0)

                        ' Truncated weeks contribute nothing: no double, triple, holiday, rest-day
                        ' or fixed amounts are booked for them.
                        If TiempoExtra.IsSemanaTrunca = False Then
                            HorasExt = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TiempoExtra.HorasExtraDobles, 0, nExentos, AcumEx, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += TiempoExtra.HorasExtraDobles
                            ' From the helper's array, index 0 is the amount, 1 the exempt part, 2
                            ' the taxed part and 3 the running exempt sum.
                            .Item("10").Total += HorasExt(0)
                            AcumEx += HorasExt(3)

                            Exentas = HorasExt(1)
                            ' When the exempt part reaches the remaining cap, only the cap is
                            ' booked as exempt and the cap drops to 0; in this branch nothing is
                            ' added to "PGR1".
                            If Exentas >= MontoMinimas Then
                                .Item("EX10").Total += MontoMinimas
                                .Item("10").Exento += MontoMinimas
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                MontoMinimas = 0
                            Else
                                .Item("EX10").Total += HorasExt(1)
                                .Item("PGR1").Total += HorasExt(2) 'Gravado

                                .Item("10").Exento += HorasExt(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                MontoMinimas -= HorasExt(1)
                                MontoMinimas = IIf(MontoMinimas <= 0, 0, MontoMinimas)
                            End If

                            'Horas Triples
                            HorasTrp = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TiempoExtra.HorasExtraTriples)
                            ' Triple hours are fully taxable: Exento is reset to 0 every week and
                            ' the whole amount goes to "PGR1".
                            .Item("11").Cap1 += TiempoExtra.HorasExtraTriples
                            .Item("11").Total += HorasTrp(0)
                            .Item("PGR1").Total += HorasTrp(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            'Aqui viene el dia festivo ''''''''''''
                            Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TiempoExtra.FestivoActual, 0, nExentos, AcumEx, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += TiempoExtra.FestivoActual
                            .Item("17").Total += Festivos(0)
                            AcumEx += Festivos(3)

                            Exentas = Festivos(1)
                            ' Taken when the exempt part covers the cap, or when cap remains and
                            ' there are holiday hours with a nonzero total. If cap remains, the
                            ' full Festivos(1) is booked as exempt, even above the cap, and the
                            ' cap is then cleared.
                            If Exentas >= MontoMinimas Or (MontoMinimas > 0 And .Item("17").Total <> 0 And TiempoExtra.FestivoActual > 0) Then
                                If MontoMinimas > 0 Then
                                    .Item("EX17").Total += Festivos(1)
                                    .Item("17").Exento += Festivos(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoMinimas = 0
                                ElseIf .Item("17").Total <> 0 And Exentas > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoMinimas = 0
                                End If
                            ElseIf Exentas <> 0 Then
                                .Item("EX17").Total += Exentas
                                .Item("17").Exento += Exentas
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                MontoMinimas -= Exentas
                                MontoMinimas = IIf(MontoMinimas <= 0, 0, MontoMinimas)
                            ElseIf .Item("17").Total <> 0 And Exentas > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                MontoMinimas = 0
                            End If

                            'Aqui viene el dia de descanso ''''''''''''
                            Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TiempoExtra.DescansoActuales, 0, nExentos, AcumEx, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += TiempoExtra.DescansoActuales
                            .Item("18").Total += Descanso(0)

                            AcumEx += Descanso(3)
                            ' For rest days the cap test uses index 3 of the result, while the
                            ' partial branch below books index 1.
                            Exentas = Descanso(3)
                            ' With the cap already at 0, neither of the first two branches applies
                            ' and only Gravado is refreshed to equal Total.
                            If Exentas >= MontoMinimas And MontoMinimas > 0 Then
                                .Item("EX18").Total += MontoMinimas
                                .Item("18").Exento += MontoMinimas
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoMinimas = 0
                            ElseIf Exentas > 0 And MontoMinimas > 0 And Exentas < MontoMinimas Then
                                .Item("EX18").Total += Descanso(1)
                                .Item("18").Exento += Descanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoMinimas -= Descanso(1)
                                MontoMinimas = IIf(MontoMinimas <= 0, 0, MontoMinimas)
                            ElseIf .Item("18").Total <> 0 And Exentas >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoMinimas = 0
                            End If

                            'ahora las horas extras fijas
                            HorasFij = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TiempoExtra.HorasExtra_fijas, 0, nExentos, AcumEx, .Item("10C").Exento_UMA)
                            ' Fixed hours share the "EX10" exempt bucket with double hours, and
                            ' their exempt part is added to AcumEx.
                            .Item("10C").Cap1 += TiempoExtra.HorasExtra_fijas
                            .Item("10C").Total += HorasFij(0)
                            AcumEx += HorasFij(1)
                            Exentas = HorasFij(1)
                            If Exentas >= MontoMinimas And MontoMinimas > 0 Then
                                .Item("EX10").Total += MontoMinimas
                                .Item("10C").Exento += MontoMinimas
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoMinimas = 0
                            ElseIf Exentas > 0 And MontoMinimas > 0 And Exentas < MontoMinimas Then
                                .Item("EX10").Total += HorasFij(1)
                                .Item("10C").Exento += HorasFij(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoMinimas -= HorasFij(1)
                                MontoMinimas = IIf(MontoMinimas <= 0, 0, MontoMinimas)
                            ElseIf .Item("10C").Total <> 0 And Exentas >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                MontoMinimas = 0
                            End If

                            ' SemanaLeida advances only for non-truncated weeks.
                            SemanaLeida = TiempoExtra.Semana
                        End If
                    Next

                    ' "EXEN" receives the three exempt buckets; "EX17" and "EX18" include any
                    ' value they held before this call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Triple hours pay three times the hourly rate (SueldoDiario / 8), all of it taxed in index 2,
    ''' with index 1 left at 0. Example: SueldoDiario 400 gives 150 per hour, so 3 hours gives 450.
    ''' Zero or negative hours return an array of zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim HorasXTrip() As Double = New Double(3) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    HorasXTrip(0) = ((.SueldoDiario / 8) * 3) * Horas
                    HorasXTrip(2) = HorasXTrip(0)
                    HorasXTrip(2) = HorasXTrip(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_ = HorasXTrip
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double hours pay twice the hourly rate (SueldoDiario / 8). Example: SueldoDiario 400 and 9
    ''' hours gives 900. With a cap of 500, half of that (450) is exempt and 450 taxed. With AcumEx
    ''' at 100, 100 + 450 exceeds 500, so the exempt part is cut to 400 and index 3 becomes 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim HorasXDob() As Double = New Double(4) {}
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim Importe As Double
                        Dim CantidadMinimos As Double

                        Importe = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        CantidadMinimos = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        Dim MontoMinimas As Double

                        MontoMinimas = Importe * CantidadMinimos
                        HorasXDob(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        ' A worker at or below the minimum wage has the whole amount exempt, and
                        ' index 2 stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            HorasXDob(1) = HorasXDob(0)
                            HorasXDob(3) = HorasXDob(0)
                        ElseIf (HorasXDob(0) / 2) <= MontoMinimas Then
                            HorasXDob(1) = (HorasXDob(0) / 2)
                            HorasXDob(2) = (HorasXDob(0) / 2)
                            HorasXDob(3) = (HorasXDob(0) / 2)
                        Else
                            HorasXDob(1) = (MontoMinimas)
                            HorasXDob(2) = HorasXDob(0) - (MontoMinimas)
                            HorasXDob(3) = (MontoMinimas)
                        End If

                        ' Keeps the running exempt sum for the week within the cap, and cuts this
                        ' call's exempt part to what is left of the cap, never below 0.
                        If AcumEx + HorasXDob(3) > MontoMinimas Then
                            HorasXDob(1) = MontoMinimas - AcumEx
                            If HorasXDob(1) < 0 Then HorasXDob(1) = 0
                            HorasXDob(3) = MontoMinimas
                        Else
                            HorasXDob(3) = AcumEx + HorasXDob(3)
                        End If
                    End If
                    SUB_HORAS_EXTRAS_DOBLES_P_ = HorasXDob
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed hours use SueldoDiario / 7 times 2 per hour, with a cap of 5 times the base whatever
    ''' the category, and no AcumEx limit. Example: SueldoDiario 350 and 4 hours gives 400, of which
    ''' half (200) is under the 500 cap, so 200 is exempt and 200 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim HorasFij() As Double = New Double(4) {}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim MontoMinimas As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    HorasFij(0) = (((.SueldoDiario / 7) * 2)) * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        HorasFij(1) = HorasFij(0)
                        HorasFij(3) = HorasFij(0)
                    ElseIf (HorasFij(0) / 2) <= MontoMinimas Then
                        HorasFij(1) = (HorasFij(0) / 2)
                        HorasFij(2) = (HorasFij(0) / 2)
                        HorasFij(3) = (HorasFij(0) / 2)
                    Else
                        HorasFij(1) = (MontoMinimas)
                        HorasFij(2) = HorasFij(0) - (MontoMinimas)
                        HorasFij(3) = (MontoMinimas)
                    End If
                End If
                SUB_HORAS_EXTRAS_FIJAS_P_ = HorasFij

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function

End Class
