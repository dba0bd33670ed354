' Computes payroll perception amounts for one worker and period by reading and writing entries of
' a concepts collection keyed by short codes. Each perception method sets an entry's Cap1, Total,
' Exento and Gravado, and most add their Total to the running PGR1 entry; day counts pass between
' methods through the DVIG, DPXP and DPEND entries. p_10_HORAS_EXTRAS_ folds the overtime records
' into one aggregate, then pays overtime, holiday and rest-day work through helpers that split
' each amount into exempt and taxed parts against a cap of five minimum wages, and adds the exempt
' parts to EXEN. Errors show in a message box and the run continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region "Percepciones"
    ''' <summary>
    ''' Pays base salary as days times SueldoDiario, or as a captured amount, and adds the result to
    ''' PGR1. In the uncaptured path it reads DVIG, and p_02_SeptimoDia later adds to DVIG, so
    ''' running that method first would make this one pay on the enlarged day count. Example: DVIG
    ''' 7, SueldoDiario 300, not captured: Cap1 = 7 and Total = 2100.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then 'Conceptos Capturados ---------------------------
                        ' A captured Cap1 is a day count and also replaces DVIG, so later methods
                        ' that read DVIG see the captured days. A captured Cap2 is taken as a
                        ' finished amount and leaves DVIG untouched.
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If

                    ' All of the salary is taxed: Exento is fixed at 0, so Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the seventh day in proportion to the days in DVIG and adds those days back into DVIG.
    ''' Unlike p_01_Sueldo, it does not add its Total to PGR1.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' Cap1 is captured days: they are added to DVIG and paid at SueldoDiario. Cap2
                    ' and Cap3 are amounts taken as they are, checked in that order, so the first
                    ' nonzero one wins.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DVIG is held in an Object, so the multiplication below is late bound.
                    ' Example: DVIG 6 gives Cap1 of about 1, Total of about one SueldoDiario, and
                    ' DVIG of about 7 afterwards.
                    Dim aDias As Object = mCONCEPTOS.Item("DVIG").Total
                    .Cap1 = aDias * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays paternity leave from the day count in DPXP. The result is not added to PGR1.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then 'Conceptos Capturados ---------------------------
                    ' When captured, Cap1 is taken as the amount itself, not as days, unlike the
                    ' uncaptured path that multiplies DPXP days by SueldoDiario.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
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
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the bonus amount, whether or not the entry
    ''' is flagged as captured, and adds it to PGR1. If all three are zero, Total keeps whatever
    ''' value it already had.
    ''' </summary>
    Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays extra rooms only when the entry is captured with a nonzero Cap1: Cap1 times the
    ''' CuartosExtras parameter. Example: Cap1 3 and CuartosExtras 50 give 150. Otherwise Total
    ''' keeps its prior value, and that value is still added to PGR1.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays days pending from the previous period into entry 05, using DPEND as the day count.
    ''' DPEND is cleared first, so it holds only this call's days.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' Captured days are scaled by 1.16666 before pay. Example: Cap1 6 gives DPEND
                    ' 6.99996, and entry 05 pays 6.99996 times SueldoDiario.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1 * 1.16666
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                                                      AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                                                      And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' The automatic path runs only for a worker with no perceptions in the
                    ' previous period whose last movement is A or R and falls inside the previous
                    ' period's date range. The days run from that movement date to the start of
                    ' this period. Example: a movement on day 10 and a period start on day 16 give
                    ' 6 days.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    ' Clamped so that a movement dated after the period start pays nothing rather
                    ' than a negative amount.
                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                ' If neither path ran, entry 05 keeps its prior Total, and that value is still
                ' added to PGR1.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_03_BonificacionAnual: the first nonzero of Cap1, Cap2 and Cap3 becomes Total,
    ''' with no captured check, and Total is added to PGR1.
    ''' </summary>
    Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Horas Extra"
    ''' <summary>
    ''' Pays overtime (entries 10 and 11), holiday work (17) and rest-day work (18), posting exempt
    ''' parts to EX10, EX17 and EX18 and then to EXEN. Without overtime records it returns at once,
    ''' leaving every entry untouched.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            With mCONCEPTOS
                ' Entries 10, EX10, 11 and BIMS start from zero on each call, but Cap1 of 10 and
                ' 11 and the 17 and 18 entries are added to with +=, so they keep what they held
                ' before.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                'Sin Conceptos Capturados ------------------------------------------------------
                Dim mTIEMPo = New CLS_TIEMPoEXTRA
                Dim lTIEMPo As CLS_TIEMPoEXTRA
                For Each lTIEMPo In mCONCEPTOSHrs
                    With mTIEMPo
                        .DescansoActuales += lTIEMPo.DescansoActuales
                        .DescansoAnteriores += lTIEMPo.DescansoAnteriores
                        .DescansoTotal += lTIEMPo.DescansoTotal
                        .FestivoActual += lTIEMPo.FestivoActual
                        .FestivoAnteriores += lTIEMPo.FestivoAnteriores
                        .FestivoTotal += lTIEMPo.FestivoTotal
                        .HorasExtraActuales += lTIEMPo.HorasExtraActuales
                        .HorasExtraAnteriores += lTIEMPo.HorasExtraAnteriores
                        .HorasExtraTotales += lTIEMPo.HorasExtraTotales
                        .ClavePeriodo = lTIEMPo.ClavePeriodo
                        ' Counts each record whose Semana differs from the one before it, the
                        ' first record included; a count above one makes iExentos 2, which doubles
                        ' the exempt caps in the overtime and rest-day helpers.
                        .Total += IIf(mTIEMPo.Semana <> lTIEMPo.Semana, 1, 0)
                        mTIEMPo.Semana = lTIEMPo.Semana
                    End With
                Next
                Dim MontoTotalAcumulado As Double = 0

                'Horas Extras (Con horas anteriores y sin regimen anterior) --------------------
                Dim NumeronDia As Integer
                ' 18 is the hour threshold: hours up to it are paid double through
                ' SUB_HORAS_EXTRAS_DOBLES_P_, and hours beyond it are paid triple through
                ' SUB_HORAS_EXTRAS_TRIPLES_01_.
                NumeronDia = 18
                Dim iExentos As Double
                iExentos = IIf(mTIEMPo.Total > 1, 2, 1)

                Dim HorasAExtras() As Double
                Dim HorasAExtrasAnteriores() As Double
                Dim Festivo(3) As Double
                Dim Descanso() As Double
                Dim aHorasProcesar As Double
                Dim MontoExentoAcumulado As Double
                Dim MontoGravadoAcumulado As Double

                ' The week counter has already been turned into iExentos, so Total is cleared
                ' before mTIEMPo is used further.
                mTIEMPo.Total = 0
                ' The flag selects the data source: the Actuales fields when it is False, the
                ' Anteriores fields when it is True.
                If Not mTIEMPo.IsSemanaTrunca Then

                    If mTIEMPo.HorasExtraActuales > NumeronDia Then
                        ' Example: 22 current hours pay 18 hours double into entry 10, and the
                        ' remaining 4 hours pay triple into entry 11.
                        aHorasProcesar = NumeronDia
                        HorasAExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasProcesar, 0, iExentos)
                        .Item("10").Cap1 += aHorasProcesar
                        .Item("10").Total += HorasAExtras(0)
                        .Item("EX10").Total += HorasAExtras(1)
                        .Item("PGR1").Total += HorasAExtras(2)
                        .Item("10").Exento += HorasAExtras(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        'Horas Extras (Con horas actuales mas exentos dados anteriormente y con regimen anterior) 
                        aHorasProcesar = mTIEMPo.HorasExtraActuales - NumeronDia
                        ' A captured Cap1 on entry 11 replaces the computed excess hours as the
                        ' number of triple hours.
                        If .Item("11").Cap1 <> 0 Then aHorasProcesar = .Item("11").Cap1

                        HorasAExtrasAnteriores = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, aHorasProcesar)
                        .Item("11").Cap1 = aHorasProcesar
                        .Item("11").Total += HorasAExtrasAnteriores(0)
                        .Item("PGR1").Total += HorasAExtrasAnteriores(2)

                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                    Else
                        aHorasProcesar = mTIEMPo.HorasExtraActuales
                        HorasAExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasProcesar, 0, iExentos)
                        .Item("10").Cap1 += aHorasProcesar
                        .Item("10").Total += HorasAExtras(0)
                        .Item("EX10").Total += HorasAExtras(1)
                        .Item("PGR1").Total += HorasAExtras(2)
                        .Item("10").Exento += HorasAExtras(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        ' At or below 18 hours no excess exists, so triple hours are paid only
                        ' when entry 11 was captured with hours.
                        If .Item("11").Cap1 <> 0 Then
                            aHorasProcesar = .Item("11").Cap1
                            HorasAExtrasAnteriores = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, aHorasProcesar)
                            .Item("11").Cap1 = aHorasProcesar
                            .Item("11").Total += HorasAExtrasAnteriores(0)
                            .Item("PGR1").Total += HorasAExtrasAnteriores(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        End If
                    End If

                    '' MONTO EXENTO NORMAL
                    If .Item("17").Cap2 <> 0 Then 'Dias festivos por Documento Justificativo
                        ' The holiday helper runs in both branches so EX17 and PGR1 get the exempt
                        ' and taxed parts. With a Cap2 document amount, Total becomes Cap2 and the
                        ' helper's full amount Festivo(0) is not used.
                        aHorasProcesar = mTIEMPo.FestivoActual
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, aHorasProcesar, HorasAExtras(1), iExentos)

                        .Item("17").Total = .Item("17").Cap2
                        .Item("EX17").Total += Festivo(1)
                        .Item("PGR1").Total += Festivo(2)

                        .Item("17").Exento += Festivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else 'Dias festivos CAPTURADOS
                        aHorasProcesar = mTIEMPo.FestivoActual
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, aHorasProcesar, HorasAExtras(1), iExentos)

                        .Item("17").Cap1 += aHorasProcesar
                        .Item("17").Total += Festivo(0)
                        .Item("EX17").Total += Festivo(1)
                        .Item("PGR1").Total += Festivo(2)

                        .Item("17").Exento += Festivo(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If

                    'Dias de Descanso ----------------------------------------------------------
                    aHorasProcesar = mTIEMPo.DescansoActuales
                    ' The exempt overtime and holiday amounts are passed to the rest-day helper,
                    ' which computes its own cap.
                    Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, aHorasProcesar, HorasAExtras(1) + Festivo(1), iExentos)

                    .Item("18").Cap1 += aHorasProcesar
                    .Item("18").Total += Descanso(0)
                    .Item("EX18").Total += Descanso(1)
                    .Item("PGR1").Total += Descanso(2)

                    .Item("18").Exento += Descanso(1)
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                Else

                    If mTIEMPo.HorasExtraAnteriores > NumeronDia Then
                        aHorasProcesar = NumeronDia
                        ' Each helper is called twice here, and only the second call's result is
                        ' posted. The first call's results are kept only in the Monto*Acumulado
                        ' locals.
                        HorasAExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasProcesar, 0, iExentos)
                        MontoTotalAcumulado = HorasAExtras(0)
                        MontoExentoAcumulado = HorasAExtras(1)
                        MontoGravadoAcumulado = HorasAExtras(2)

                        HorasAExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasProcesar, MontoExentoAcumulado, iExentos)
                        ' In this branch Exento and Gravado of entries 10, 17 and 18 are left
                        ' unchanged; the exempt parts reach only EX10, EX17 and EX18.
                        .Item("10").Cap1 += aHorasProcesar
                        .Item("10").Total += HorasAExtras(0)
                        .Item("EX10").Total += HorasAExtras(1)
                        .Item("PGR1").Total += HorasAExtras(2)

                        aHorasProcesar = mTIEMPo.HorasExtraAnteriores - NumeronDia

                        ' In this branch the triple-hour amounts are posted to item 11 and PGR1,
                        ' without Exento or Gravado.
                        HorasAExtrasAnteriores = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, aHorasProcesar)
                        MontoTotalAcumulado = HorasAExtrasAnteriores(0)
                        MontoExentoAcumulado = HorasAExtrasAnteriores(1)
                        MontoGravadoAcumulado = HorasAExtrasAnteriores(2)
                        .Item("11").Cap1 += aHorasProcesar
                        .Item("11").Total += HorasAExtrasAnteriores(0)
                        .Item("PGR1").Total += HorasAExtrasAnteriores(2)


                    Else
                        aHorasProcesar = mTIEMPo.HorasExtraAnteriores
                        HorasAExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasProcesar, 0, iExentos)
                        MontoTotalAcumulado = HorasAExtras(0)
                        MontoExentoAcumulado = HorasAExtras(1)
                        MontoGravadoAcumulado = HorasAExtras(2)

                        HorasAExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, aHorasProcesar, MontoExentoAcumulado, iExentos)
                        .Item("10").Cap1 += aHorasProcesar
                        .Item("10").Total += HorasAExtras(0)
                        .Item("EX10").Total += HorasAExtras(1)
                        .Item("PGR1").Total += HorasAExtras(2)

                    End If

                    'Días Festivos --------------------------------------------------------------------
                    If .Item("17").Cap2 <> 0 Then 'Dias festivos por Documento Justificativo (No se calculan exentos en anteriores
                        ' With a Cap2 document amount no holiday helper runs, and Festivo keeps
                        ' the four zero elements it was declared with. The rest-day call below can
                        ' still read Festivo(1) as 0.
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        aHorasProcesar = mTIEMPo.FestivoAnteriores
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, aHorasProcesar, HorasAExtras(1), iExentos)
                        MontoTotalAcumulado = Festivo(0)
                        MontoExentoAcumulado = Festivo(1)
                        MontoGravadoAcumulado = Festivo(2)

                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, aHorasProcesar, MontoTotalAcumulado, iExentos)

                        .Item("17").Cap1 += aHorasProcesar
                        .Item("17").Total += Festivo(0)
                        .Item("EX17").Total += Festivo(1)
                        .Item("PGR1").Total += Festivo(2)
                    End If

                    'Días de DESCANSO --------------------------------------------------------------------
                    aHorasProcesar = mTIEMPo.DescansoAnteriores
                    Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, aHorasProcesar, HorasAExtras(1) + Festivo(1), iExentos)
                    MontoTotalAcumulado = Descanso(0)
                    MontoExentoAcumulado = Descanso(1)
                    MontoGravadoAcumulado = Descanso(2)

                    Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, aHorasProcesar, MontoTotalAcumulado, iExentos)
                    .Item("18").Cap1 += aHorasProcesar
                    .Item("18").Total += Descanso(0)
                    .Item("EX18").Total += Descanso(1)
                    .Item("PGR1").Total += Descanso(2)

                End If
                ' Sumando Monto Exentos de percepcion de Horas Extras Y Festivos, para SUMA DE CONCEPTO EXENTO 52
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays triple hours as SueldoDiario / 8 * 3 per hour, all taxed: index 0 is the amount, index
    ''' 2 the taxed part, and index 1 stays 0. Example: SueldoDiario 400 and 4 hours give 600 in
    ''' both. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim aImporte(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    aImporte(0) = .SueldoDiario / 8 * 3 * Horas
                    aImporte(2) = aImporte(0)
                    aImporte(2) = aImporte(0)
                End If
            End With
            Return aImporte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns {amount, exempt, taxed} for double-paid hours at SueldoDiario / 8 * 2 per hour. The
    ''' exempt cap is five minimum wages times nExentos. If the call throws, the message shows and
    ''' Nothing is returned, so the caller's indexing fails into its own Catch.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim SalarioMinimo As Double
        Dim aImporte(3) As Double
        Dim TopeExento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        TopeExento = SalarioMinimo * 5 * nExentos
                        aImporte(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas 'Horas Extras dobles

                        ' At or below the minimum wage, the whole amount is exempt and index 2
                        ' stays 0, so nothing from these hours reaches PGR1.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then 'Trabajador <= Salario minimo (Todas exentas)
                            aImporte(1) = aImporte(0)
                        Else
                            ' Half the amount is exempt as long as that half fits under the cap.
                            ' Example: SueldoDiario 400, 18 hours, minimum 200, nExentos 1: amount
                            ' 1800, half 900 against a cap of 1000, so 900 exempt and 900 taxed.
                            ' With SueldoDiario 1000 the amount is 4500, its half 2250 exceeds the
                            ' cap, so 1000 is exempt and 3500 taxed.
                            If aImporte(0) / 2 <= TopeExento Then 'Horas Extras <= 5 Salarios
                                aImporte(1) = aImporte(0) / 2
                                aImporte(2) = aImporte(0) / 2
                            Else 'Horas Extras > 5 Salarios (Hasta 5 salarios exenta, el resto gravado)
                                aImporte(1) = TopeExento
                                aImporte(2) = aImporte(0) - TopeExento
                            End If
                        End If

                    End If
                End With
            End With
            Return aImporte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_HORAS_EXTRAS_DOBLES_P_, but priced per day: SueldoDiario * 2 * Dias.
    ''' Example: SueldoDiario 400, 2 days, minimum 200, nExentos 1: amount 1600, half 800 against a
    ''' cap of 1000, so 800 exempt and 800 taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SalarioMinimo As Double
        Dim aImporte(3) As Double
        Dim TopeExento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        TopeExento = SalarioMinimo * 5 * nExentos
                        aImporte(0) = mTRABAJADOR.SueldoDiario * 2 * Dias 'Horas Extras dobles

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then 'Trabajador <= Salario minimo (Todas exentas)
                            aImporte(1) = aImporte(0)
                        Else
                            If aImporte(0) / 2 <= TopeExento Then 'Horas Extras <= 5 Salarios
                                aImporte(1) = aImporte(0) / 2
                                aImporte(2) = aImporte(0) / 2
                            Else 'Horas Extras > 5 Salarios (Hasta 5 salarios exenta, el resto gravado)
                                aImporte(1) = TopeExento
                                aImporte(2) = aImporte(0) - TopeExento
                            End If
                        End If

                    End If
                End With
            End With
            Return aImporte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same per-day split as SUB_DESCANSO_, except that the caller's nExentos is replaced by the
    ''' number of days rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim SalarioMinimo As Double
        Dim aImporte(3) As Double
        Dim TopeExento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Any fractional part rounds the day count up. Example: 2.5 days gives
                        ' nExentos 3 and a cap of 15 minimum wages; exactly 2 days gives 2.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        TopeExento = SalarioMinimo * 5 * nExentos
                        aImporte(0) = mTRABAJADOR.SueldoDiario * 2 * Dias 'Horas Extras dobles

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then 'Trabajador <= Salario minimo (Todas exentas)
                            aImporte(1) = aImporte(0)
                        Else
                            If aImporte(0) / 2 <= TopeExento Then 'Horas Extras <= 5 Salarios
                                aImporte(1) = aImporte(0) / 2
                                aImporte(2) = aImporte(0) / 2
                            Else 'Horas Extras > 5 Salarios (Hasta 5 salarios exenta, el resto gravado)
                                aImporte(1) = TopeExento
                                aImporte(2) = aImporte(0) - TopeExento
                            End If
                        End If

                    End If
                End With
            End With
            Return aImporte
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
