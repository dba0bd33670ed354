' Calculates payroll perception concepts for one worker by reading and writing entries of a shared
' concept collection keyed by concept codes such as "05", "10", "PGR1" and "EXEN". Each public
' method either takes a hand-captured value (Cap1 when Capturado is set) or derives an amount from
' the worker's salary, dates or time rows, then splits the concept's Total into Exento and
' Gravado. Several methods add into the shared accumulators PGR1, PGR2 and EXEN instead of
' assigning them, so each should run once per calculation, and 08A reads concept 31, which must
' already be computed. The overtime method merges time rows by week, splits hours into double and
' triple time, and spends one weekly exempt budget across doubles, holiday, rest-day and fixed
' hours in that order through the private helpers. Exceptions are shown in a message box and
' swallowed, leaving the collection as far as the method got.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.HERRAMIENTAS

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 05 from pending days (DPEND) times the daily salary, in order of precedence. A
    ''' captured nonzero DPEND day count wins; failing that, a captured 05 amount is used as is;
    ''' failing that, for Operacion "N" only, days are derived from dates. A captured DPEND whose
    ''' Cap1 is 0 ends the chain there, leaving both totals at 0. Concept 05 is fully taxable in
    ''' every case.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal Operacion As String)

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            MyConceptos = mCONCEPTOS
            ' Both totals are cleared first so that any path that sets nothing leaves 0 rather
            ' than an earlier calculation's value.
            MyConceptos.Item("DPEND").Total = 0
            MyConceptos.Item("05").Total = 0

            If MyConceptos.Item("DPEND").Capturado Then
                If MyConceptos.Item("DPEND").Cap1 <> 0 Then
                    MyConceptos.Item("DPEND").Total = MyConceptos.Item("DPEND").Cap1
                    ' Cap1 of 05 mirrors the day count so the days travel with the amount; e.g. 3
                    ' days at a daily salary of 400 give 05.Total = 1200.
                    MyConceptos.Item("05").Cap1 = MyConceptos.Item("DPEND").Total

                    MyConceptos.Item("05").Total = MyConceptos.Item("DPEND").Total *
                                                   mTRABAJADOR.SueldoDiario
                End If

            ElseIf MyConceptos.Item("05").Capturado Then

                If MyConceptos.Item("05").Cap1 <> 0 Then
                    ' Here Cap1 is taken as the amount itself, not as a day count, so no salary
                    ' multiplication happens.
                    MyConceptos.Item("05").Total = MyConceptos.Item("05").Cap1
                End If

            ElseIf Operacion.Trim = "N" Then

                ' Derived days only apply when the worker had no perceptions in the previous
                ' period and the last movement is A or R.
                If mTRABAJADOR.PercPeriodoAnt = 0 And
                   (mTRABAJADOR.UltimoMovimiento = "A" Or
                    mTRABAJADOR.UltimoMovimiento = "R") Then

                    ' The movement date must fall inside the previous period, bounds included;
                    ' otherwise nothing is paid.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                       mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        ' The DayOfYear interval counts calendar days from the movement to the
                        ' start of the current period; e.g. a movement on the 10th and a period
                        ' start on the 16th give 6 days.
                        MyConceptos.Item("DPEND").Total = DateDiff(
                                                          DateInterval.DayOfYear,
                                                          mTRABAJADOR.FechaUltimoMov,
                                                          mPERIODO.FechaInicial)

                        ' A movement dated after the period start gives a negative count; it is
                        ' clamped to 0, which also makes 05 zero.
                        If MyConceptos.Item("DPEND").Total < 0 Then
                            MyConceptos.Item("DPEND").Total = 0
                        End If

                        MyConceptos.Item("05").Cap1 = MyConceptos.Item("DPEND").Total

                        MyConceptos.Item("05").Total = MyConceptos.Item("DPEND").Total *
                                                       mTRABAJADOR.SueldoDiario

                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And
                       mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                    ' Same derivation as above, but using the hire date, for workers with no
                    ' perceptions last period and a blank last movement.
                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And
                       mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        MyConceptos.Item("DPEND").Total = DateDiff(
                                                          DateInterval.DayOfYear,
                                                          mTRABAJADOR.FechaIngreso,
                                                          mPERIODO.FechaInicial)

                        If MyConceptos.Item("DPEND").Total < 0 Then
                            MyConceptos.Item("DPEND").Total = 0
                        End If

                        MyConceptos.Item("05").Cap1 = MyConceptos.Item("DPEND").Total

                        MyConceptos.Item("05").Total = MyConceptos.Item("DPEND").Total *
                                                       mTRABAJADOR.SueldoDiario
                    End If ' Si el trabajadro Ingreso en el periodo anterior

                End If ' Si el trabajador se Reingresó en el periodo anterior
            End If

            ' Runs on every path, including when 05 stayed at 0: pending-day pay is fully taxable.
            MyConceptos.Item("05").Exento = 0
            MyConceptos.Item("05").Gravado = MyConceptos.Item("05").Total - MyConceptos.Item("05").Exento

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 06 is fully exempt. Only a captured Cap1 replaces Total; Total is not cleared first,
    ''' so an uncaptured 06 keeps whatever Total the collection already holds, and that whole amount
    ''' becomes Exento.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            MyConceptos = mCONCEPTOS

            If MyConceptos.Item("06").Capturado Then
                MyConceptos.Item("06").Total = MyConceptos.Item("06").Cap1
            End If

            MyConceptos.Item("06").Exento = MyConceptos.Item("06").Total
            MyConceptos.Item("06").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07 takes Cap1 when captured, otherwise keeps its existing Total; that total is added
    ''' into PGR1 and booked as fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            MyConceptos = mCONCEPTOS

            If MyConceptos.Item("07").Capturado Then
                MyConceptos.Item("07").Total = MyConceptos.Item("07").Cap1
            End If

            ' PGR1 is incremented, not assigned, so each call adds 07 again; calling this method
            ' twice in one calculation counts it twice.
            MyConceptos.Item("PGR1").Total += MyConceptos.Item("07").Total

            MyConceptos.Item("07").Exento = 0
            MyConceptos.Item("07").Gravado = MyConceptos.Item("07").Total - MyConceptos.Item("07").Exento

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as concept 07: captured Cap1 or the existing Total, added into PGR1, fully
    ''' taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            MyConceptos = mCONCEPTOS

            If MyConceptos.Item("08").Capturado Then
                MyConceptos.Item("08").Total = MyConceptos.Item("08").Cap1
            End If

            ' Incremented like PGR1 in the 07 method, so a second call adds 08 again.
            MyConceptos.Item("PGR1").Total += MyConceptos.Item("08").Total

            MyConceptos.Item("08").Exento = 0
            MyConceptos.Item("08").Gravado = MyConceptos.Item("08").Total - MyConceptos.Item("08").Exento

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 08A as a top-up equal to the gap between 16 daily base amounts and concept 31's
    ''' total, for active workers whose CategoriaFactor is "S". It depends on concept 31 already
    ''' being calculated; if 31 is still 0, nothing is paid. The result is added into PGR2 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyConceptos As CLS_COLLECTION_CONCEPTOS
        Dim MyTRABAJADOR As CLS_TRABAJADORc
        Dim MyIntegradoMax As Double


        Try

            MyConceptos = mCONCEPTOS
            MyTRABAJADOR = mTRABAJADOR

            ' Cleared so that an inactive worker, another category or a zero concept 31 leaves 08A
            ' at 0.
            MyConceptos.Item("08A").Total = 0

            ' Called before the worker's Activo and CategoriaFactor are tested below.
            MyTRABAJADOR.LoadKardexBasico()

            If MyConceptos.Item("08A").Capturado Then
                MyConceptos.Item("08A").Total = MyConceptos.Item("08A").Cap1
            ElseIf MyTRABAJADOR.Activo And
                MyTRABAJADOR.CategoriaFactor = "S" Then

                ' The base is the daily UMA when 08A's AplicaUma is "SI", otherwise the minimum
                ' wage; e.g. a base of 100 gives a ceiling of 1600.
                MyIntegradoMax = CDbl(IIf(MyConceptos.Item("08A").AplicaUma = "SI",
                                          gPARAMS02.UMA_Diario,
                                          gPARAMS02.SalarioMinimoDf)) * 16


                If MyConceptos.Item("31").Total <> 0 Then
                    ' Pays only the shortfall and never a negative amount: with a ceiling of 1600,
                    ' concept 31 at 1200 gives 400, and at 2000 gives 0.
                    MyConceptos.Item("08A").Total = Math.Max(0, MyIntegradoMax - MyConceptos.Item("31").Total)
                End If
            End If

            ' Added to PGR2 on every call, including when 08A is zero.
            MyConceptos.Item("PGR2").Total += MyConceptos.Item("08A").Total

            MyConceptos.Item("08A").Exento = 0
            MyConceptos.Item("08A").Gravado = MyConceptos.Item("08A").Total - MyConceptos.Item("08A").Exento

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Distributes overtime (10, 11), holiday (17), rest-day (18) and fixed overtime (10C) pay per
    ''' week, with the sections sharing one exempt budget per week in that order. It does nothing
    ''' when the time collection is Nothing. Only the totals of 10, EX10 and 11 are cleared; Cap1
    ''' values and the totals of 17, 18, 10C, EX17 and EX18 are added to whatever they already hold.
    ''' At the end, EX10, EX17 and EX18 are added into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyPERIODO As CLS_PERIODO
        Dim MyConceptos As CLS_COLLECTION_CONCEPTOS
        Dim ContadorTotal As Integer
        Dim MyMontoAcumAnterior As Double
        Dim Process As Double
        Dim ridHorasExtra As CLS_TIEMPoEXTRA
        Dim row As CLS_TIEMPoEXTRA
        Dim rcolHorasExtra As CLS_TIEMPoEXTRA_COLLECTION
        Dim MySemanaOld As Integer
        Dim MyHorasExtrasDobdes() As Double
        Dim MyHorasExtrasTriples() As Double
        Dim MyHorasFestivas() As Double
        Dim MyHorasDesacanso() As Double
        Dim MyHorasFijas() As Double
        Dim MontoExentoF As Double
        Dim aMontoExento As Double
        Dim factorF As Integer


        ' Para el calculo de fijas
        Dim MyMontoExento As Double
        Dim MyFactor As Integer

        If Not mCONCEPTOSHrs Is Nothing Then

            Try

                MyPERIODO = mPERIODO
                MyConceptos = mCONCEPTOS
                MyConceptos.Item("10").Total = 0
                MyConceptos.Item("EX10").Total = 0
                MyConceptos.Item("11").Total = 0
                MyMontoAcumAnterior = 0

                ' Holds one merged row per week, keyed by the week number as text.
                rcolHorasExtra = New CLS_TIEMPoEXTRA_COLLECTION

                ' Counts raw input rows, not weeks; the count is passed to the helpers as Process.
                ContadorTotal = 0

                For Each row In mCONCEPTOSHrs

                    ContadorTotal = ContadorTotal + 1

                    ' Rows are merged only while consecutive rows share a week, so input must
                    ' arrive grouped by week; each change of week starts a new merged row.
                    If row.Semana <> MySemanaOld Then
                        ridHorasExtra = New CLS_TIEMPoEXTRA
                        ridHorasExtra.ClaveConcepto = row.Semana.ToString
                    Else
                        ridHorasExtra = rcolHorasExtra.Item(row.Semana.ToString)
                    End If

                    ridHorasExtra.DescansoActuales += row.DescansoActuales
                    ridHorasExtra.DescansoAnteriores += row.DescansoAnteriores
                    ridHorasExtra.DescansoTotal += row.DescansoTotal
                    ridHorasExtra.FestivoActual += row.FestivoActual
                    ridHorasExtra.FestivoAnteriores += row.FestivoAnteriores
                    ridHorasExtra.FestivoTotal += row.FestivoTotal
                    ridHorasExtra.HorasExtraActuales += row.HorasExtraActuales
                    ridHorasExtra.HorasExtraAnteriores += row.HorasExtraAnteriores
                    ridHorasExtra.HorasExtraTotales += row.HorasExtraTotales
                    ridHorasExtra.HorasExtra_fijas += row.HorasExtra_fijas
                    ' A week is truncated if any of its rows is; a truncated week later skips
                    ' double, triple, holiday and rest-day pay, and only its fixed hours are
                    ' computed.
                    ridHorasExtra.IsSemanaTrunca = ridHorasExtra.IsSemanaTrunca Or row.IsSemanaTrunca
                    ' ClavePeriodo and Semana keep the values of the week's last row.
                    ridHorasExtra.ClavePeriodo = row.ClavePeriodo
                    ridHorasExtra.Semana = row.Semana
                    ' Only a new week's object is added; a repeated week updates the object
                    ' fetched by its key.
                    If row.Semana <> MySemanaOld Then rcolHorasExtra.Add(ridHorasExtra)

                    MySemanaOld = row.Semana

                Next

                ' Reset so that the first merged week below counts as a change of week.
                MySemanaOld = 0


                ' Exempt base per day: the daily UMA when concept 10 is flagged Exento_UMA,
                ' otherwise the minimum wage.
                MontoExentoF = IIf(MyConceptos.Item("10").Exento_UMA,
                                   gPARAMS02.UMA_Diario,
                                   gPARAMS02.SalarioMinimoDf)



                For Each row In rcolHorasExtra

                    ' Periods whose category starts with "Q" get twice the exempt days; e.g. a
                    ' base of 100 gives a budget of 500, or 1000 for "Q".
                    factorF = IIf(Mid(MyPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                    ' The exempt budget is restored for every merged week and consumed by the
                    ' sections below, in order.
                    aMontoExento = MontoExentoF * factorF


                    ' The accumulated exempt amount restarts when the week changes; after merging,
                    ' that happens on every row unless the same week appears twice.
                    If row.Semana <> MySemanaOld Then

                        ' ONLY SAVE ACUMULADO FIJAS
                        MyMontoAcumAnterior = 0
                    End If

                    Process = ContadorTotal

                    ' Hours up to 9 (18 for "Q" categories) are paid double and the rest triple;
                    ' e.g. 12 hours in a weekly period give 9 double and 3 triple, while in a "Q"
                    ' period they give 12 double and none triple. Both counts are added to
                    ' whatever the merged row already holds.
                    MyFactor = IIf(Mid(MyPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                    ' HORAS EXTRAS DOBLES
                    row.HorasExtraDobles += IIf(row.HorasExtraActuales >= MyFactor _
                                                , MyFactor, row.HorasExtraActuales)

                    row.HorasExtraTriples += IIf(row.HorasExtraActuales >= MyFactor _
                                                 , (row.HorasExtraActuales - MyFactor), 0)

                    If Not row.IsSemanaTrunca Then

                        ' Result slots of the doubles helper: 0 is the pay amount, 1 the exempt
                        ' part, 2 the taxable part, 3 the exempt amount accumulated up to this
                        ' call.
                        MyHorasExtrasDobdes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, row.HorasExtraDobles, 0, Process, MyMontoAcumAnterior, MyConceptos.Item("10").Exento_UMA)
                        MyConceptos.Item("10").Cap1 += row.HorasExtraDobles
                        MyConceptos.Item("10").Total += MyHorasExtrasDobdes(0)

                        ' Acumulado de las horas exentas
                        MyMontoAcumAnterior += MyHorasExtrasDobdes(3)

                        MyMontoExento = MyHorasExtrasDobdes(1)

                        ' Verificamos el capturado y esto para saber si las horas han sido canceladas
                        If MyMontoExento >= aMontoExento Then
                            ' The exempt part covers the remaining budget, so only the budget is
                            ' booked as exempt and the budget is used up; PGR1 is not touched in
                            ' this branch.
                            MyConceptos.Item("EX10").Total += aMontoExento
                            MyConceptos.Item("10").Exento += aMontoExento
                            MyConceptos.Item("10").Gravado = MyConceptos.Item("10").Total - MyConceptos.Item("10").Exento

                            ' Reseteamos el monto
                            aMontoExento = 0

                        Else
                            ' Si el monto exento es distinto de 0 entonces
                            ' es por que su exento fue disminuido a favor de
                            ' renta de exentas 7,8,17,18

                            MyConceptos.Item("EX10").Total += MyHorasExtrasDobdes(1)
                            ' Otherwise the helper's exempt part is booked, its taxable part goes
                            ' to PGR1, and the budget shrinks by what was used, floored at 0.
                            MyConceptos.Item("PGR1").Total += MyHorasExtrasDobdes(2)
                            MyConceptos.Item("10").Exento += MyHorasExtrasDobdes(1)
                            MyConceptos.Item("10").Gravado = MyConceptos.Item("10").Total - MyConceptos.Item("10").Exento
                            aMontoExento -= MyHorasExtrasDobdes(1)
                            aMontoExento = IIf(aMontoExento <= 0, 0, aMontoExento)

                        End If

                        ' Triple hours are never exempt: the helper's whole amount is taxable and
                        ' also goes to PGR1.
                        MyHorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, row.HorasExtraTriples)
                        MyConceptos.Item("11").Cap1 += row.HorasExtraTriples
                        MyConceptos.Item("11").Total += MyHorasExtrasTriples(0)
                        MyConceptos.Item("PGR1").Total += MyHorasExtrasTriples(2)
                        MyConceptos.Item("11").Exento = 0
                        MyConceptos.Item("11").Gravado = MyConceptos.Item("11").Total - MyConceptos.Item("11").Exento


                        ' FESTIVO
                        MyHorasFestivas = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, row.FestivoActual, 0, Process, MyMontoAcumAnterior, MyConceptos.Item("17").Exento_UMA)
                        ' Slot 0 of the holiday result is the amount added to 17, and slot 1 is
                        ' treated as its exempt part.
                        MyConceptos.Item("17").Cap1 += row.FestivoActual
                        MyConceptos.Item("17").Total += MyHorasFestivas(0)

                        ' Acumulado de las horas exentas
                        MyMontoAcumAnterior += MyHorasFestivas(3)

                        MyMontoExento = MyHorasFestivas(1)

                        ' Verificamos el capturado y esto para saber si las horas han sido canceladas
                        If MyMontoExento >= aMontoExento Or (aMontoExento > 0 And MyConceptos.Item("17").Total <> 0 And row.FestivoActual > 0) Then
                            ' SI EL PARAMETRO DE PAGO EXENTO UMA ESTA ACTIVADO ENTONCES Sí EL MONTO EXENTO ES SUPERIOR AL LIMITE ENTONCES SE TOMA EL MONTO
                            ' SI ES MENOR QUE EL MONTO LIMITE ENTONCES ESTA INFORMACION SE TOMO EN EL PUNTO "DE MonutoExento <> 0 Then" Y EL NODO ESTA CLAVEADO CON CERO
                            If aMontoExento > 0 Then

                                ' Reached when the exempt part meets the budget, or when budget
                                ' remains and holiday hours were paid; in both cases the helper's
                                ' full exempt part is booked, even beyond the remaining budget,
                                ' and the budget ends at 0.
                                MyConceptos.Item("EX17").Total += MyHorasFestivas(1)
                                MyConceptos.Item("17").Exento += MyHorasFestivas(1)
                                MyConceptos.Item("17").Gravado = MyConceptos.Item("17").Total - MyConceptos.Item("17").Exento

                                ' Reseteamos el monto
                                aMontoExento = 0

                            ElseIf MyConceptos.Item("17").Total <> 0 And MyMontoExento > 0 Then
                                ' SUMAREMOS CERO PARA FORZAR EL NODO EN TOTAL CERO     
                                MyConceptos.Item("EX17").Total += 0
                                ' With no budget left, only Gravado is refreshed, so the new
                                ' holiday pay stays taxable, and the budget is held at 0.
                                MyConceptos.Item("17").Exento += 0
                                MyConceptos.Item("17").Gravado = MyConceptos.Item("17").Total - MyConceptos.Item("17").Exento
                                aMontoExento = 0
                            End If

                        Else
                            ' Si el monto exento es distinto de 0 entonces
                            ' es por que su exento fue disminuido a favor de
                            ' renta de exentas 7,8,17,18
                            If MyMontoExento <> 0 Then

                                ' Partial use: the exempt part is booked and subtracted from the
                                ' budget, floored at 0.
                                MyConceptos.Item("EX17").Total += MyMontoExento
                                MyConceptos.Item("17").Exento += MyMontoExento
                                MyConceptos.Item("17").Gravado = MyConceptos.Item("17").Total - MyConceptos.Item("17").Exento
                                aMontoExento -= MyMontoExento
                                aMontoExento = IIf(aMontoExento <= 0, 0, aMontoExento)

                            ElseIf MyConceptos.Item("17").Total <> 0 And MyMontoExento > 0 Then
                                ' SUMAREMOS CERO PARA FORZAR EL NODO EN TOTAL CERO
                                MyConceptos.Item("EX17").Total += 0
                                MyConceptos.Item("17").Exento += 0
                                MyConceptos.Item("17").Gravado = MyConceptos.Item("17").Total - MyConceptos.Item("17").Exento
                                aMontoExento = 0
                            End If
                        End If


                        ' DESCANSO
                        MyHorasDesacanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, row.DescansoActuales, 0, Process, MyMontoAcumAnterior, MyConceptos.Item("18").Exento_UMA)
                        MyConceptos.Item("18").Cap1 += row.DescansoActuales
                        MyConceptos.Item("18").Total += MyHorasDesacanso(0)

                        ' Acumulado de las horas exentas
                        MyMontoAcumAnterior += MyHorasDesacanso(3)

                        ' Unlike the other sections, the rest-day test uses slot 3 of its result,
                        ' while the partial branch books slot 1.
                        MyMontoExento = MyHorasDesacanso(3)

                        ' Verificamos el capturado y esto para saber si las horas han sido canceladas
                        If MyMontoExento >= aMontoExento And aMontoExento > 0 Then
                            ' Slot 3 covers the remaining budget, so only the budget is booked as
                            ' exempt and it is used up.
                            MyConceptos.Item("EX18").Total += aMontoExento
                            MyConceptos.Item("18").Exento += aMontoExento
                            MyConceptos.Item("18").Gravado = MyConceptos.Item("18").Total - MyConceptos.Item("18").Exento

                            ' Reseteamos el monto
                            aMontoExento = 0

                        ElseIf MyMontoExento > 0 And aMontoExento > 0 And MyMontoExento < aMontoExento Then

                            ' Slot 3 is positive but below the budget: slot 1 is booked and the
                            ' budget is reduced by it, floored at 0.
                            MyConceptos.Item("EX18").Total += MyHorasDesacanso(1)
                            MyConceptos.Item("18").Exento += MyHorasDesacanso(1)
                            MyConceptos.Item("18").Gravado = MyConceptos.Item("18").Total - MyConceptos.Item("18").Exento
                            aMontoExento -= MyHorasDesacanso(1)
                            aMontoExento = IIf(aMontoExento <= 0, 0, aMontoExento)

                        ElseIf MyConceptos.Item("18").Total <> 0 And MyMontoExento >= 0 Then
                            ' SUMAMOS UN CERO PARA FORZAR EL NODO EN TOTAL CERO 
                            MyConceptos.Item("EX18").Total += 0
                            ' No budget left, or nothing exempt: 18 only has Gravado refreshed,
                            ' and the budget is set to 0.
                            MyConceptos.Item("18").Exento += 0
                            MyConceptos.Item("18").Gravado = MyConceptos.Item("18").Total - MyConceptos.Item("18").Exento
                            aMontoExento = 0
                        End If


                    End If

                    ' HORA EXTRAS FIJAS =============================================================================================================
                    MyHorasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, row.HorasExtra_fijas, 0, Process, MyMontoAcumAnterior, MyConceptos.Item("10C").Exento_UMA)
                    ' Fixed hours are computed for every week, truncated or not, using whatever
                    ' budget the sections above left; their exempt part counts toward EX10 but is
                    ' held in 10C's Exento.
                    MyConceptos.Item("10C").Cap1 += row.HorasExtra_fijas
                    MyConceptos.Item("10C").Total += MyHorasFijas(0)

                    ' Acumulado de las horas exentas
                    MyMontoAcumAnterior += MyHorasFijas(1)

                    ' For fixed hours, slot 1 feeds both the accumulated exempt amount and the
                    ' budget test.
                    MyMontoExento = MyHorasFijas(1)

                    ' Verificamos el capturado y esto para saber si las horas han sido canceladas
                    If MyMontoExento >= aMontoExento And aMontoExento > 0 Then
                        ' Same three cases as the rest-day section: cover the budget, use part of
                        ' it, or refresh Gravado and zero the budget.
                        MyConceptos.Item("EX10").Total += aMontoExento
                        MyConceptos.Item("10C").Exento += aMontoExento
                        MyConceptos.Item("10C").Gravado = MyConceptos.Item("10C").Total - MyConceptos.Item("10C").Exento

                        ' Reseteamos el monto
                        aMontoExento = 0

                    ElseIf MyMontoExento > 0 And aMontoExento > 0 And MyMontoExento < aMontoExento Then

                        MyConceptos.Item("EX10").Total += MyHorasFijas(1)
                        MyConceptos.Item("10C").Exento += MyHorasFijas(1)
                        MyConceptos.Item("10C").Gravado = MyConceptos.Item("10C").Total - MyConceptos.Item("10C").Exento
                        aMontoExento -= MyHorasFijas(1)
                        aMontoExento = IIf(aMontoExento <= 0, 0, aMontoExento)

                    ElseIf MyConceptos.Item("10C").Total <> 0 And MyMontoExento >= 0 Then
                        ' SUMAMOS UN CERO PARA FORZAR EL NODO EN TOTAL CERO 
                        MyConceptos.Item("EX10").Total += 0
                        MyConceptos.Item("10C").Exento += 0
                        MyConceptos.Item("10C").Gravado = MyConceptos.Item("10C").Total - MyConceptos.Item("10C").Exento
                        aMontoExento = 0
                    End If

                    ' Remembered so that the next merged week is recognised as a change.
                    MySemanaOld = row.Semana

                Next
                ' =============================================================================================================================================

                MyConceptos.Item("EXEN").Total += MyConceptos.Item("EX10").Total
                ' EXEN is incremented, so each call adds these exempt totals again.
                MyConceptos.Item("EXEN").Total += MyConceptos.Item("EX17").Total
                MyConceptos.Item("EXEN").Total += MyConceptos.Item("EX18").Total

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try

        End If

    End Function

    ''' <summary>
    ''' Triple-time pay is the daily salary over an 8-hour day, times 3, times the hours; e.g. a
    ''' daily salary of 800 and 3 hours give 100 × 3 × 3 = 900, held in slot 0 and as taxable in
    ''' slot 2. Zero or negative hours leave all four slots at 0. If an exception occurs, the return
    ''' value stays Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyTRABAJADOR As CLS_TRABAJADORc
        Dim resultado(3) As Double

        Try

            MyTRABAJADOR = mTRABAJADOR

            If Horas > 0 Then
                resultado(0) = (MyTRABAJADOR.SueldoDiario / 8) * 3 * Horas
                resultado(2) = resultado(0)
                resultado(2) = resultado(0)
            End If

            SUB_HORAS_EXTRAS_TRIPLES_01_ = resultado

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits double-time pay into exempt and taxable parts under a cap of 5 daily base amounts, or
    ''' 10 when the period category starts with "Q". Workers earning at most the minimum wage get
    ''' all of it exempt; otherwise half is exempt, up to the cap. Slot 3 returns the running exempt
    ''' total including AcumEx, held at the cap. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal ExentoUMA As Boolean) As Double()

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyTRABAJADOR As CLS_TRABAJADORc
        Dim MyPERIODO As CLS_PERIODO
        Dim resultado(4) As Double
        Dim MyMontoExento As Double


        Try

            MyTRABAJADOR = mTRABAJADOR
            MyPERIODO = mPERIODO


            If Horas > 0 Then

                Dim MontoExento As Double = IIf(ExentoUMA,
                                                gPARAMS02.UMA_Diario,
                                                gPARAMS02.SalarioMinimoDf)

                Dim factor As Double = IIf(Mid(MyPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                'factor en UMAS
                MyMontoExento = MontoExento * factor


                'sueldo_diario*2/8*suma_du_2 <suma_du_2>

                '======================================>>

                resultado(0) = (MyTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                'Verificamos si su sueldo diario es menor o igual al salario minimo entonces
                'Todo es gravable
                If MyTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    ' At or below the minimum wage the whole amount is exempt and slot 2 stays 0;
                    ' the minimum wage is used for this test even when the cap base is the UMA.
                    resultado(1) = resultado(0)
                    resultado(3) = resultado(0)
                ElseIf (resultado(0) / 2) <= MyMontoExento Then
                    ' Half is exempt and half taxable while that half fits under the cap; e.g. a
                    ' daily salary of 800 and 4 hours give 800 pay, split 400 exempt and 400
                    ' taxable under a cap of 500.
                    resultado(1) = resultado(0) / 2
                    resultado(2) = resultado(0) / 2
                    resultado(3) = resultado(0) / 2
                Else
                    ' Half exceeds the cap, so the cap is exempt and the rest taxable; e.g. 9
                    ' hours at a daily salary of 800 give 1800, split 500 exempt and 1300 taxable.
                    resultado(1) = MyMontoExento
                    resultado(2) = resultado(0) - MyMontoExento
                    resultado(3) = MyMontoExento
                End If


                ' Acumulamos el acumulado de las exentas anteriormente
                If (AcumEx + resultado(3)) > MyMontoExento Then
                    ' Earlier exempt amounts (AcumEx) limit this one: with a cap of 500, AcumEx of
                    ' 200 and 400 new exempt, slot 1 becomes 300 and slot 3 becomes 500; slot 2
                    ' keeps the value computed above.
                    resultado(1) = (MyMontoExento - AcumEx)

                    ' Cuando operamos en la nomina ordinaria no puede el exento ser negativo, en la complementaria si
                    If resultado(1) < 0 Then
                        resultado(1) = 0
                    End If

                    resultado(3) = MyMontoExento
                Else
                    ' Within the cap, slot 3 simply adds the new exempt part to AcumEx.
                    resultado(3) = AcumEx + resultado(3)
                End If


            End If

            ' Retornamos el resultado
            SUB_HORAS_EXTRAS_DOBLES_P_ = resultado

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fixed overtime pay is the daily salary over 7, times 2, times the hours, with an exempt cap
    ''' of 5 daily base amounts whatever the category. The split follows the doubles helper (all
    ''' exempt at or below the minimum wage, otherwise half up to the cap), but AcumEx is not
    ''' applied, so slot 3 equals slot 1. E.g. a daily salary of 700 and 3 hours give 600, split 300
    ''' exempt and 300 taxable under a cap of 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double,
                                              ByVal MontoAnterior As Double,
                                              ByVal nExentos As Integer,
                                              ByVal AcumEx As Double,
                                              ByVal ExentoUMA As Boolean) As Double()

        ' - OBJETOS GLOBALES
        '*******************************************************************
        Dim MyTRABAJADOR As CLS_TRABAJADORc
        Dim MyMontoExento As Double
        Dim resultado(4) As Double

        Try

            MyTRABAJADOR = mTRABAJADOR

            If Horas > 0 Then

                MyMontoExento = (CDbl(IIf(ExentoUMA,
                                          gPARAMS02.UMA_Diario,
                                          gPARAMS02.SalarioMinimoDf)) * 5)

                resultado(0) = ((MyTRABAJADOR.SueldoDiario / 7) * 2) * Horas

                If MyTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    resultado(1) = resultado(0)
                    resultado(3) = resultado(0)
                ElseIf (resultado(0) / 2) <= MyMontoExento Then
                    resultado(1) = (resultado(0) / 2)
                    resultado(2) = (resultado(0) / 2)
                    resultado(3) = (resultado(0) / 2)
                Else
                    resultado(1) = MyMontoExento
                    resultado(2) = (resultado(0) - MyMontoExento)
                    resultado(3) = MyMontoExento
                End If

            End If

            ' Retornamos el resultado
            SUB_HORAS_EXTRAS_FIJAS_P_ = resultado

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
