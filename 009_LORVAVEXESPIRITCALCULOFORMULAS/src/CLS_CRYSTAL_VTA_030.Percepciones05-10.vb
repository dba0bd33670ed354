' Computes a set of payroll earning concepts for one worker and period by writing Total, Exento
' and Gravado (and sometimes Cap1) on entries of a shared concept collection keyed by code. A
' value captured by the user usually takes the place of the computed one. Otherwise amounts come
' from the worker's daily salary and from the daily UMA or minimum-wage parameters. Several
' routines add into running accumulators such as PGR1, PGR2 and EXEN without resetting them, so
' those carry whatever value they held before these routines run. The overtime routine groups time
' rows by week and spends a weekly exemption allowance across doubles, holiday, rest-day and fixed
' hours, using private helpers that return amount, exempt and taxed arrays.
Imports System
Imports System.Math
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Windows.Forms

#Region "Calculo Percepciones"

Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO


#Region "Eliminados"


#End Region

#Region "SUBRUTINAS DE PERCEPCIONES"


    ''' <summary>
    ''' Works out pending days for concept "05" in three cases, in order of priority. First, days
    ''' captured on "DPEND" are paid at the daily salary. Second, an amount captured directly on
    ''' "05" is used as is. Third, only for Operacion "N", days are counted from a movement or hire
    ''' date in the previous period when nothing was paid then. Errors are shown in a message box
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)


        Try
            ' 1.- RECUPERACION DE DEPENDENCIAS

            With mCONCEPTOS

                ' 2.- INICIALIZACION DEL LA PERCEPCION

                .Item("DPEND").Total = 0
                ' Both totals are zeroed first so that a case that finds nothing leaves the
                ' concept at 0 instead of a previous run's value.
                .Item("05").Total = 0
                ' 3.0 CASO DIAS PENDINES ESPECIFICOS CAPTURADOS POR EL USUARIO
                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND whose Cap1 is 0 leaves both totals at 0 and does not fall
                    ' through to the later cases.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' 05's Cap1 holds the day count; for example 4 days at SueldoDiario 250
                        ' gives Total 1000.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                    ' 3.1 CASO ALTAS RECIENTES SIN CAPTURA
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is taken as the amount itself and is not multiplied by the
                        ' daily salary.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then

                    ' Applies only when nothing was paid in the previous period and the last
                    ' movement is coded A or R with a date inside that previous period; And
                    ' evaluates both of its operands.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Days from the movement date to the start of the current period; for
                            ' example a movement on day 10 and a period starting on day 16 gives
                            ' 6, which at SueldoDiario 300 pays 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start gives a negative count,
                            ' which is clamped to 0.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento.Trim = "") Then
                        ' Same calculation when there is no last movement, using the hire date
                        ' instead.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' Pending days are fully taxable in every case.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            ' The exception message is only displayed; concept values written before the failure
            ' remain in place.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept "06": a captured Cap1 replaces Total, otherwise the existing Total is kept, and the
    ''' whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' 1.- RECUPERACION DE DEPENDENCIAS

            With mCONCEPTOS

                ' 2.- ASIGNACION DE RECEPCION DE USUARIO
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Exento equals Total, so Gravado is always 0 for this concept.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept "07" takes a captured Cap1 as its Total, or keeps the existing Total, and adds it to
    ''' the PGR1 accumulator as fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' 1.- RECUPERACION DE DEPENDENCIAS

            With mCONCEPTOS

                ' 2.- ASIGNACION DE RECEPCION DE USUARIO
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is not reset here, so running this routine twice in one calculation adds
                ' "07" twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Same as the "07" routine but for concept "08", which is also added into PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' 1.- RECUPERACION DE DEPENDENCIAS

            With mCONCEPTOS

                ' 2.- ASIGNACION DE RECEPCION DE USUARIO
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Concept "08A" is either a captured amount or, for an active worker with CategoriaFactor "S",
    ''' 16 daily reference amounts minus the total of concept "31"; the result is added to PGR2 and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' 1.- RECUPERACION DE DEPENDENCIAS

            With mCONCEPTOS

                ' 2.- ASIGNACION DE RECEPCION DE USUARIO
                .Item("08A").Total = 0
                ' The total is reset before this so an uncaptured, ineligible worker ends at 0,
                ' and the kardex is loaded before Activo and CategoriaFactor are checked.
                mTRABAJADOR.LoadKardexBasico()
                Dim comp As Double
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                    ' 2.1 CALCULOS INTERNOS 
                ElseIf mTRABAJADOR.Activo = True And mTRABAJADOR.CategoriaFactor = "S" Then

                    ' The reference is the daily UMA when AplicaUma is "SI", otherwise the minimum
                    ' wage; for example 200 × 16 = 3200.
                    comp = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                    ' Without a nonzero "31" total the concept stays at 0, so "31" has to be
                    ' computed first. For example 3200 − 2500 = 700. The difference has no lower
                    ' bound, so a "31" total above 3200 gives a negative amount.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = comp - .Item("31").Total
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Pays overtime for the period from time rows. It first merges the rows into one aggregate per
    ''' week. Then, for each full week, it splits the hours into doubles and triples and computes
    ''' holiday, rest-day and fixed-hour pay, charging their exempt parts against one weekly limit.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time rows the function returns at once, and the resets below are skipped as
        ' well.
        If IsNothing(mCONCEPTOSHrs) Then Return Nothing

        Try
            ' 1.- RECUPERACION DE DEPENDENCIAS

            With mPERIODO
                With mCONCEPTOS

                    Dim rw As CLS_TIEMPoEXTRA
                    Dim pRw As CLS_TIEMPoEXTRA
                    Dim ColHrs As CLS_TIEMPoEXTRA_COLLECTION
                    Dim v_Dobles_Sem() As Double
                    Dim v_Triples_01() As Double
                    Dim v_Festivo() As Double
                    Dim v_Descanso() As Double
                    Dim v_Horas_Fijas() As Double

                    Dim limDobles As Double
                    Dim AcumDomYDes As Double

                    ' 1.- INICIALIZACION DEL LA PERCEPCION
                    Dim nFila_Sem As Integer
                    Dim nFila As Integer
                    Dim nFilaExentos As Double
                    Dim subTotal As Integer
                    Dim xCantidadExentos As Double
                    Dim diasPago As Integer

                    ' 2.- ASIGNACION DE RECEPCION DE USUARIO


                    .Item("10").Total = 0
                    ' Only the totals of 10, EX10 and 11 are reset. Cap1, Exento and the 17, 18,
                    ' 10C, EX17 and EX18 fields below are added to with += and start from whatever
                    ' the caller left.
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    AcumDomYDes = 0

                    ' ColHrs receives one aggregate per week, keyed by the week number as text.
                    ColHrs = New CLS_TIEMPoEXTRA_COLLECTION
                    nFila = 0
                    For Each rw In mCONCEPTOSHrs
                        nFila += 1
                        ' Only consecutive rows with the same Semana merge, so rows have to arrive
                        ' ordered by week. A new week starts a fresh aggregate, and a repeated
                        ' week reuses the aggregate already added.
                        If rw.Semana <> nFila_Sem Then
                            pRw = New CLS_TIEMPoEXTRA
                            pRw.ClaveConcepto = rw.Semana.ToString
                        Else
                            pRw = ColHrs.Item(rw.Semana.ToString)
                        End If
                        With pRw
                            .DescansoActuales += rw.DescansoActuales
                            .DescansoAnteriores += rw.DescansoAnteriores
                            .DescansoTotal += rw.DescansoTotal
                            .FestivoActual += rw.FestivoActual
                            .FestivoAnteriores += rw.FestivoAnteriores
                            .FestivoTotal += rw.FestivoTotal
                            .HorasExtraActuales += rw.HorasExtraActuales
                            .HorasExtraAnteriores += rw.HorasExtraAnteriores
                            .HorasExtraTotales += rw.HorasExtraTotales
                            .HorasExtra_fijas += rw.HorasExtra_fijas
                            ' A week counts as truncated if any one of its rows is.
                            .IsSemanaTrunca = .IsSemanaTrunca Or rw.IsSemanaTrunca

                            .ClavePeriodo = rw.ClavePeriodo
                            .Semana = rw.Semana
                        End With

                        ' The new aggregate is added after its first row has been summed; later
                        ' rows of that week update the same object.
                        If rw.Semana <> nFila_Sem Then ColHrs.Add(pRw)

                        nFila_Sem = rw.Semana
                    Next
                    ' ColHrs ahora son cambiada por semananas para proporcional los exentos 
                    nFila_Sem = 0
                    ' Base for the weekly exempt limit: the daily UMA if concept 10's Exento_UMA
                    ' is set, otherwise the minimum wage.
                    Dim limite_exc_uma_hx As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each rw In ColHrs
                        diasPago = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        ' limDobles is the week's remaining exemption. It is rebuilt for each week
                        ' and consumed in order by doubles, holiday, rest-day and fixed hours. For
                        ' example a base of 200 gives 1000 for a category not starting with "Q"
                        ' and 2000 for one that does.
                        limDobles = limite_exc_uma_hx * diasPago

                        ' AcumDomYDes carries the exempt amounts already counted this week into
                        ' the helper calls, and restarts when the week changes.
                        If rw.Semana <> nFila_Sem Then
                            AcumDomYDes = 0
                        End If

                        ' nFila is the total row count from the grouping loop, so it is the same
                        ' for every week.
                        nFilaExentos = nFila
                        ' The first 9 weekly overtime hours (18 for categories starting with "Q")
                        ' are doubles and the rest are triples; for example 12 hours in a weekly
                        ' category gives 9 doubles and 3 triples.
                        subTotal = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        ' ESTE IF VALIDA LAS HORAS DOBLES Y HORAS TRIPLES EN CONVENIO
                        rw.HorasExtraDobles += IIf(rw.HorasExtraActuales >= subTotal, subTotal, rw.HorasExtraActuales)
                        rw.HorasExtraTriples += IIf(rw.HorasExtraActuales >= subTotal, rw.HorasExtraActuales - subTotal, 0)

                        ' Truncated weeks pay nothing here and do not update nFila_Sem.
                        If rw.IsSemanaTrunca = False Then
                            ' 3.0 SUBSIDIO DE HORAS EXTRAS DOBLES
                            v_Dobles_Sem = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, rw.HorasExtraDobles, 0, CInt(nFilaExentos), AcumDomYDes, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += rw.HorasExtraDobles
                            .Item("10").Total += v_Dobles_Sem(0)

                            ' The doubles helper returns 0 amount, 1 exempt, 2 taxed and 3 the
                            ' running exempt total for the week. That running total already
                            ' includes the AcumEx passed in, and it is added here.
                            AcumDomYDes += v_Dobles_Sem(3)
                            xCantidadExentos = v_Dobles_Sem(1)
                            ' If the exempt part reaches the remaining limit, only the limit is
                            ' exempt and the limit is used up.
                            If xCantidadExentos >= limDobles Then
                                ' QUE EL EXENTO SEMANA TODO SE BASE EN MONTO LIMUITE 
                                .Item("EX10").Total += limDobles
                                .Item("10").Exento += limDobles

                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                limDobles = 0
                            Else
                                ' For example, with limDobles 1000 and 900 of doubles at a salary
                                ' above the minimum, 450 exempt and 450 taxed are booked and
                                ' limDobles falls to 550; the taxed part goes to PGR1 only in this
                                ' branch.
                                .Item("EX10").Total += v_Dobles_Sem(1)
                                ' GRAVADO CUANDO DA LO MISMO :-) 
                                .Item("PGR1").Total += v_Dobles_Sem(2)
                                .Item("10").Exento += v_Dobles_Sem(1)

                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                limDobles -= v_Dobles_Sem(1)

                                limDobles = IIf(limDobles <= 0, 0, limDobles)

                            End If
                            ' 4.1.- Subsidio Triples
                            v_Triples_01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, rw.HorasExtraTriples)
                            ' Triple hours are entirely taxable: their helper returns no exempt
                            ' part, and its element 2 goes to PGR1.
                            .Item("11").Cap1 += rw.HorasExtraTriples
                            .Item("11").Total += v_Triples_01(0)
                            .Item("PGR1").Total += v_Triples_01(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' 5.- SUBSIDIO DE HORAS EXTRAS FESTIVAS
                            v_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, rw.FestivoActual, 0, nFilaExentos, AcumDomYDes, .Item("17").Exento_UMA)

                            ' Holiday concept 17 uses the same weekly limit; the helper's element
                            ' 0 is added to the total, element 1 is treated as exempt, and element
                            ' 3 is added to the week's accumulator.
                            .Item("17").Cap1 += rw.FestivoActual
                            .Item("17").Total += v_Festivo(0)

                            AcumDomYDes += v_Festivo(3)

                            xCantidadExentos = v_Festivo(1)

                            ' While any limit remains and holiday hours were paid, the whole
                            ' holiday exempt amount is taken and the limit closes. Once the limit
                            ' is 0, nothing more is exempt and only Gravado is refreshed.
                            If xCantidadExentos >= limDobles Or (limDobles > 0 And .Item("17").Total <> 0 And rw.FestivoActual > 0) Then
                                If limDobles > 0 Then
                                    .Item("EX17").Total += v_Festivo(1)
                                    .Item("17").Exento += v_Festivo(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    limDobles = 0
                                ElseIf .Item("17").Total <> 0 And xCantidadExentos > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    limDobles = 0
                                End If
                            ElseIf xCantidadExentos <> 0 Then
                                ' Reached only when the limit is still above the exempt amount and
                                ' no holiday hours were paid; the exempt part is taken and
                                ' deducted from the limit.
                                .Item("EX17").Total += xCantidadExentos
                                .Item("17").Exento += xCantidadExentos
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                limDobles -= xCantidadExentos
                                limDobles = IIf(limDobles <= 0, 0, limDobles)
                            ElseIf .Item("17").Total <> 0 And xCantidadExentos > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                limDobles = 0
                            End If

                            ' 6.- SUBSIDIO DE DESCANSO
                            v_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, rw.DescansoActuales, 0, nFilaExentos, AcumDomYDes, .Item("18").Exento_UMA)

                            ' For rest-day concept 18, the exempt part is capped at the remaining
                            ' limit, taken in full when it is smaller, and otherwise, with a
                            ' nonzero total, nothing is exempt and the limit is closed.
                            .Item("18").Cap1 += rw.DescansoActuales
                            .Item("18").Total += v_Descanso(0)

                            AcumDomYDes += v_Descanso(3)
                            xCantidadExentos = v_Descanso(1)
                            ' For example, with 300 of limit remaining and 450 exempt, 300 becomes
                            ' exempt and the limit becomes 0.
                            If xCantidadExentos >= limDobles And limDobles > 0 Then
                                .Item("EX18").Total += limDobles
                                .Item("18").Exento += limDobles
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                limDobles = 0
                            ElseIf xCantidadExentos > 0 And limDobles > 0 And xCantidadExentos < limDobles Then
                                .Item("EX18").Total += v_Descanso(1)
                                .Item("18").Exento += v_Descanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                limDobles -= v_Descanso(1)
                                limDobles = IIf(limDobles <= 0, 0, limDobles)
                            ElseIf .Item("18").Total <> 0 And xCantidadExentos >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                limDobles = 0
                            End If

                            ' 7.- SUBSIDIO DE HORAS EXTRA FIJAS
                            v_Horas_Fijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, rw.HorasExtra_fijas, 0, CInt(nFilaExentos), AcumDomYDes, .Item("10C").Exento_UMA)
                            ' Fixed hours (10C) follow the rest-day pattern but credit EX10, and
                            ' they add the helper's exempt element 1 to the weekly accumulator.
                            .Item("10C").Cap1 += rw.HorasExtra_fijas
                            .Item("10C").Total += v_Horas_Fijas(0)

                            AcumDomYDes += v_Horas_Fijas(1)
                            xCantidadExentos = v_Horas_Fijas(1)
                            If xCantidadExentos >= limDobles And limDobles > 0 Then
                                .Item("EX10").Total += limDobles
                                .Item("10C").Exento += limDobles
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                limDobles = 0
                            ElseIf xCantidadExentos > 0 And limDobles > 0 And xCantidadExentos < limDobles Then
                                .Item("EX10").Total += v_Horas_Fijas(1)
                                .Item("10C").Exento += v_Horas_Fijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                limDobles -= v_Descanso(1)
                                limDobles = IIf(limDobles <= 0, 0, limDobles)
                            ElseIf .Item("10C").Total <> 0 And xCantidadExentos >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                limDobles = 0
                            End If

                            nFila_Sem = rw.Semana
                        End If

                    Next

                    ' EX10 here includes the fixed-hours exemption; EXEN itself is not reset by
                    ' this routine.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        Finally
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Triple-hour pay is the daily salary over an 8-hour day times 3 per hour. Element 2 (taxed)
    ''' equals the amount and element 1 (exempt) stays 0. For example SueldoDiario 400 and 3 hours
    ''' gives 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try

            ' DECLARACION DE VARIABLES LOCALES 
            ' VARIABLE QUE DECLARA 0=SUBTOTAL 1=PROPORCIONAL 2=PARTE_GRAVADA
            Dim PP_RESULT(0 To 3) As Double

            ' 1.- PRECAUCIONES
            ' CUANDO NO HAY HORAS POR SUBSIDIAR O EL TRABAKADOR ESTA EN BAJA AL INICIIO DEL PERIODO
            With mTRABAJADOR
                ' Zero or negative hours return an all-zero array.
                If Horas <= 0 Then Return PP_RESULT
                PP_RESULT(0) = .SueldoDiario / 8 * 3 * Horas
                PP_RESULT(2) = PP_RESULT(0)
                PP_RESULT(2) = PP_RESULT(0)
            End With
            Return PP_RESULT

        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing fails into
            ' the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Double-hour pay is SueldoDiario/8 × 2 per hour. The exempt part is capped by 5 or 10
    ''' reference amounts and by what the week has already exempted (AcumEx). It returns 0 amount, 1
    ''' exempt, 2 taxed and 3 the week's running exempt total.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            ' DECLARACION DE VARIABLES LOCALES 
            ' VARIABLE QUE DECLARA 0=SUBTOTAL 1=PROPORCIONAL 2=PARTE_GRAVADA
            Dim SueldoMinimo As Double
            ' VALOR EMERGENTE DEL CASO LA CATEGORIA IRA SEGUN 5 O 10 SUELDOS MINIMOS EXENTOS 
            Dim VEmergente As Double
            Dim PP_Limite As Double
            Dim PP_RESULT(0 To 4) As Double

            ' 1.- PRECAUCIONES
            ' CUANDO NO HAY HORAS POR SUBSIDIAR O EL TRABAKADOR ESTA EN BAJA AL INICIIO DEL PERIODO
            With mTRABAJADOR
                With mPERIODO
                    If Horas <= 0 Then Return PP_RESULT

                    SueldoMinimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' EN LAS NUEVAS CATEGORIAS, SI EL MINIMO ES 192, EL PODER ADQUISITIVO EXENTO ES 
                    ' EN EL PERÍODO DE PAGO QUINCENAL = 192 * 10 = 1920
                    ' EN EL PERÍODO DE PAGO SEMANAL    = 192 *  5 = 960
                    ' BASADO EN ESO
                    VEmergente = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                    ' For example a reference of 200 gives a limit of 1000 for weekly categories,
                    ' or 2000 for "Q" categories.
                    PP_Limite = SueldoMinimo * VEmergente
                    ' DOBLES_POSITIVOS ES IGUAL A 2 VECES EL SD POR HORAS 
                    PP_RESULT(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                    ' The salary test uses the minimum wage even when ExentoUMA selects the UMA;
                    ' at or below it the whole amount is exempt and element 2 stays 0.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        PP_RESULT(1) = PP_RESULT(0)
                        PP_RESULT(3) = PP_RESULT(0)
                    Else
                        ' SI TODO ES EXENTO 
                        If (PP_RESULT(0) / 2) <= PP_Limite Then
                            ' Above the minimum, half the amount is exempt up to the limit; 900
                            ' gives 450 exempt and 450 taxed, while 2400 with a limit of 1000
                            ' gives 1000 exempt and 1400 taxed.
                            PP_RESULT(1) = PP_RESULT(0) / 2
                            PP_RESULT(2) = PP_RESULT(0) / 2
                            PP_RESULT(3) = PP_RESULT(0) / 2
                        Else
                            PP_RESULT(1) = PP_Limite
                            PP_RESULT(2) = PP_RESULT(0) - PP_Limite
                            PP_RESULT(3) = PP_Limite
                        End If
                    End If
                    ' SI LLEGA A DESCANSOS , FESTIVOS Y NO LE TOCA NADA
                    If AcumEx + PP_RESULT(3) > PP_Limite Then
                        ' Caps against exemptions already taken this week. For example, with a
                        ' limit of 1000, AcumEx 700 and 450 new, the exempt part is 300 and the
                        ' running total is 1000. Element 2 is not changed by this cap.
                        PP_RESULT(1) = PP_Limite - AcumEx
                        If PP_RESULT(1) < 0 Then PP_RESULT(1) = 0
                        PP_RESULT(3) = PP_Limite
                    Else
                        PP_RESULT(3) = AcumEx + PP_RESULT(3)
                    End If
                End With
            End With
            Return PP_RESULT

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed overtime is paid at SueldoDiario/7 × 2 per hour with the same half-exempt split as
    ''' doubles, but always with a limit of 5 reference amounts and no AcumEx cap; element 3 always
    ''' equals element 1.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            ' DECLARACION DE VARIABLES LOCALES 
            ' VARIABLE QUE DECLARA 0=SUBTOTAL 1=PROPORCIONAL 2=PARTE_GRAVADA
            Dim SueldoMinimo As Double
            ' VALOR EMERGENTE DEL CASO LA CATEGORIA IRA SEGUN 5 O 10 SUELDOS MINIMOS EXENTOS 
            Dim VEmergente As Integer
            Dim PP_Limite As Double
            Dim PP_RESULT(0 To 4) As Double

            ' 1.- PRECAUCIONES
            ' CUANDO NO HAY HORAS POR SUBSIDIAR O EL TRABAKADOR ESTA EN BAJA AL INICIIO DEL PERIODO
            With mTRABAJADOR
                If Horas <= 0 Then Return PP_RESULT

                SueldoMinimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' EN LAS NUEVAS CATEGORIAS, SI EL MINIMO ES 192, EL PODER ADQUISITIVO EXENTO ES 
                ' EN EL PERÍODO DE PAGO QUINCENAL = 192 * 10 = 1920
                ' EN EL PERÍODO DE PAGO SEMANAL    = 192 *  5 = 960
                ' BASADO EN ESO

                VEmergente = 5

                PP_Limite = SueldoMinimo * VEmergente

                ' DOBLES_POSITIVOS ES IGUAL A 2 VECES EL SD POR HORAS 
                PP_RESULT(0) = (.SueldoDiario / 7 * 2) * Horas

                ' For example SueldoDiario 350 gives 100 per hour, so 3 hours pays 300, of which
                ' 150 is exempt when the salary is above the minimum.
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    PP_RESULT(1) = PP_RESULT(0)
                    PP_RESULT(3) = PP_RESULT(0)
                Else
                    ' SI TODO ES EXENTO 
                    If (PP_RESULT(0) / 2) <= PP_Limite Then
                        PP_RESULT(1) = PP_RESULT(0) / 2
                        PP_RESULT(2) = PP_RESULT(0) / 2
                        PP_RESULT(3) = PP_RESULT(0) / 2
                    Else
                        PP_RESULT(1) = PP_Limite
                        PP_RESULT(2) = PP_RESULT(0) - PP_Limite
                        PP_RESULT(3) = PP_Limite
                    End If
                End If
            End With
            Return PP_RESULT

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
#End Region
