' Computes payroll earnings for one worker and one period. Each p_ function either uses values
' captured for a concept (Capturado and Cap1 to Cap3) or derives them from the worker's salary and
' global parameters. It writes Total, Exento and Gravado into entries of mCONCEPTOS keyed by
' concept codes, and adds to shared accumulators: PGR1 for a running sum, DVIG for days and EXEN
' for exempt amounts. p_02 reads the DVIG days that p_01 may have set, so p_01 has to run first.
' p_10 merges overtime records and splits hours among private helpers, each returning a 4-element
' array of total, exempt and taxable amounts. Errors are shown in a MessageBox and swallowed, and
' no function assigns a return value, so each returns Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

#Region "Sueldo y Prestaciones"
    ''' <summary>
    ''' Salary concept "01": a captured Cap1 is a day count and a captured Cap2 is a fixed amount;
    ''' without capture the first character of gPARAMS02.Modo_Operacion picks the method.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 takes precedence over Cap2; when both are zero the captured concept
                    ' pays nothing.
                    If (.Item("01").Capturado) Then
                        If (.Item("01").Cap1 <> 0) Then
                            ' Captured days replace the DVIG day total outright, and the
                            ' seventh-day calculation later reads that total, e.g. Cap1 = 6 with
                            ' SueldoDiario 200 sets DVIG to 6 and Total to 1200.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf (.Item("01").Cap2 <> 0) Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Mode "A" pays by days already held in DVIG. Mode "C" pays the monthly
                        ' salary. Any other mode leaves Total as it was before this call.
                        If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A") Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                        ElseIf (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C") Then
                            ' In mode "C", Cap1 and DVIG are not touched, so later day-based
                            ' concepts see whatever DVIG already held.
                            .Item("01").Total = mTRABAJADOR.SueldoMensual
                        End If
                    End If
                    ' Salary is fully taxable: Exento is forced to zero so Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is accumulated with +=, so calling this twice in one run adds the
                    ' salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day concept "02". It is either captured (days in Cap1, or an amount in Cap2 or Cap3)
    ''' or derived as one sixth of the DVIG days. Either way the days it adds are added back to
    ''' DVIG. Unlike p_01, its total is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS.Item("02")
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        ' Captured days are added to DVIG rather than replacing it, so DVIG ends
                        ' as worked days plus seventh days.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Base is the DVIG day count left by p_01 or earlier steps; if DVIG is zero
                    ' the derived seventh day is zero.
                    Dim Base = mCONCEPTOS.Item("DVIG").Total
                    ' The factor is about one sixth: 6 worked days give Cap1 of about 1.0, and
                    ' with SueldoDiario 200 a Total of about 200.
                    .Cap1 = (Base) * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' DVIG is updated after its value has been read into Base, so the derived days
                    ' are not counted into their own base.
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If
                ' The concept is fully taxable: Exento is zero and Gravado equals Total.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave concept "02P". Unlike p_01 and p_02, a captured Cap1 here is an amount, not
    ''' days. It is not added to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS.Item("02P")
                ' When captured with Cap1 = 0, Total is zero even if DPXP holds days.
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the days come from DPXP, e.g. 5 days at SueldoDiario 300
                    ' give a Total of 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Annual bonus "03" is taken from the first non-zero of Cap1, Cap2, Cap3 without checking
    ''' Capturado.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' If all three captures are zero, Total keeps its previous value, and that value
                ' is still added to PGR1 below.
                If (.Item("03").Cap1 <> 0) Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf (.Item("03").Cap2 <> 0) Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf (.Item("03").Cap3 <> 0) Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Added to PGR1 before Exento and Gravado are set. The order does not affect the
                ' sum because only Total is read.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra rooms concept "04". The captured room count is priced at gPARAMS02.CuartosExtras, and
    ''' a captured Cap2 amount is added on top.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If (.Item("04").Capturado) Then
                    ' Reset only when captured, so an uncaptured concept keeps and re-adds
                    ' whatever Total it already had.
                    .Item("04").Total = 0

                    If (.Item("04").Cap1 <> 0) Then
                        ' E.g. Cap1 = 2 rooms at a CuartosExtras rate of 50 gives 100; a Cap2 of
                        ' 10 then makes the Total 110.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' Runs whether or not the concept was captured.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending days "05" pays days between the worker's last movement and the period start. The day
    ''' count is captured in DPEND or derived from the worker's movement history, then priced at
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' DPEND is cleared on every call, so a captured Cap1 of zero or an unmet condition
                ' leaves it at zero.
                .Item("DPEND").Total = 0
                ' The day count in DPEND Cap1 is copied to both DPEND.Total and 05.Cap1.
                If (.Item("DPEND").Capturado) Then
                    If (.Item("DPEND").Cap1 <> 0) Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    '20130518.-Permetir reingresar al siguiente dia
                    If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) AndAlso ((mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then
                        ' Applies only when the worker had no earnings in the previous period, the
                        ' last movement was "A" or "R", and its date fell inside the previous
                        ' period. DateInterval.DayOfYear counts calendar days, e.g. a movement
                        ' five days before FechaInicial gives 5.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start would give a negative count; it
                        ' is clamped to zero days.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' If neither branch set concept 05, its earlier Total is still added to PGR1 here.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0


                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions "06" use the same rule as p_03: the first non-zero capture wins, and all zeros
    ''' keep the previous Total.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' Capturado is not checked, so any non-zero Cap value is used.
                If (.Item("06").Cap1 <> 0) Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf (.Item("06").Cap2 <> 0) Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf (.Item("06").Cap3 <> 0) Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Pases SEMANA_cadena"
    ''' <summary>
    ''' Overtime calculation. All overtime records are merged into one set of sums, and a branch is
    ''' chosen on IsSemanaTrunca. Hours are paid as doubles up to 18, then triples, and holiday
    ''' ("17") and rest-day ("18") pay are added. Exempt parts go to EX10, EX17 and EX18 and then
    ''' into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' With no overtime collection the function does nothing and leaves every concept
        ' untouched.
        If (mCONCEPTOSHrs IsNot Nothing) Then
            Dim Mhds As CLS_TIEMPoEXTRA

            Try
                With mCONCEPTOS
                    ' Only these four totals are reset. The Cap1 of 10, 17 and 18 and the totals
                    ' of 17, 18, EX17 and EX18 are accumulated with += onto their prior values.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0
                    'Sumarizar Todas las Cargas de Horas extras en un solo const item
                    '_________________________________________________________________________________________
                    Mhds = New CLS_TIEMPoEXTRA
                    ' Actual, previous and total figures for rest days, holidays and overtime
                    ' hours are summed across all rows; ClavePeriodo keeps the last row's value.
                    For Each mrow As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        With mrow
                            Mhds.DescansoActuales += .DescansoActuales
                            Mhds.DescansoAnteriores += .DescansoAnteriores
                            Mhds.DescansoTotal += .DescansoTotal

                            Mhds.FestivoActual += .FestivoActual
                            Mhds.FestivoAnteriores += .FestivoAnteriores
                            Mhds.FestivoTotal += .FestivoTotal

                            Mhds.HorasExtraActuales += .HorasExtraActuales
                            Mhds.HorasExtraAnteriores += .HorasExtraAnteriores
                            Mhds.HorasExtraTotales += .HorasExtraTotales

                            ' Mhds.Total is used as a counter here, not an amount.
                            Mhds.ClavePeriodo = .ClavePeriodo

                            ' Counts the changes of week between consecutive rows; the first row
                            ' is compared against the new object's initial Semana. E.g. rows in
                            ' weeks 5, 5 and 6 count one change from week 5 to 6, plus one more if
                            ' the initial Semana is not 5.
                            Mhds.Total += IIf(Mhds.Semana = .Semana, 0, 1)
                            Mhds.Semana = .Semana
                        End With
                    Next
                    '_________________________________________________________________________________________
                    Dim MontoExentoAnterior As Double = 0

                    ' Hours above this weekly limit are paid as triples instead of doubles.
                    Dim MaximoSemanalHoras As Integer = 18 '21 anterior '24 el anterior conceptos
                    ' Passed to the helpers as nExentos, the multiplier of the exempt cap: 2 when
                    ' the records span more than one counted week, otherwise 1.
                    Dim Porcentaje_Horas_Extras As Double = IIf(Mhds.Total > 1, 2, 1)

                    ' The counter is cleared once it has set Porcentaje_Horas_Extras.
                    Mhds.Total = 0

                    ' This branch uses the "Actuales" sums; the Else branch uses the "Anteriores"
                    ' sums instead.
                    If (Not Mhds.IsSemanaTrunca) Then
                        '*************************************************************
                        Dim Monto As Double
                        Dim Importes() As Double
                        Dim Montos() As Double
                        Dim Horas As Double


                        ' E.g. 20 actual hours: 18 are paid as doubles and 2 as triples; 15 hours
                        ' would all be doubles.
                        If (Mhds.HorasExtraActuales > MaximoSemanalHoras) Then

                            '________________________________________________________________________________
                            Horas = MaximoSemanalHoras
                            Importes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje_Horas_Extras)
                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Importes(0)
                            .Item("EX10").Total += Importes(1)
                            .Item("PGR1").Total += Importes(2)
                            .Item("10").Exento += Importes(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Excess hours above the limit; with 20 hours and SueldoDiario 400
                            ' that is 2 hours at 50 × 3 = 300.
                            Horas = Mhds.HorasExtraActuales - MaximoSemanalHoras
                            ' A captured Cap1 on concept 11 overrides the computed triple hours.
                            If (.Item("11").Cap1 <> 0) Then Horas = .Item("11").Cap1 '//Tmp
                            Montos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Cap1 = Horas
                            .Item("11").Total += Montos(0)
                            .Item("PGR1").Total += Montos(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            '________________________________________________________________________________
                        Else
                            '________________________________________________________________________________
                            Horas = Mhds.HorasExtraActuales
                            Importes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje_Horas_Extras)
                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Importes(0)
                            .Item("EX10").Total += Importes(1)
                            .Item("PGR1").Total += Importes(2)
                            .Item("10").Exento += Importes(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' With 18 hours or fewer, triples are paid only when concept 11
                            ' carries captured hours.
                            If (.Item("11").Cap1 <> 0) Then
                                Horas = .Item("11").Cap1 '//Tmp
                                Montos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                                .Item("11").Cap1 = Horas
                                .Item("11").Total += Montos(0)
                                .Item("PGR1").Total += Montos(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If

                        End If

                        '*************************************************************************
                        'FESTIVO
                        If .Item("17").Cap2 <> 0 Then


                            Horas = Mhds.FestivoActual
                            ' The exempt amount already given to doubles, Importes(1), is passed
                            ' to the holiday calculation as the prior amount.
                            Montos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, Importes(1), Porcentaje_Horas_Extras)

                            ' A captured amount in Cap2 replaces the holiday Total, while the
                            ' exempt part still comes from the hours-based calculation.
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += Montos(1) 'exento acumulado
                            .Item("PGR1").Total += Montos(2)
                            .Item("17").Exento += Montos(1) 'entrega concepto
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else


                            Horas = Mhds.FestivoActual
                            ' Holiday hours are added to Cap1 and the amounts to the running
                            ' totals.
                            Montos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, Importes(1), Porcentaje_Horas_Extras)
                            .Item("17").Cap1 += Horas
                            .Item("17").Total += Montos(0)
                            .Item("EX17").Total += Montos(1)
                            .Item("PGR1").Total += Montos(2)
                            .Item("17").Exento += Montos(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                        '*************************************************************************
                        'DESCANSO
                        Horas = Mhds.DescansoActuales
                        ' The prior amount is the exempt given to doubles plus holidays, so
                        ' rest-day exemption uses what is left of the cap, e.g. a cap of 500 with
                        ' 300 already exempt leaves 200.
                        Montos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, Importes(1) + Montos(1), Porcentaje_Horas_Extras)
                        .Item("18").Cap1 += Horas
                        .Item("18").Total += Montos(0)
                        .Item("EX18").Total += Montos(1)
                        .Item("PGR1").Total += Montos(2)
                        .Item("18").Exento += Montos(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        '_______________________________________________________________________________________
                        '_______________________________________________________________________________________
                    Else
                        '//SEMANA
                        '______________________________________________________________________________________________________________________
                        Dim Monto As Double
                        Dim Importes() As Double
                        Dim Montos() As Double
                        Dim Triples() As Double
                        Dim Horas As Double

                        '---------------------------------------------------------------------------------------------------------------------
                        If (Mhds.HorasExtraAnteriores > MaximoSemanalHoras) Then
                            Horas = MaximoSemanalHoras
                            ' Truncated week: each amount is computed twice. The first call's
                            ' exempt is fed into the second call, and only the second call's
                            ' result is recorded.
                            Importes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje_Horas_Extras)
                            Monto = Importes(0)
                            MontoExentoAnterior = Importes(1)
                            Dim Gravado As Double = Importes(2)

                            ' Only EX10 gets the exempt amount in this branch; the Exento and
                            ' Gravado of concept 10 are not updated.
                            Importes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, MontoExentoAnterior, Porcentaje_Horas_Extras)
                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Importes(0)
                            .Item("EX10").Total += Importes(1)
                            .Item("PGR1").Total += Importes(2)

                            ' Triples for hours above 18 are always computed from the
                            ' previous-period hours, with no captured override.
                            Horas = Mhds.HorasExtraAnteriores - MaximoSemanalHoras
                            Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            Dim MontoExentoTriples As Double = Triples(0)
                            Dim MontoSuperavit As Double = Triples(1)
                            Dim GravadoTriples As Double = Triples(2)
                            .Item("11").Cap1 = Horas
                            .Item("11").Total += Triples(0)
                            .Item("PGR1").Total += Triples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else
                            ' With 18 previous hours or fewer, no triples are paid in this branch.
                            Horas = Mhds.HorasExtraAnteriores
                            Importes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, Porcentaje_Horas_Extras)
                            Monto = Importes(0)
                            MontoExentoAnterior = Importes(1)
                            Dim Gravado As Double = Importes(2)

                            Importes = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, MontoExentoAnterior, Porcentaje_Horas_Extras)
                            .Item("10").Cap1 += Horas
                            .Item("10").Total += Importes(0)
                            .Item("EX10").Total += Importes(1)
                            .Item("PGR1").Total += Importes(2)

                        End If

                        '-------------------------------------------------------------------------------------------------------------------------------
                        If .Item("17").Cap2 <> 0 Then
                            ' A captured holiday amount replaces the Total, and no hours-based
                            ' holiday calculation runs.
                            .Item("17").Total = .Item("17").Cap2
                        Else
                            Horas = Mhds.FestivoAnteriores


                            '_________________________________________________________________________
                            Montos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, Importes(1), Porcentaje_Horas_Extras)
                            ' The results of the first call are kept in locals; only the second
                            ' call, which receives Monto as its prior amount, is recorded.
                            Monto = Montos(0)
                            MontoExentoAnterior = Montos(1)
                            Dim MontoSuperavit As Double = Montos(2)
                            ' The second call receives the first call's total amount, not its
                            ' exempt, as the prior amount.
                            Montos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, Monto, Porcentaje_Horas_Extras)
                            .Item("17").Cap1 += Horas 'dias
                            .Item("17").Total += Montos(0) 'importe
                            .Item("EX17").Total += Montos(1) 'exento acumulado
                            .Item("PGR1").Total += Montos(2)
                            '______________________________________________________________________________________

                        End If


                        '---------------------------------------------------------------------------------------------------------------------------------------------
                        Horas = Mhds.DescansoAnteriores
                        ' Rest days in a truncated week use the previous-period day count, with
                        ' the doubles' and holidays' exempt amounts passed as the prior amount.
                        Montos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, Importes(1) + Montos(1), Porcentaje_Horas_Extras)
                        Monto = Montos(0)
                        MontoExentoAnterior = Montos(1)
                        Dim MontoSuperavit2 As Double = Montos(2)
                        ' Passing the first call's total as MontoAnterior lowers the exempt cap in
                        ' SUB_DESCANSO_, e.g. a cap of 500 less a total of 800 floors at 0.
                        Montos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, Monto, Porcentaje_Horas_Extras)
                        .Item("18").Cap1 += Horas
                        .Item("18").Total += Montos(0)
                        .Item("EX18").Total += Montos(1)
                        .Item("PGR1").Total += Montos(2)
                        '_________________________________________________________________________________________________________________________________________________
                    End If

                    ' EXEN gets all three exempt accumulators, including any EX17 and EX18 values
                    ' carried in from before this call, since those are not reset above.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try

        End If
    End Function

    ''' <summary>
    ''' Triple overtime pay: the hourly rate is SueldoDiario / 8, times 3, times Horas. The amount
    ''' is fully taxable, so element 1 (exempt) stays 0 and element 2 repeats the total.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal Horas As Double) As Double()
        ' Upper bound 3 gives four elements (0 to 3); only 0 and 2 are filled.
        Dim Form3_TRIPLE(3) As Double

        Try
            With mTRABAJADOR
                ' Zero or negative hours return an all-zero array.
                If (Horas > 0) Then
                    Form3_TRIPLE(0) = (.SueldoDiario / 8) * 3 * Horas
                    Form3_TRIPLE(2) = Form3_TRIPLE(0)
                    Form3_TRIPLE(2) = Form3_TRIPLE(0)
                End If
            End With
            ' If an exception is caught, the message is shown and the function ends without a
            ' Return, yielding Nothing.
            Return Form3_TRIPLE
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double overtime pay as [total, exempt, taxable]. The exempt part is half of the pay, capped
    ''' at five minimum wages times nExentos, and the whole amount is exempt for workers at or below
    ''' the minimum wage.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer) _
                                                As Double()


        ' Four elements (0 to 3); element 3 is never set.
        Dim Form3_DOBLE(3) As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    ' Zero or negative hours return all zeros.
                    If (Horas > 0) Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' E.g. a minimum wage of 100 with nExentos 2 gives a cap of 1000.
                        Dim ExentoPers As Double = SalarioMinimo * 5 * nExentos

                        ' E.g. SueldoDiario 400 and 9 hours: 50 an hour × 2 × 9 = 900.
                        Form3_DOBLE(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum wage the full amount is exempt and element 2
                        ' stays 0.
                        If (mTRABAJADOR.SueldoDiario <= SalarioMinimo) Then
                            Form3_DOBLE(1) = Form3_DOBLE(0)
                        ElseIf ((Form3_DOBLE(0) / 2) <= ExentoPers) Then
                            Form3_DOBLE(1) = Form3_DOBLE(0) / 2
                            Form3_DOBLE(2) = Form3_DOBLE(0) / 2
                        Else
                            ' Over the cap: 18 hours gives 1800, half is 900 > 500, so 500 is
                            ' exempt and 1300 is taxable.
                            Form3_DOBLE(1) = ExentoPers
                            Form3_DOBLE(2) = Form3_DOBLE(0) - ExentoPers
                        End If
                    End If
                End With
            End With
            Return Form3_DOBLE
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest-day pay as [total, exempt, taxable]: double the daily salary per day. The exempt cap is
    ''' five minimum wages times nExentos, less MontoAnterior.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double) _
                                                As Double()


        Dim Form3_DOBLE(3) As Double


        Try
            With mTRABAJADOR
                With mPERIODO
                    If (Dias > 0) Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is reduced by what was already exempted, e.g. 100 × 5 × 1 − 300
                        ' leaves 200.
                        Dim ExentoPers As Double = SalarioMinimo * 5 * nExentos - MontoAnterior
                        ' Floors the cap at zero, so a prior amount above the cap makes everything
                        ' taxable for workers above the minimum wage.
                        If (ExentoPers < 0) Then ExentoPers = 0

                        ' Paid by whole daily salary, not hourly: 1 day at 400 gives 800.
                        Form3_DOBLE(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        ' Same split as the doubles: fully exempt at or below the minimum wage,
                        ' otherwise half up to the remaining cap.
                        If (mTRABAJADOR.SueldoDiario <= SalarioMinimo) Then
                            Form3_DOBLE(1) = Form3_DOBLE(0)
                        ElseIf ((Form3_DOBLE(0) / 2) <= ExentoPers) Then
                            Form3_DOBLE(1) = Form3_DOBLE(0) / 2
                            Form3_DOBLE(2) = Form3_DOBLE(0) / 2
                        Else
                            Form3_DOBLE(1) = ExentoPers
                            Form3_DOBLE(2) = Form3_DOBLE(0) - ExentoPers
                        End If


                    End If
                End With
            End With
            ' On a caught exception the function ends without a Return and yields Nothing.
            Return Form3_DOBLE
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
