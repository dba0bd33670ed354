' Computes several payroll concepts for one worker and period by reading and writing entries of a
' shared concepts collection keyed by code, chiefly through each entry's Capturado, Cap1, Total,
' Exento and Gravado values. Most routines first honour a captured value and otherwise apply a
' formula, then set Exento and Gravado so that Gravado is Total minus Exento; some also add into
' the PGR1, PGR2 or EXEN totals. The overtime routine merges time records by week, then prices
' each week through private helpers that return amount arrays, drawing one weekly exempt cap down
' in order across doubles, holidays, rest days and fixed hours. Errors are shown in a message box
' and the routine stops with whatever it had already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_CALCULO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO
    '    DIAS PENDIENTES
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal Operacion As String)
        Try

            With mCONCEPTOS
                ' Both totals start at zero, so when no branch below applies, 05 ends with no
                ' amount. One such case is DPEND captured with a Cap1 of 0: it skips both the 05
                ' capture and the automatic count.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                '///Metodo captura y sus condiciones
                If .Item("DPEND").Capturado Then
                    ' Cap1 of DPEND is a number of days. It becomes the 05 quantity and is paid at
                    ' the daily wage, e.g. 3 days at 400 gives 1,200.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If


                ' Here Cap1 of 05 is taken as the amount itself, not as days, and no DPEND count
                ' is produced.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                ElseIf Operacion.Trim = "N" Then
                    ' The automatic count runs only for operation N, when nothing was paid in the
                    ' previous period and the last movement is A or R. And evaluates both sides of
                    ' each test.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                    (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        ' The movement date must fall inside the previous period's dates;
                        ' otherwise no days are owed and both totals stay 0.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear counts whole days from the movement date to
                            ' the current period's start. For example, a movement on the 10th and
                            ' a period starting on the 16th gives 6 days.
                            .Item("DPEND").Total = CLng(DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial))
                            'numero de dias que no se le pago
                            If .Item("DPEND").Total < 0 Then
                                ' A movement dated after the period start gives a negative
                                ' difference, which is treated as no pending days.
                                .Item("DPEND").Total = 0
                            End If
                            ' The counted days go into 05's Cap1 and are paid at the daily wage,
                            ' as in the captured DPEND case.
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If


                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                        ' With no last movement, the hire date takes the place of the movement
                        ' date, under the same previous-period window and the same day count.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = CLng(DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial))
                            'numero de dias que no se le pago
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If


                    End If
                End If


                ' 05 is fully taxable: Exento is forced to 0, so Gravado equals Total in every
                ' branch.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' Errors only raise a message box, and concept values written before the failure stay
            ' as they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    '    REMBOLSO INFONAVIT
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' This routine never clears 06, so without a capture the existing Total is kept.
            With mCONCEPTOS

                '///Metodo captura y sus condiciones
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If


                ' The whole 06 amount is exempt and nothing is taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    '    COMPENSACION O INGRESOS PAGADOS EN EXCESO A TRAS.RETROACTIVOS A PAGAR EN ESTE PRO.
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                '///Metodo captura y sus condiciones
                If .Item("07").Capturado Then
                    ' Total changes only when captured; otherwise its current value is what gets
                    ' accumulated and taxed.
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is added to rather than assigned, so each call adds 07 again; running this
                ' twice in one calculation counts 07 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0

                ' 07 is fully taxable because Exento was just set to 0.
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    '    COMPENSACION O INGRESOS PAGADOS EN EXCESO A TRAS.RETROACTIVOS A PAGAR EN ESTE PRO.
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                '///Metodo captura y sus condiciones
                If .Item("08").Capturado Then
                    ' Same pattern as 07: the captured or existing amount is accumulated into PGR1
                    ' on every call and taxed in full.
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
    '	COMPENSACIONES Completo con Cordzantes, a fiscal laboral
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                ' Starting from 0 means 08A pays nothing when it is not captured and concept 31
                ' has no amount.
                .Item("08A").Total = 0

                ' Loads the worker's basic kardex before the amount is worked out; the call is
                ' made on the worker passed in.
                mTrab.LoadKardexBasico()
                Dim Compensacion As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    'aplicar formula
                    Compensacion = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 16

                    'Cordzantes
                    If .Item("31").Total <> 0 Then
                        ' The formula amount is 16 daily units, using UMA_Diario when AplicaUma is
                        ' SI and SalarioMinimoDf otherwise, minus concept 31's Total. For example,
                        ' 16 × 100 = 1,600, minus 1,200 gives 400. Concept 31 must already be
                        ' computed, and a 31 above the formula amount gives a negative 08A.
                        .Item("08A").Total = Compensacion - .Item("31").Total
                    End If
                End If


                ' PGR2 accumulates 08A on every call, as PGR1 does in the 07 and 08 routines.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0


                ' 08A is fully taxable, whether captured or computed.
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits each week's overtime into doubles and triples and prices them, together with holiday
    ''' (17), rest-day (18) and fixed-hours (10C) pay, under one weekly exempt cap. Nothing happens
    ''' when no time collection is given. Only the 10, EX10 and 11 totals are reset here. Cap1,
    ''' Exento and the 17, 18, 10C, EX17 and EX18 values are added to, so they build on whatever
    ''' they held on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Dim CONCEPTOHrs As CLS_TIEMPoEXTRA
            'Redimension de exentos(topes)
            Dim tmpHrs As CLS_TIEMPoEXTRA
            ' Holds one merged record per week, looked up by the week number as text, which is
            ' also stored in ClaveConcepto.
            Dim ColeccionHrs As CLS_TIEMPoEXTRA_COLLECTION
            'Para Horas Total: 
            'Datos de salida:
            Dim Calculo_HrsDP() As Double
            Dim Calculo_HrsTP() As Double
            Dim Calculo_HrsPL() As Double
            Dim Calculo_Dscs() As Double
            Dim Calculo_Estimulo() As Double
            ' Counts input rows, not weeks; the count is passed to the helpers as nExentos.
            Dim i_Exentos As Integer
            ' Running exempt figure within the current week, passed back into each helper call.
            Dim AcumEx As Double
            Dim LIMITE1 As Integer
            Dim LIMITE2 As Double
            ' The last week seen. As an Integer it starts at 0.
            Dim PrevSem As Integer
            ' Daily base used to build the weekly cap in ImpHEX, which holds what remains of that
            ' cap as exemptions are granted.
            Dim LIMITE As Double
            Dim ImpHEX As Double
            Dim i_ExentosA As Double
            Try
                With mPERIODO
                    With mCONCEPTOS
                        '***Inicializacion
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        AcumEx = 0
                        ColeccionHrs = New CLS_TIEMPoEXTRA_COLLECTION
                        i_Exentos = 0
                        For Each CONCEPTOHrs In mCONCEPTOSHrs
                            i_Exentos += 1
                            'Se agrupan las horas por semana en caso de que se lleguen a tener mas de una fila por semana
                            If CONCEPTOHrs.Semana <> PrevSem Then
                                ' A week that differs from the previous row starts a new merged
                                ' record, while a repeat of the same week adds into the record
                                ' already stored. Only adjacent rows merge, so rows must arrive
                                ' ordered by week. A first row of week 0 matches the initial
                                ' PrevSem and is looked up instead of created.
                                tmpHrs = New CLS_TIEMPoEXTRA
                                tmpHrs.ClaveConcepto = CONCEPTOHrs.Semana.ToString
                            Else
                                tmpHrs = ColeccionHrs.Item(CONCEPTOHrs.Semana.ToString())

                            End If
                            With tmpHrs
                                .DescansoActuales += CONCEPTOHrs.DescansoActuales
                                .DescansoAnteriores += CONCEPTOHrs.DescansoAnteriores
                                .DescansoTotal += CONCEPTOHrs.DescansoTotal
                                .FestivoActual += CONCEPTOHrs.FestivoActual
                                .FestivoAnteriores += CONCEPTOHrs.FestivoAnteriores
                                .FestivoTotal += CONCEPTOHrs.FestivoTotal
                                .HorasExtraActuales += CONCEPTOHrs.HorasExtraActuales
                                .HorasExtraAnteriores += CONCEPTOHrs.HorasExtraAnteriores
                                .HorasExtraTotales += CONCEPTOHrs.HorasExtraTotales
                                .HorasExtra_fijas += CONCEPTOHrs.HorasExtra_fijas
                                .ClavePeriodo = CONCEPTOHrs.ClavePeriodo
                                .Semana = CONCEPTOHrs.Semana
                                ' A week counts as truncated if any of its rows is.
                                .IsSemanaTrunca = .IsSemanaTrunca Or CONCEPTOHrs.IsSemanaTrunca
                            End With
                            ' Only new records are added; repeats were already changed in place
                            ' through the looked-up record.
                            If CONCEPTOHrs.Semana <> PrevSem Then ColeccionHrs.Add(tmpHrs)
                            PrevSem = CONCEPTOHrs.Semana

                        Next

                        PrevSem = 0
                        ' Concept 10's Exento_UMA chooses the cap's daily base: UMA_Diario when
                        ' set, SalarioMinimoDf otherwise.
                        LIMITE = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each CONCEPTOHrs In ColeccionHrs
                            LIMITE1 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The cap is 5 daily units, or 10 when the period category starts with
                            ' Q. For example, a base of 100 gives 500 per week, or 1,000. ImpHEX
                            ' is rebuilt for each week and drawn down by every exemption below.
                            ImpHEX = LIMITE * LIMITE1
                            If CONCEPTOHrs.Semana <> PrevSem Then
                                ' The running exempt figure restarts whenever the week changes.
                                AcumEx = 0
                            End If
                            i_ExentosA = i_Exentos
                            LIMITE1 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            ' Up to 9 hours (18 for Q categories) are doubles and the rest are
                            ' triples. For example, 12 hours in a weekly period gives 9 doubles
                            ' and 3 triples. Both counts are added to the merged record's existing
                            ' values.
                            CONCEPTOHrs.HorasExtraDobles += IIf(CONCEPTOHrs.HorasExtraActuales >= LIMITE1, LIMITE1, CONCEPTOHrs.HorasExtraActuales)
                            CONCEPTOHrs.HorasExtraTriples += IIf(CONCEPTOHrs.HorasExtraActuales >= LIMITE1, CONCEPTOHrs.HorasExtraActuales - LIMITE1, 0)
                            '******************************************************
                            If Not CONCEPTOHrs.IsSemanaTrunca Then

                                ' Truncated weeks are skipped entirely, so none of their hours,
                                ' holidays or rest days are paid here, and PrevSem is not updated.
                                ' The helper's array holds the amount (0), exempt part (1),
                                ' taxable part (2) and running exempt figure (3).
                                Calculo_HrsDP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, CONCEPTOHrs.HorasExtraDobles, 0, i_ExentosA, AcumEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += CONCEPTOHrs.HorasExtraDobles
                                .Item("10").Total += Calculo_HrsDP(0)
                                AcumEx += Calculo_HrsDP(3)
                                LIMITE2 = Calculo_HrsDP(1)
                                ' When the exempt part reaches the remaining cap, only the cap is
                                ' exempted and the cap is used up; e.g. a cap of 500 and an exempt
                                ' part of 600 records 500. Otherwise the whole exempt part counts,
                                ' the taxable part goes to PGR1 and the cap shrinks, e.g. 500 −
                                ' 300 leaves 200, never below 0.
                                If LIMITE2 >= ImpHEX Then
                                    .Item("EX10").Total += ImpHEX
                                    .Item("10").Exento += ImpHEX

                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    'Importe acumulado
                                    ImpHEX = 0
                                Else
                                    .Item("EX10").Total += Calculo_HrsDP(1)
                                    .Item("PGR1").Total += Calculo_HrsDP(2)
                                    .Item("10").Exento += Calculo_HrsDP(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ImpHEX -= Calculo_HrsDP(1)

                                    ImpHEX = IIf(ImpHEX <= 0, 0, ImpHEX)
                                End If
                                '*********************************************************************
                                Calculo_HrsTP = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, CONCEPTOHrs.HorasExtraTriples)
                                ' Triples are fully taxable: their amount goes into PGR1 and
                                ' 11.Exento stays 0. They do not draw on the weekly cap.
                                .Item("11").Cap1 += CONCEPTOHrs.HorasExtraTriples
                                .Item("11").Total += Calculo_HrsTP(0)
                                .Item("PGR1").Total += Calculo_HrsTP(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                '*********************************************************************
                                Calculo_HrsPL = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, CONCEPTOHrs.FestivoActual, 0, i_ExentosA, AcumEx, .Item("17").Exento_UMA)
                                ' Holidays use their own helper with the running exempt figure and
                                ' concept 17's own Exento_UMA; slot (1) is the exempt part.
                                .Item("17").Cap1 += CONCEPTOHrs.FestivoActual
                                .Item("17").Total += Calculo_HrsPL(0)
                                AcumEx += Calculo_HrsPL(3)
                                LIMITE2 = Calculo_HrsPL(1)
                                ' Whenever some cap remains and there is holiday pay for positive
                                ' days, the full exempt part is recorded, not trimmed to the cap,
                                ' and the cap is closed. 17.Total is cumulative, so earlier weeks'
                                ' pay also satisfies this test. With no cap left but a positive
                                ' exempt part, 17 gets no exemption.
                                If LIMITE2 >= ImpHEX Or (ImpHEX > 0 And .Item("17").Total <> 0 And CONCEPTOHrs.FestivoActual > 0) Then
                                    If ImpHEX > 0 Then
                                        .Item("EX17").Total += Calculo_HrsPL(1)
                                        .Item("17").Exento += Calculo_HrsPL(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        'Importe acumulado
                                        ImpHEX = 0
                                    ElseIf .Item("17").Total <> 0 And LIMITE2 > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        ImpHEX = 0
                                    End If
                                Else
                                    ' Reached when the exempt part is below the cap and the first
                                    ' test failed. A nonzero part is exempted and deducted from
                                    ' the cap, floored at 0.
                                    If LIMITE2 <> 0 Then
                                        '***************
                                        .Item("EX17").Total += LIMITE2
                                        .Item("17").Exento += LIMITE2
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        ImpHEX -= LIMITE2
                                        ImpHEX = IIf(ImpHEX <= 0, 0, ImpHEX)
                                    Else
                                        If .Item("17").Total <> 0 And LIMITE2 > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0

                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                            ImpHEX = 0
                                        End If
                                    End If
                                End If

                                '*********************************************************************
                                Calculo_Dscs = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, CONCEPTOHrs.DescansoActuales, 0, i_ExentosA, AcumEx, .Item("18").Exento_UMA)
                                ' Rest days follow the same cap logic, except that the comparison
                                ' uses the running figure in slot (3) while a partial exemption
                                ' adds slot (1).
                                .Item("18").Cap1 += CONCEPTOHrs.DescansoActuales
                                .Item("18").Total += Calculo_Dscs(0)
                                AcumEx += Calculo_Dscs(3)
                                LIMITE2 = Calculo_Dscs(3)
                                ' If cap remains and the running figure is at or above it, only
                                ' the remaining cap is exempted; e.g. 200 left means 200 exempt.
                                ' The cap then closes.
                                If LIMITE2 >= ImpHEX And ImpHEX > 0 Then
                                    .Item("EX18").Total += ImpHEX
                                    .Item("18").Exento += ImpHEX

                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    'Importe acumulado
                                    ImpHEX = 0
                                ElseIf (LIMITE2 > 0 And ImpHEX > 0 And LIMITE2 < ImpHEX) Then
                                    '***************

                                    .Item("EX18").Total += Calculo_Dscs(1)
                                    .Item("18").Exento += Calculo_Dscs(1)

                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    ImpHEX -= Calculo_Dscs(1)
                                    ImpHEX = IIf(ImpHEX <= 0, 0, ImpHEX)
                                Else
                                    ' With no cap left, or nothing exempt, but some rest-day pay,
                                    ' nothing is exempted, 18 is fully taxable and the cap stays
                                    ' closed.
                                    If Calculo_Dscs(0) <> 0 And LIMITE2 >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0

                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                        ImpHEX = 0
                                    End If
                                End If

                                '*********************************************************************

                                Calculo_Estimulo = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, CONCEPTOHrs.HorasExtra_fijas, 0, i_ExentosA, AcumEx, .Item("10C").Exento_UMA)
                                ' Fixed hours use their own helper, whose slot (1) feeds both
                                ' AcumEx and the cap test. Their exemptions are reported in EX10,
                                ' shared with doubles, rather than in a separate total.
                                .Item("10C").Cap1 += CONCEPTOHrs.HorasExtra_fijas
                                .Item("10C").Total += Calculo_Estimulo(0)
                                AcumEx += Calculo_Estimulo(1)
                                LIMITE2 = Calculo_Estimulo(1)
                                If LIMITE2 >= ImpHEX And ImpHEX > 0 Then
                                    .Item("EX10").Total += ImpHEX
                                    .Item("10C").Exento += ImpHEX

                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    'Importe acumulado
                                    ImpHEX = 0
                                ElseIf (LIMITE2 > 0 And ImpHEX > 0 And LIMITE2 < ImpHEX) Then
                                    .Item("EX10").Total += Calculo_Estimulo(1)
                                    .Item("10C").Exento += Calculo_Estimulo(1)

                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    ImpHEX -= Calculo_Estimulo(1)
                                    ImpHEX = IIf(ImpHEX <= 0, 0, ImpHEX)
                                Else
                                    ' Same fallback as rest days: once the cap is gone, 10C gets
                                    ' no exemption.
                                    If .Item("10C").Total <> 0 And LIMITE2 >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0

                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                        ImpHEX = 0
                                    End If
                                End If
                                ' Only processed weeks update PrevSem.
                                PrevSem = CONCEPTOHrs.Semana

                            End If
                        Next
                        ' EX17 and EX18 are added in full as they stand, including any values held
                        ' before this call, since this routine does not clear them.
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
    ''' Prices triple-time hours at three times an hourly rate of SueldoDiario / 8. For example, 400
    ''' / 8 = 50, × 3 = 150 per hour, × 2 hours = 300. All of it is taxable: slot (2) copies slot
    ''' (0) while slots (1) and (3) stay 0. Zero or negative hours return four zeros. If an
    ''' exception is raised the result is never assigned, so Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal Horas As Double) As Double()
        Dim mTrab As CLS_TRABAJADORc
        Dim vResult(3) As Double
        Try
            'Obtencion de X de los conceptos
            mTrab = mTRABAJADOR
            '---------------------------------------------------------------------------------------------------------------------------------------------------------------------
            If Horas > 0 Then
                vResult(0) = ((mTrab.SueldoDiario / 8) * 3) * Horas
                'Valores pre establecidos en lugar
                vResult(2) = vResult(0)
                vResult(2) = vResult(0)


            End If
            'Devuelve resultado
            SUB_HORAS_EXTRAS_TRIPLES_01_ = vResult
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double-time hours at SueldoDiario / 8 × 2 per hour and splits the amount against a
    ''' cap of 5 daily units, or 10 for Q categories. It returns five slots: amount (0), exempt (1),
    ''' taxable (2) and running exempt figure (3); slot (4) is never written. Zero or negative hours
    ''' give all zeros, and an exception leaves the result as Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal Horas As Double, _
                                            ByVal MontoAnterior As Double, _
                                            ByVal nExentos As Integer, _
                                            ByVal AcumEx As Double, _
                                            ByVal ExentoUMA As Boolean) As Double()
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim vResult(4) As Double
        Dim ImporteCalculo3 As Double

        Try
            'Obtencion de X de los conceptos
            mTrab = mTRABAJADOR
            'Obtencion de X de los conceptos
            mPer = mPERIODO
            '---------------------------------------------------------------------------------------------------------------------------------------------------------------------
            If Horas > 0 Then

                Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim LIMITE1 As Double = IIf(Mid(mPer.Categoria, 1, 1) = "Q", 10, 5)

                ImporteCalculo3 = UMA * LIMITE1

                'dobles
                vResult(0) = ((mTrab.SueldoDiario / 8) * 2) * Horas
                ' A worker at or below SalarioMinimoDf has the whole amount exempt and nothing in
                ' slot (2).
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    'Exento
                    vResult(1) = vResult(0)
                    'Gravado
                    vResult(3) = vResult(0)
                Else
                    ' Otherwise half the amount is exempt, up to the cap. Example with daily 400,
                    ' base 100 and a weekly period: the cap is 500. 9 hours give 400 / 8 × 2 × 9 =
                    ' 900, half is 450 ≤ 500, so 450 is exempt and 450 taxable. 12 hours give
                    ' 1,200, half is 600 > 500, so 500 is exempt and 700 taxable.
                    If vResult(0) / 2 <= ImporteCalculo3 Then
                        vResult(1) = vResult(0) / 2
                        vResult(2) = vResult(0) / 2
                        vResult(3) = vResult(0) / 2
                    Else
                        vResult(1) = ImporteCalculo3
                        vResult(2) = vResult(0) - ImporteCalculo3
                        vResult(3) = ImporteCalculo3
                    End If
                End If

                ' Adds the week's prior exempt figure. If the sum passes the cap, the exempt part
                ' shrinks to what remains (not below 0) and the running figure becomes the cap;
                ' e.g. AcumEx 200 plus 450 exceeds 500, giving 300 exempt and slot (3) = 500. Slot
                ' (2) keeps the value set above.
                If AcumEx + vResult(3) > ImporteCalculo3 Then
                    vResult(1) = ImporteCalculo3 - AcumEx
                    If vResult(1) < 0 Then
                        vResult(1) = 0
                    End If
                    vResult(3) = ImporteCalculo3
                Else
                    vResult(3) = AcumEx + vResult(3)
                End If
            End If

            'Devuelve resultado
            SUB_HORAS_EXTRAS_DOBLES_P_ = vResult
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices fixed hours at SueldoDiario / 7 × 2 per hour, e.g. daily 350 gives 100 per hour. The
    ''' cap is always 5 daily units, with no Q adjustment. The split matches the doubles helper but
    ''' has no running-figure step, so slot (3) holds only this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal Horas As Double, _
                                           ByVal MontoAnterior As Double, _
                                           ByVal nExentos As Integer, _
                                           ByVal AcumEx As Double, _
                                           ByVal ExentoUMA As Boolean) As Double()
        Dim mTrab As CLS_TRABAJADORc
        Dim vResult(4) As Double
        Dim ImporteCalculo3 As Double

        Try
            mTrab = mTRABAJADOR
            '-----------------------------
            If Horas > 0 Then
                ImporteCalculo3 = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                'Simples
                vResult(0) = ((mTrab.SueldoDiario / 7) * 2) * Horas
                ' At or below SalarioMinimoDf the whole amount is exempt. Above it, half is exempt
                ' up to the cap; e.g. 3 hours at 100 gives 300, so 150 is exempt and 150 taxable.
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    'Exento
                    vResult(1) = vResult(0)
                    'Gravado
                    vResult(3) = vResult(0)
                Else
                    If vResult(0) / 2 <= ImporteCalculo3 Then
                        vResult(1) = vResult(0) / 2
                        vResult(2) = vResult(0) / 2
                        vResult(3) = vResult(0) / 2
                    Else
                        vResult(1) = ImporteCalculo3
                        vResult(2) = vResult(0) - ImporteCalculo3
                        vResult(3) = ImporteCalculo3
                    End If
                End If
            End If
            'Devuelve resultado
            SUB_HORAS_EXTRAS_FIJAS_P_ = vResult
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
