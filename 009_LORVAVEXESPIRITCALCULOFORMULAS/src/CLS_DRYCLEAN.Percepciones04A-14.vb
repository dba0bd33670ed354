' Computes payroll earnings concepts for one worker. Each method reads captured values (Capturado,
' Cap1 to Cap3) from a concept collection keyed by code and writes that concept's Total, Exento
' and Gravado. The taxable amounts are added to the running PGR1 total and the exempt amounts to
' EXEN, so each method must run once per calculation and after any concept it reads, such as DVIG
' and SEPD for 04A. The overtime method merges weekly rows into one entry per week, then prices
' each week through helpers. Those helpers split pay into exempt and taxable parts against a cap
' of five times the minimum wage from GetSalarioMinimo_, carrying the amount already exempted from
' call to call. Failures are caught per method and shown in a message box, leaving the concepts as
' far as they were updated.
Imports System.Math
Imports System.Windows.Forms
Imports MinetraModelCalculo.v5._2._5._2
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

#Region "PERCEPCIONES"


    ''' <summary>
    ''' Concept 04A: a captured Cap1 is paid as is. Otherwise, for workers whose CategoriaFactor
    ''' starts with S, the amount is derived from the DVIG and SEPD totals, which must already be
    ''' calculated. When neither branch applies, Total keeps the value it held on entry.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                ElseIf Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then ''''SI EMPLEADO ES MEDIO TIEMPO
                    ' Called before TipoContratacion and ClavePuesto are read below.
                    mTRABAJADOR.GetTrabajadorDatosInfonavit()

                    If mTRABAJADOR.TipoContratacion.Trim() = "EVENTUAL" Then
                        ' The key must equal one whole entry of the comma-joined string.
                        If Array.IndexOf(Split("0627,0627A,0627B,0627C,0627D,0627E,0627F,0636,0636A,0636B,0636C,0636D,0636E,0636F,0636G,0617,0617A,0617B,0617C,0617D,0617E,0617F,0617G,0617H", ","), mTRABAJADOR.ClavePuesto.Trim()) >= 0 Then
                            ' Scales the sum of the two concept totals by the fixed factor, so
                            ' DVIG 7 and SEPD 0 give about 69.04. Only EVENTUAL contracts with a
                            ' listed job key reach this line.
                            .Item("04A").Total = 9.863013698630137 * (.Item("DVIG").Total + .Item("SEPD").Total)
                        End If
                    End If
                End If
                ' The whole amount is taxable: it is added to PGR1 and Exento is forced to zero,
                ' so Gravado equals Total.
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception

            ' Errors are shown in a dialog and swallowed, so the calculation goes on with this
            ' concept as far as it got.
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 05 and its day count DPEND are reset, then set either from the captured day count
    ''' or, without a capture, from the gap between the worker's last hire or rehire and the start
    ''' of the current period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim DiasPendientes As Double

                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        ' Periods whose category starts with S multiply the captured days by
                        ' 1.1666, so 6 captured days become 6.9996.
                        DiasPendientes = .Item("DPEND").Cap1 * 1.1666
                    Else
                        DiasPendientes = .Item("DPEND").Cap1
                    End If
                    ' DPEND holds the day count, and 05 keeps it in Cap1 next to the money amount,
                    ' which is days times SueldoDiario.
                    .Item("DPEND").Total = DiasPendientes
                    .Item("05").Cap1 = DiasPendientes
                    .Item("05").Total = DiasPendientes * mTRABAJADOR.SueldoDiario
                Else
                    '............... Sólo para las bajas......
                    'si el último movimiento es ALTA o REINGRESO 
                    'y su ultimo salario de este periodo fue 0 y 
                    'la fecha de ultimo mov se encuentra entre la fecha inicial y final del 
                    'periodo anterior en caso de que aun se este utilizando el periodo anterior
                    'El pago va por el periodo actual
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts whole days between the two dates. A last
                        ' movement on the 10th and a period starting on the 15th give 5 days,
                        ' which at SueldoDiario 300 pay 1500.
                        DiasPendientes = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            DiasPendientes = DiasPendientes * 1.1666
                        End If

                        .Item("DPEND").Total = DiasPendientes
                        .Item("05").Cap1 = DiasPendientes
                        .Item("05").Total = DiasPendientes * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' Whichever branch ran, the total (zero when neither applied) is added to PGR1 as
                ' fully taxable.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception

            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 05A pays a captured Cap1 unchanged. When nothing is captured, its Total is left as
    ''' found and is still added to PGR1.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc _
              , ByVal mPERIODO As CLS_PERIODO _
              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("05A").Capturado Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 06 takes the first non-zero of Cap1, Cap2 and Cap3, so Cap1 0, Cap2 150 and Cap3 200
    ''' pay 150. When all three are zero, Total is left as found.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07 pays Cap1 days at SueldoDiario plus the fixed amount in Cap2, so 2 days at 300
    ''' plus 50 give 650.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08 pays Cap1 days at twice SueldoDiario plus Cap2, so 1 day at 300 with no Cap2
    ''' gives 600.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime, rest-day and holiday pay per week. Rows are first summed per week. Each
    ''' week not flagged as truncated is then priced through the helpers, whose results land in
    ''' concepts 10, 11, 17 and 18 and their exempt counterparts. Does nothing and returns Nothing
    ''' when no overtime collection is given.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If Not (mCONCEPTOSHrs Is Nothing) Then

            Try
                With mCONCEPTOS
                    Dim Sub_HorasDobles() As Double
                    Dim SUB_DESCANSO() As Double, SUB_TRIPLES() As Double, SUB_FESTIVO() As Double
                    Dim nExentosSM As Double, MontoAnterior As Double

                    ' Only these three totals are zeroed. The Cap1 fields and the 17, 18, EX17 and
                    ' EX18 figures are added to below, so whatever they hold on entry is carried
                    ' into the result.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    ' MontoAnterior gathers each helper's slot 3 and is passed to the next helper
                    ' as AcumEx, so amounts exempted earlier in the period shrink what later
                    ' concepts and weeks may exempt.
                    MontoAnterior = 0
                    Dim HorasEXTRAMAX As CLS_TIEMPoEXTRA
                    Dim HORAS_EXTRA_COL As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim SEMANA_ANT As Integer
                    Dim nSemana As Integer
                    '*************************IMPLEMENTACION************************
                    'Si es semana trunca se calcula al 100%
                    'cada copnepto en exento en todas las semanas para el periodo
                    For Each HE As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        'Obtiene los datos de tiempo extra para todas las semanas
                        If HE.Semana <> SEMANA_ANT Then
                            ' A row whose week differs from the previous row starts a new
                            ' aggregate keyed by the week number as text. A row of the same week
                            ' reuses that aggregate, so only adjacent rows of one week are merged.
                            HorasEXTRAMAX = New CLS_TIEMPoEXTRA
                            HorasEXTRAMAX.ClaveConcepto = HE.Semana.ToString
                        Else
                            HorasEXTRAMAX = HORAS_EXTRA_COL(HE.Semana.ToString)
                        End If

                        ' Hour and day counts are summed across the week's rows; for example, rows
                        ' with 3 and 2 current extra hours give 5.
                        HorasEXTRAMAX.DescansoActuales += HE.DescansoActuales
                        HorasEXTRAMAX.DescansoAnteriores += HE.DescansoAnteriores
                        HorasEXTRAMAX.DescansoTotal += HE.DescansoTotal
                        HorasEXTRAMAX.FestivoActual += HE.FestivoActual
                        HorasEXTRAMAX.FestivoAnteriores += HE.FestivoAnteriores
                        HorasEXTRAMAX.FestivoTotal += HE.FestivoTotal
                        HorasEXTRAMAX.HorasExtraActuales += HE.HorasExtraActuales
                        HorasEXTRAMAX.HorasExtraAnteriores += HE.HorasExtraAnteriores
                        HorasEXTRAMAX.HorasExtraTotales += HE.HorasExtraTotales
                        ' A week counts as truncated if any of its rows is.
                        HorasEXTRAMAX.IsSemanaTrunca = HorasEXTRAMAX.IsSemanaTrunca Or HE.IsSemanaTrunca
                        HorasEXTRAMAX.ClavePeriodo = HE.ClavePeriodo
                        HorasEXTRAMAX.Semana = HE.Semana

                        ' Only a freshly created aggregate is added, so the collection holds one
                        ' entry per run of same-week rows.
                        If HE.Semana <> SEMANA_ANT Then HORAS_EXTRA_COL.Add(HorasEXTRAMAX)
                        SEMANA_ANT = HE.Semana
                    Next

                    For Each HE As CLS_TIEMPoEXTRA In HORAS_EXTRA_COL

                        ' With one exempt unit per call, the double-time and rest-day helpers cap
                        ' exemption at five minimum wages.
                        nExentosSM = 1
                        nSemana = (9 * nExentosSM)

                        ' Double-time hours are taken from the week's current extra hours.
                        HE.HorasExtraDobles = HE.HorasExtraActuales
                        ' IsSemanaTrunca is read from HE, so each week is gated by its own flag.
                        If Not HE.IsSemanaTrunca Then

                            ' The helper returns total pay, exempt part, taxable part and the
                            ' updated exempt accumulation in slots 0 to 3. Only the taxable part
                            ' goes to PGR1, and the exempt part accumulates in both EX10 and
                            ' Exento of 10.
                            Sub_HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HE.HorasExtraDobles, 0, nExentosSM, MontoAnterior)
                            .Item("10").Cap1 += HE.HorasExtraDobles
                            .Item("10").Total += Sub_HorasDobles(0)
                            .Item("EX10").Total += Sub_HorasDobles(1)
                            .Item("PGR1").Total += Sub_HorasDobles(2)
                            .Item("10").Exento += Sub_HorasDobles(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            MontoAnterior += Sub_HorasDobles(3)

                            ' Triple-time pay has no exempt part: its full amount is added to
                            ' PGR1, and Exento of 11 is set to zero.
                            SUB_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HE.HorasExtraTriples)
                            .Item("11").Cap1 += HE.HorasExtraTriples
                            .Item("11").Total += SUB_TRIPLES(0)
                            .Item("PGR1").Total += SUB_TRIPLES(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '*************************************************************************
                            'SI NO ES NECESARIO PARTIR PARA EL CALCULO DE EXENTOS SI SE ACUMULAN COMO LO HACE CON LAS DOBLES
                            '*************************************************************************

                            SUB_FESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HE.FestivoActual, 0, nExentosSM, MontoAnterior)
                            ' Holiday pay follows the same split as double time, into concept 17
                            ' and EX17.
                            .Item("17").Cap1 += HE.FestivoActual
                            .Item("17").Total += SUB_FESTIVO(0)
                            .Item("EX17").Total += SUB_FESTIVO(1)
                            .Item("PGR1").Total += SUB_FESTIVO(2)

                            .Item("17").Exento += SUB_FESTIVO(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            MontoAnterior += SUB_FESTIVO(3)

                            SUB_DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HE.DescansoActuales, 0, nExentosSM, MontoAnterior)

                            ' Rest-day pay does the same into concept 18 and EX18, continuing the
                            ' shared exempt accumulation.
                            .Item("18").Cap1 += HE.DescansoActuales
                            .Item("18").Total += SUB_DESCANSO(0)
                            .Item("EX18").Total += SUB_DESCANSO(1)
                            .Item("PGR1").Total += SUB_DESCANSO(2)
                            .Item("18").Exento += SUB_DESCANSO(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            MontoAnterior += SUB_DESCANSO(3)
                        End If
                    Next


                    ' The exempt totals of the three concepts are rolled into EXEN once, after all
                    ' weeks.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception

                ' Any failure is reported here and ends the remaining weeks, including the case
                ' where a helper returned Nothing after its own error. The EXEN roll-up is skipped
                ' as well.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple-time hours at three times the hourly rate, which is the daily wage over 8;
    ''' SueldoDiario 400 and 2 hours give 300. Slot 0 holds the pay and slot 2 the same amount as
    ''' taxable, while slots 1 and 3 stay zero. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim rr(3) As Double

                If Horas > 0 Then
                    rr(0) = (.SueldoDiario / 8) * 3 * Horas
                    rr(2) = rr(0)
                    rr(2) = rr(0)
                End If
                Return rr
            End With
        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits double-time pay into exempt and taxable parts against a cap of five minimum wages
    ''' times nExentos. A worker earning at most the minimum wage has it all exempt; otherwise half
    ''' is exempt up to the cap and the rest is taxable. The exempt part is then limited by what
    ''' AcumEx already used.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double,
                                               ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer,
                                               ByVal AcumEx As Double) As Double()
        Try
            With mTRABAJADOR
                Dim SalarioMinimo As Double
                Dim SalarioMinimoAcum As Double
                Dim rr(4) As Double

                If Horas > 0 Then
                    ' The minimum wage is looked up only when there are hours to price; with none,
                    ' the array comes back all zeros.
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    SalarioMinimoAcum = (SalarioMinimo * 5 * nExentos)
                    ' Pay is double the hourly rate (daily wage over 8) times the hours: SueldoDiario 400
                    ' and 3 hours give 300.
                    rr(0) = ((.SueldoDiario / 8) * 2) * Horas

                    ' Example with a minimum wage of 200, so a cap of 1000: SueldoDiario 400 and 3
                    ' hours give 300. Half of that, 150, is under the cap, so 150 is exempt and
                    ' 150 taxable.
                    If .SueldoDiario <= SalarioMinimo Then
                        rr(1) = rr(0)
                        rr(3) = rr(0)
                    ElseIf (rr(0) / 2) <= SalarioMinimoAcum Then
                        rr(1) = rr(0) / 2
                        rr(2) = rr(0) / 2
                        rr(3) = rr(0) / 2
                    Else
                        rr(1) = SalarioMinimoAcum
                        rr(2) = rr(0) - SalarioMinimoAcum
                        rr(3) = SalarioMinimoAcum
                    End If

                    '''Acoplado a R5 para checar cuando se capturo tres semanas trunca, y no utiliza topes
                    If (AcumEx + rr(3)) > SalarioMinimoAcum Then
                        rr(1) = SalarioMinimoAcum - AcumEx

                        If rr(1) < 0 Then
                            rr(1) = 0
                        End If
                        rr(3) = SalarioMinimoAcum
                    Else
                        ' Under the cap, slot 3 returns the running total, which is AcumEx plus
                        ' this call's exempt share.
                        rr(3) = AcumEx + rr(3)
                    End If
                End If
                Return rr
            End With
        Catch ex As Exception

            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is the daily wage times the days at a single rate, split into exempt and
    ''' taxable parts by the same rules and cap as double time.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double) As Double()
        Try
            With mTRABAJADOR
                Dim SalarioMinimo As Double
                Dim SalarioMinimoAcum As Double
                Dim rr(4) As Double

                If Dias > 0 Then
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    SalarioMinimoAcum = (SalarioMinimo * 5 * nExentos)
                    ' Example: SueldoDiario 300 and 2 days give 600. Above the minimum wage, half
                    ' of it, 300, is exempt when the cap allows.
                    rr(0) = .SueldoDiario * Dias

                    If .SueldoDiario <= SalarioMinimo Then
                        rr(1) = rr(0)
                        rr(3) = rr(0)
                    ElseIf (rr(0) / 2) <= SalarioMinimoAcum Then
                        rr(1) = rr(0) / 2
                        rr(2) = rr(0) / 2
                        rr(3) = rr(0) / 2
                    Else
                        rr(1) = SalarioMinimoAcum
                        rr(2) = rr(0) - SalarioMinimoAcum
                        rr(3) = SalarioMinimoAcum
                    End If

                    '''Acoplado a R5 para checar cuando se capturo tres semanas trunca, y no utiliza topes
                    If (AcumEx + rr(3)) > SalarioMinimoAcum Then
                        rr(1) = SalarioMinimoAcum - AcumEx

                        If rr(1) < 0 Then rr(1) = 0
                        rr(3) = SalarioMinimoAcum
                    Else
                        rr(3) = AcumEx + rr(3)
                    End If
                End If
                Return rr
            End With
        Catch ex As Exception

            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay at twice the daily wage per day, split into exempt and taxable parts like double
    ''' time. Here the cap scales with the day count instead of the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double,
                                  ByVal MontoAnterior As Double,
                                  ByVal nExentos As Double,
                                  ByVal AcumEx As Double) As Double()
        Try
            With mTRABAJADOR
                Dim SalarioMinimo As Double
                Dim SalarioMinimoAcum As Double
                Dim rr(4) As Double

                If Dias > 0 Then
                    SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' The incoming nExentos is replaced by the days rounded up: 1.5 days give 2
                    ' and 2 days stay 2, so the cap becomes five minimum wages per started day.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    SalarioMinimoAcum = (SalarioMinimo * 5 * nExentos)
                    ' Example: SueldoDiario 300 and 1.5 days give 900.
                    rr(0) = (.SueldoDiario * Dias) * 2

                    If .SueldoDiario <= SalarioMinimo Then
                        rr(1) = rr(0)
                        rr(3) = rr(0)
                    ElseIf (rr(0) / 2) <= SalarioMinimoAcum Then
                        rr(1) = rr(0) / 2
                        rr(2) = rr(0) / 2
                        rr(3) = rr(0) / 2
                    Else
                        rr(1) = SalarioMinimoAcum
                        rr(2) = rr(0) - SalarioMinimoAcum
                        rr(3) = SalarioMinimoAcum
                    End If

                    ''Acoplado a R5 para gratificar cuando traiga 3 semanas truncas(no utiliza exentos ni gravados solo acumula hacia importe total)
                    If (AcumEx + rr(3)) > SalarioMinimoAcum Then
                        rr(1) = SalarioMinimoAcum - AcumEx
                        If rr(1) < 0 Then rr(1) = 0
                        rr(3) = SalarioMinimoAcum
                    Else
                        rr(3) = AcumEx + rr(3)
                    End If
                End If
                Return rr
            End With
        Catch ex As Exception

            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A pays a captured Cap1 as is, fully taxable. When nothing is captured, Total is
    ''' left as found.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc _
              , ByVal mPERIODO As CLS_PERIODO _
              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------------------------------------------------------------
        'CONCEPTO 10
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 pays Cap1 days at SueldoDiario plus the Cap2 amount, so 3 days at 300 plus 100
    ''' give 1000.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------------------------------------------------------------------
        'CONCEPTO 12
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    ' A Cap1 of zero reads as False and leaves Total at its entry value before
                    ' Cap2 is added to it.
                    If .Item("12").Cap1 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("12").Total += .Item("12").Cap2

                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With
        Catch ex As Exception

            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12A pays a captured Cap1 as is, fully taxable.
    ''' </summary>
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc _
              , ByVal mPERIODO As CLS_PERIODO _
              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("12A").Capturado Then
                    .Item("12A").Total = .Item("12A").Cap1
                End If

                .Item("PGR1").Total += .Item("12A").Total
                .Item("12A").Exento = 0
                .Item("12A").Gravado = .Item("12A").Total - .Item("12A").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 follows the same rule as 12, Cap1 days at SueldoDiario plus Cap2, so 2 days at
    ''' 250 with no Cap2 give 500.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------------------------------------------------------------------
        'CONCEPTO 13
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    ' As in concept 12, a zero Cap1 leaves Total at its entry value before Cap2 is
                    ' added.
                    If .Item("13").Cap1 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2

                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                End With
            End With
        Catch ex As Exception

            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 14 treats Cap1 as the taxable amount and Cap2 as the exempt amount. Cap1 1000 and
    ''' Cap2 200 give a Total of 1200, with 1000 added to PGR1 and 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------------------------------------------------------------------
        'CONCEPTO 14 
        Try
            With mCONCEPTOS
                Dim CantidadA As Double, CantidadB As Double

                ' A zero capture reads as False and leaves its local amount at zero.
                If .Item("14").Cap1 Then
                    CantidadA = .Item("14").Cap1
                End If
                If .Item("14").Cap2 Then CantidadB = .Item("14").Cap2
                .Item("14").Total = CantidadA + CantidadB
                .Item("PGR1").Total += CantidadA
                .Item("EXEN").Total += CantidadB
                ' Here Exento and Gravado come straight from the two captures, instead of Gravado
                ' being Total minus Exento as in the other concepts.
                .Item("14").Exento = CantidadB
                .Item("14").Gravado = CantidadA
            End With
        Catch ex As Exception

            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
