' Computes several perception concepts for one worker in a payroll run by reading and writing
' entries of the shared concept collection, which are keyed by code strings. Each method fills an
' entry's Total and then splits it into Exento and Gravado. Some methods also add to the
' accumulator entries PGR1, PGR2 and EXEN. A captured value (Capturado with Cap1) takes precedence
' over a computed one. p_10_HORAS_EXTRAS_ first merges overtime records into one object per week,
' then calls private helpers for double, triple, holiday, rest-day and fixed hours, spending one
' exempt allowance per week across them in that order.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

#Region " PERCEPCIONES "
    ''' <summary>
    ''' Days pending are taken from the first case that applies. A captured nonzero DPEND day count
    ''' is priced at SueldoDiario. Otherwise a captured nonzero 05 amount is used as money.
    ''' Otherwise, only for operation "N", the days are counted up to the current period start from
    ''' the last movement date (movement "A" or "R") or from the hire date (no movement). That date
    ''' must fall inside the previous period and PercPeriodoAnt must be 0.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both entries are zeroed first, so a worker who meets no case ends with 0 rather
                ' than a value left over from an earlier calculation.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' 05 keeps the day count in Cap1 next to its money Total, so both the days
                        ' and the amount stay visible on the concept.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Here Cap1 is already an amount, so it is copied as is and not multiplied by the
                ' daily salary.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' VB's And/Or evaluate both sides; this only matters if a property read could
                    ' throw.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear intervals count whole days, like DateInterval.Day.
                            ' Example: a movement 6 days before the period start gives 6, and with
                            ' SueldoDiario 300 the amount is 6 * 300 = 1800.
                            .Item("DPEND").Total = (DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial))
                            ' A movement date later than the period start would give a negative
                            ' count, so it is clamped to zero days.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = (DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial))
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' The whole pending-days payment is taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            ' Errors are only shown and swallowed, so the caller continues with whatever entries
            ' were set before the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is replaced only when captured. Otherwise the entry keeps the Total it already had,
    ''' because it is not reset here. Whatever Total results is treated as fully exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1

                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount replaces Total. In every case the resulting Total is added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1

                End If
                ' PGR1 is accumulated, not reset, so calling this method twice in one run adds the
                ' amount twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_07_CompensacionRET: captured amount, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1

                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount wins. Otherwise the amount is 16 daily bases minus entry 31's Total, and
    ''' it is computed only when entry 31 is nonzero, so entry 31 must be computed before this
    ''' method. Example: base 100 gives 1600, and with 31 at 1200 the amount is 400. The result goes
    ''' to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim dSalarioBase As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1

                Else
                    ' The daily base is UMA_Diario when the concept's AplicaUma is "SI", and
                    ' SalarioMinimoDf for any other value.
                    dSalarioBase = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = dSalarioBase - .Item("31").Total
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when no overtime collection is given. Otherwise it writes concepts 10 and 11
    ''' (double and triple hours), 17 (holiday), 18 (rest day) and 10C (fixed hours), their exempt
    ''' mirrors EX10, EX17 and EX18, and the totals PGR1 and EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Montos() As Double
        Dim MontosDs() As Double
        Dim MontosFestivos() As Double
        Dim MontosDescanso() As Double
        Dim MontosFijas() As Double

        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' Only these three are reset. 17, 18, 10C, EX17 and EX18 and their Exento
                        ' values are accumulated with += below, so whatever they hold on entry
                        ' carries into the result.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim nExentos As Double = 0
                        Dim r As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim TiempoExtra As CLS_TIEMPoEXTRA
                        Dim xS As Integer
                        Dim nExentosEx As Double
                        Dim nExentosEx1 As Integer
                        Dim i As Integer = 0

                        ' Merges records into one object per week in r. A record merges only when
                        ' its Semana equals the previous record's Semana, so records of the same
                        ' week must arrive next to each other.
                        For Each tx As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ' i counts raw records across all weeks; it is later passed to the
                            ' helpers as nExentosEx.
                            i += 1
                            If Not tx.Semana = xS Then
                                TiempoExtra = New CLS_TIEMPoEXTRA
                                TiempoExtra.ClaveConcepto = tx.Semana.ToString
                            Else
                                TiempoExtra = r.Item(tx.Semana.ToString)
                            End If
                            TiempoExtra.DescansoActuales += tx.DescansoActuales
                            TiempoExtra.DescansoAnteriores += tx.DescansoAnteriores
                            TiempoExtra.DescansoTotal += tx.DescansoTotal

                            TiempoExtra.FestivoActual += tx.FestivoActual
                            TiempoExtra.FestivoAnteriores += tx.FestivoAnteriores
                            TiempoExtra.FestivoTotal += tx.FestivoTotal

                            TiempoExtra.HorasExtraActuales += tx.HorasExtraActuales
                            TiempoExtra.HorasExtraAnteriores += tx.HorasExtraAnteriores
                            TiempoExtra.HorasExtraTotales += tx.HorasExtraTotales

                            TiempoExtra.HorasExtra_fijas += tx.HorasExtra_fijas

                            TiempoExtra.ClavePeriodo = tx.ClavePeriodo
                            TiempoExtra.Semana = tx.Semana
                            ' A single truncated record is enough to mark the whole merged week as
                            ' truncated.
                            TiempoExtra.IsSemanaTrunca = TiempoExtra.IsSemanaTrunca Or tx.IsSemanaTrunca
                            ' A week already fetched from r was updated in place above, so only a
                            ' newly created week is added.
                            If Not tx.Semana = xS Then r.Add(TiempoExtra)

                            xS = tx.Semana

                        Next
                        ' xS is cleared so the second loop's week-change test starts fresh.
                        xS = 0

                        Dim SUELDO_VARIABLE As Double
                        ' The daily base for the exempt allowance follows entry 10's Exento_UMA
                        ' flag and is used for every concept in the loop.
                        SUELDO_VARIABLE = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each tx As CLS_TIEMPoEXTRA In r

                            ' Declared inside the loop, so each week starts with a fresh allowance
                            ' of 10 daily bases for a category beginning with "Q" and 5 otherwise.
                            ' Example: base 100 in a "Q" period gives 1000.
                            Dim VarPgrPGR1 As Int32 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            Dim SueldoVariableEx As Double = SUELDO_VARIABLE * VarPgrPGR1

                            ' Each iteration is a different week, so the running exempt
                            ' accumulator passed to the helpers restarts for it.
                            If Not tx.Semana = xS Then nExentos = 0

                            nExentosEx = i
                            ' Hours up to this threshold are paid double and the rest triple.
                            ' Example: with threshold 9, 12 hours gives 9 double and 3 triple, and
                            ' 7 hours gives 7 double and 0 triple.
                            nExentosEx1 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            ' Pagadas
                            tx.HorasExtraDobles += IIf(tx.HorasExtraActuales >= nExentosEx1, nExentosEx1, tx.HorasExtraActuales)
                            tx.HorasExtraTriples += IIf(tx.HorasExtraActuales >= nExentosEx1, tx.HorasExtraActuales - nExentosEx1, 0)
                            ' This reads tx, so each week's own truncation status decides for
                            ' that week.
                            If Not tx.IsSemanaTrunca Then


                                ' The result holds the amount at index 0, the exempt share at 1,
                                ' the taxed share at 2 and the running exempt total at 3. Skipped
                                ' truncated weeks add nothing and leave xS unchanged.
                                Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, tx.HorasExtraDobles, 0, nExentosEx, nExentos, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += tx.HorasExtraDobles
                                .Item("10").Total += Montos(0)
                                nExentos += Montos(3)

                                Dim Excento As Double = Montos(1)
                                ' When the exempt share reaches the remaining allowance, only the
                                ' allowance counts as exempt and it is used up, so later concepts
                                ' this week get no exempt part. In this branch nothing is added to
                                ' PGR1.
                                If Excento >= SueldoVariableEx Then
                                    .Item("EX10").Total += SueldoVariableEx
                                    .Item("10").Exento += SueldoVariableEx
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SueldoVariableEx = 0
                                Else
                                    ' Within the allowance, the full exempt share counts and the
                                    ' taxed share goes to PGR1. Example: allowance 500 and share
                                    ' 200 leave 300 for the following concepts.
                                    .Item("EX10").Total += Montos(1)
                                    .Item("PGR1").Total += Montos(2)
                                    .Item("10").Exento += Montos(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SueldoVariableEx -= Montos(1)
                                    SueldoVariableEx = IIf(SueldoVariableEx <= 0, 0, SueldoVariableEx)
                                End If
                                ' Triple hours get no exemption, so the whole amount is added to
                                ' PGR1.
                                MontosDs = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, tx.HorasExtraTriples)
                                ' Aqui la diferencia no va exenta
                                .Item("11").Cap1 += tx.HorasExtraTriples
                                .Item("11").Total += MontosDs(0)
                                .Item("PGR1").Total += MontosDs(2)
                                ' Exento is forced to 0 so Gravado equals the accumulated Total.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Festivos
                                MontosFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, tx.FestivoActual, 0, nExentosEx, nExentos, .Item("17").Exento_UMA)
                                ' The helper's result is read like the double-hours one: index 0
                                ' is added to Total, 3 to nExentos, and 1 is the exempt candidate.
                                .Item("17").Cap1 += tx.FestivoActual
                                .Item("17").Total += MontosFestivos(0)
                                nExentos += MontosFestivos(3)
                                Excento = MontosFestivos(1)
                                ' Any positive remaining cap lets the exempt share of holiday pay
                                ' through, up to the cap, and then closes the cap for the rest of
                                ' the week.
                                If Excento >= SueldoVariableEx Or (SueldoVariableEx > 0 And .Item("17").Total <> 0 And tx.FestivoActual > 0) Then
                                    ' Math.Min limits the exempt part to what is left. Example:
                                    ' allowance 300 and share 500 exempt 300, and the allowance
                                    ' then drops to 0.
                                    If SueldoVariableEx > 0 Then
                                        .Item("EX17").Total += Math.Min(MontosFestivos(1), SueldoVariableEx)
                                        .Item("17").Exento += Math.Min(MontosFestivos(1), SueldoVariableEx)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SueldoVariableEx = 0
                                    ElseIf .Item("17").Total <> 0 And Excento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SueldoVariableEx = 0
                                    End If
                                ElseIf Excento <> 0 Then
                                    .Item("EX17").Total += Excento
                                    .Item("17").Exento += Excento
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    SueldoVariableEx -= Excento
                                    SueldoVariableEx = IIf(SueldoVariableEx <= 0, 0, SueldoVariableEx)
                                ElseIf .Item("17").Total <> 0 And Excento > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    SueldoVariableEx = 0
                                End If
                                ' Descanso
                                MontosDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, tx.DescansoActuales, 0, nExentosEx, nExentos, .Item("18").Exento_UMA)
                                ' Rest-day pay follows the same allowance rule as double hours,
                                ' including sending the taxed share to PGR1 only when the
                                ' allowance is not exceeded.
                                .Item("18").Cap1 += tx.DescansoActuales
                                .Item("18").Total += MontosDescanso(0)
                                nExentos += MontosDescanso(3)
                                Excento = MontosDescanso(1)
                                ' With the allowance already at 0 this branch is taken for any
                                ' nonnegative share, so 0 is added as exempt and all of this
                                ' week's rest-day pay stays taxable.
                                If Excento >= SueldoVariableEx Then
                                    .Item("EX18").Total += SueldoVariableEx
                                    .Item("18").Exento += SueldoVariableEx
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SueldoVariableEx = 0
                                Else
                                    .Item("EX18").Total += MontosDescanso(1)
                                    .Item("PGR1").Total += MontosDescanso(2)
                                    .Item("18").Exento += MontosDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SueldoVariableEx -= MontosDescanso(1)
                                    SueldoVariableEx = IIf(SueldoVariableEx <= 0, 0, SueldoVariableEx)
                                End If
                                ' horas fijas
                                MontosFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, tx.HorasExtra_fijas, 0, nExentosEx, nExentos, .Item("10C").Exento_UMA)
                                ' Fixed hours share EX10 with double hours, so both draw on one
                                ' exempt mirror. Unlike the other concepts, nExentos grows by
                                ' index 1 here.
                                .Item("10C").Cap1 += tx.HorasExtra_fijas
                                .Item("10C").Total += MontosFijas(0)
                                nExentos += MontosFijas(1)
                                Excento = MontosFijas(1)
                                ' A positive remaining allowance is required. With none left the
                                ' fixed-hours pay only has its Gravado recomputed below.
                                If Excento >= SueldoVariableEx And SueldoVariableEx > 0 Then
                                    .Item("EX10").Total += SueldoVariableEx
                                    .Item("10C").Exento += SueldoVariableEx
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SueldoVariableEx = 0
                                ElseIf Excento > 0 And SueldoVariableEx > 0 And Excento < SueldoVariableEx Then
                                    .Item("EX10").Total += MontosFijas(1)
                                    .Item("10C").Exento += MontosFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SueldoVariableEx -= MontosFijas(1)
                                    SueldoVariableEx = IIf(SueldoVariableEx <= 0, 0, SueldoVariableEx)
                                ElseIf .Item("10C").Total <> 0 And Excento >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SueldoVariableEx = 0
                                End If

                                ' xS advances only for weeks that were processed.
                                xS = tx.Semana
                            End If
                        Next
                        ' EXEN receives the whole current Totals of the three exempt mirrors,
                        ' including any value EX17 and EX18 held on entry.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function


    ''' <summary>
    ''' Triple-hour pay is the hourly rate (daily salary / 8) times 3 per hour. Example: daily 400
    ''' and 2 hours give 50 * 3 * 2 = 300. The whole amount is taxed (index 2), and with zero or
    ''' negative hours all entries stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim pResults(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    pResults(0) = (.SueldoDiario / 8) * 3 * Horas
                    pResults(2) = pResults(0)
                    pResults(2) = pResults(0)
                End If
                Return pResults
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay is (daily / 8) * 2 per hour. Example: daily 400 and 4 hours give 400. A
    ''' worker at or below SalarioMinimoDf has it all exempt. Otherwise half is exempt up to IES (5
    ''' or 10 daily bases by category), and the rest is taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                            ByVal Horas As Double,
                                                     ByVal MontoAnterior As Double,
                                                     ByVal nExentos As Integer,
                                                     ByVal AcumEx As Double,
                                                     ByVal ExentoUMA As Boolean) As Double()
        Dim nExentosEx As Double
        Dim IES As Double
        Dim TopeExcento As Double
        Dim pResults(4) As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        TopeExcento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        nExentosEx = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        IES = TopeExcento * nExentosEx

                        pResults(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        If (mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                            pResults(1) = pResults(0)
                            pResults(3) = pResults(0)
                        Else
                            If (pResults(0) / 2) <= IES Then
                                pResults(1) = pResults(0) / 2
                                pResults(2) = pResults(0) / 2
                                pResults(3) = pResults(0) / 2
                            Else
                                pResults(1) = IES
                                pResults(2) = pResults(0) - IES
                                pResults(3) = IES
                            End If
                        End If
                        ' The exempt share is capped by what AcumEx leaves of IES. Example: IES
                        ' 500, AcumEx 400 and share 200 give share 100. Index 3 then holds the new
                        ' running total (here 500), not the increment.
                        If AcumEx + pResults(3) > IES Then
                            pResults(1) = IES - AcumEx
                            If pResults(1) < 0 Then pResults(1) = 0

                            pResults(3) = IES
                        Else
                            pResults(3) = AcumEx + pResults(3)
                        End If

                    End If
                    Return pResults
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fixed-hour pay uses daily / 7 * 2 per hour. Example: daily 350 and 1 hour give 100. IES is
    ''' always 5 daily bases whatever the category, and no running-total cap is applied, so index 3
    ''' is just this call's exempt share.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                            ByVal Horas As Double,
                                                     ByVal MontoAnterior As Double,
                                                     ByVal nExentos As Integer,
                                                     ByVal AcumEx As Double,
                                                     ByVal ExentoUMA As Boolean) As Double()
        Dim IES As Double
        Dim TopeExcento As Double
        Dim pResults(4) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then

                    TopeExcento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    IES = TopeExcento * 5

                    pResults(0) = ((.SueldoDiario / 7) * 2) * Horas
                    If (.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                        pResults(1) = pResults(0)
                        pResults(3) = pResults(0)
                    Else
                        If (pResults(0) / 2) <= IES Then
                            pResults(1) = pResults(0) / 2
                            pResults(2) = pResults(0) / 2
                            pResults(3) = pResults(0) / 2
                        Else
                            pResults(1) = IES
                            pResults(2) = pResults(0) - IES
                            pResults(3) = IES
                        End If
                    End If

                End If
                Return pResults
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
