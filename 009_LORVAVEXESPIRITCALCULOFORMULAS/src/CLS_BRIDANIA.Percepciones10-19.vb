' Calculates a worker's overtime, fixed overtime, double shift, bonus, worked holiday, worked rest
' day and Sunday premium concepts, and writes Total, Exento and Gravado into the concept
' collection, which is keyed by concept code. p_10_HORAS_EXTRAS_ groups the overtime records by
' week and passes each week's hours to private helpers. Each helper returns an array of amount,
' exempt part, taxed part and running exempt total. That running total is carried from one helper
' to the next, so a week's exemptions draw on one accumulated figure. Exempt caps come from the
' daily UMA or the minimum wage in gPARAMS02, chosen per concept, and errors are shown in a
' message box rather than raised.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO
    '===> [10] / [EX10] / [11] / [EX11] / [EXEN] / [AI19] HORAS EXTRAS
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
                                                   )
        ' With no overtime records the method returns at once, and every concept keeps the value
        ' it already had.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        ' Unset holds the week of the previous record, so records in a row that share a week fall
        ' into one accumulator; it starts at 0 for the first record.
        Dim Unset As Integer = 0
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Concepts 10, EX10 and 11 are zeroed before accumulation, while 17, 18 and
                    ' EXEN are only added to below, so they build on whatever they held before the
                    ' call.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim AcumExDobles As Double = 0
                    ' nColl receives one CLS_TIEMPoEXTRA per run of consecutive records with the
                    ' same week, keyed by the week number as text.
                    Dim nColl As New CLS_TIEMPoEXTRA_COLLECTION
                    ' i ends up as the count of raw records, not of weeks, and is later passed on
                    ' as Dobles01.
                    Dim i As Integer = 0
                    Dim oHES As CLS_TIEMPoEXTRA
                    Dim oHE As CLS_TIEMPoEXTRA
                    For Each oHE In mCONCEPTOSHrs
                        i += 1
                        ' A week that differs from the previous record's week opens a new
                        ' accumulator; a repeated week reuses the one already stored under that
                        ' key.
                        If oHE.Semana <> Unset Then
                            oHES = New CLS_TIEMPoEXTRA
                            oHES.ClaveConcepto = oHE.Semana.ToString
                        Else
                            oHES = nColl.Item(oHE.Semana.ToString)
                        End If
                        With oHES
                            .DescansoActuales = .DescansoActuales + oHE.DescansoActuales
                            .DescansoAnteriores = .DescansoAnteriores + oHE.DescansoAnteriores
                            .DescansoTotal = .DescansoTotal + oHE.DescansoTotal
                            .FestivoActual = .FestivoActual + oHE.FestivoActual
                            .FestivoAnteriores = .FestivoAnteriores + oHE.FestivoAnteriores
                            .FestivoTotal = .FestivoTotal + oHE.FestivoTotal
                            .HorasExtraActuales = .HorasExtraActuales + oHE.HorasExtraActuales
                            .HorasExtraAnteriores = .HorasExtraAnteriores + oHE.HorasExtraAnteriores
                            .HorasExtraTotales = .HorasExtraTotales + oHE.HorasExtraTotales
                            .HorasExtra_fijas = .HorasExtra_fijas + oHE.HorasExtra_fijas
                            .ClavePeriodo = oHE.ClavePeriodo
                            .Semana = oHE.Semana
                            ' A week counts as truncated if any of its records is, because the
                            ' flags are ORed together.
                            .IsSemanaTrunca = .IsSemanaTrunca Or oHE.IsSemanaTrunca
                            ' The accumulator is stored only when it is opened, so later records
                            ' of the same week are summed into the object already held in nColl.
                            If oHE.Semana <> Unset Then nColl.Add(oHES)
                        End With
                        Unset = oHE.Semana
                    Next
                    ' Unset is reused in the second loop to spot week changes among the
                    ' non-truncated groups.
                    Unset = 0
                    Dim Dobles() As Double
                    Dim Triples() As Double
                    Dim Festivo() As Double
                    Dim Descanso() As Double
                    Dim Dobles01 As Double
                    Dim Dobles02 As Integer
                    Dim UtilizadosEnCapt As Double
                    Dim PendienteUms As Double
                    Dim Unidades As Integer

                    ' The exemption unit is the daily UMA when concept 10 is flagged Exento_UMA,
                    ' and the minimum wage otherwise.
                    Dim UnidadesUms As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    For Each oHE In nColl
                        ' Categories starting with "Q" get a 10-unit period cap and all others a
                        ' 5-unit one; for example, a unit of 100 gives a cap of 1000 or 500.
                        Unidades = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        PendienteUms = UnidadesUms * Unidades
                        ' AcumExDobles restarts only when the week changes, so the shared running
                        ' exemption never crosses from one week into the next.
                        If oHE.Semana <> Unset Then
                            AcumExDobles = 0
                        End If
                        ' Only SUB_DESCANSO_ makes use of this value, as the multiplier of its
                        ' exempt cap; SUB_FESTIVO_ replaces it with its own day count.
                        Dobles01 = i

                        Dobles02 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        ' This assignment leaves the double-hour threshold at 9 whatever the
                        ' category.
                        Dobles02 = 9
                        With oHE
                            ' The first 9 of the week's current overtime hours are paid double and
                            ' the rest triple; for example, 12 hours gives 9 double hours and 3
                            ' triple hours.
                            .HorasExtraDobles = .HorasExtraDobles + IIf(oHE.HorasExtraActuales >= Dobles02, Dobles02, oHE.HorasExtraActuales)
                            .HorasExtraTriples = .HorasExtraTriples + IIf(oHE.HorasExtraActuales >= Dobles02, oHE.HorasExtraActuales - Dobles02, 0)
                        End With
                        ' Truncated weeks are skipped entirely: none of their hours, holidays or
                        ' rest days reach any concept.
                        If Not oHE.IsSemanaTrunca Then
                            ' Dobles holds (0) the amount, (1) the exempt part, (2) the taxed part
                            ' and (3) the running exempt total after these hours.
                            Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oHE.HorasExtraDobles, 0, Dobles01, AcumExDobles, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + oHE.HorasExtraDobles
                            .Item("10").Total = .Item("10").Total + Dobles(0)
                            .Item("EX10").Total = .Item("EX10").Total + Dobles(1)
                            ' The Exento of concept 10 mirrors the running EX10 total, which is
                            ' what p_10C_HORAS_EXTRAS_FIJAS_ later reads.
                            .Item("10").Exento = .Item("EX10").Total
                            ' Max keeps the largest running exemption returned so far, so the next
                            ' helper in the same week starts from it and does not start over.
                            AcumExDobles = Max(AcumExDobles, Dobles(3))
                            ' PendienteUms tracks how much of the period cap is left after each
                            ' exempt part, and is floored at zero.
                            UtilizadosEnCapt = Dobles(1)
                            If UtilizadosEnCapt >= PendienteUms Then
                                PendienteUms = 0
                            Else
                                PendienteUms = PendienteUms - Dobles(1)
                                PendienteUms = IIf(PendienteUms <= 0, 0, PendienteUms)
                            End If

                            ' Triple hours are fully taxed, so only Triples(0) is used here.
                            Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oHE.HorasExtraTriples)
                            .Item("11").Cap1 = .Item("11").Cap1 + oHE.HorasExtraTriples
                            .Item("11").Total = .Item("11").Total + Triples(0)

                            ' In the holiday step the remaining cap is cleared either when the
                            ' holiday exemption covers it or when a holiday amount exists but
                            ' nothing of it was exempt.
                            Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oHE.FestivoActual, 0, Dobles01, AcumExDobles, .Item("17").Exento_UMA)
                            .Item("17").Cap1 = .Item("17").Cap1 + oHE.FestivoActual
                            .Item("17").Total = .Item("17").Total + Festivo(0)
                            AcumExDobles = Max(AcumExDobles, Festivo(3))
                            UtilizadosEnCapt = Festivo(1)
                            If UtilizadosEnCapt >= PendienteUms Then
                                If PendienteUms > 0 Then
                                    PendienteUms = 0
                                ElseIf .Item("17").Total <> 0 Then
                                    PendienteUms = 0
                                End If
                            Else
                                If UtilizadosEnCapt = 0 Then
                                    If .Item("17").Total <> 0 Then
                                        PendienteUms = 0
                                    End If
                                Else
                                    PendienteUms = PendienteUms - UtilizadosEnCapt
                                    PendienteUms = IIf(PendienteUms <= 0, 0, PendienteUms)
                                End If
                            End If
                            ' Rest days follow the same pattern through SUB_DESCANSO_, whose cap
                            ' is scaled by Dobles01.
                            Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oHE.DescansoActuales, 0, Dobles01, AcumExDobles, .Item("18").Exento_UMA)
                            .Item("18").Cap1 = .Item("18").Cap1 + oHE.DescansoActuales
                            .Item("18").Total = .Item("18").Total + Descanso(0)
                            AcumExDobles = Max(AcumExDobles, Descanso(3))
                            UtilizadosEnCapt = Descanso(1)
                            If UtilizadosEnCapt >= PendienteUms Then
                                PendienteUms = 0
                            Else
                                PendienteUms = PendienteUms - Descanso(1)
                                PendienteUms = IIf(PendienteUms <= 0, 0, PendienteUms)
                            End If
                            ' Unset is updated only for processed weeks, so a truncated week does
                            ' not count as a week change.
                            Unset = oHE.Semana
                        End If
                    Next
                    ' EX17 and EX18 are not written by this method, so they are added to EXEN as
                    ' they stand when the loop ends.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
                End With
            End With

        Catch ex As Exception
            ' Because one Try covers both loops, an error in any week stops the weeks after it,
            ' and the function returns Nothing.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    '===> PAGO DE HORAS EXTRAS DOBLES    
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        ' AUX(4) has five slots, 0 to 4; slot 4 is never written, and with zero or negative hours
        ' all slots stay 0.
        Dim AUX(4) As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    ' Hours at or below zero return the all-zero array, which adds nothing to the
                    ' caller's totals.
                    If Horas > 0 Then
                        Dim UnidadesUms As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Unidades As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        'PERDIODO DE 10 DIAS (PAGO QUINCENAL)
                        'PERDIODO DE 5 DIAS (PAGO SEMANAL)

                        Dim PendienteUms As Double = UnidadesUms * Unidades

                        ' The hourly rate is the daily wage over 8, doubled; for example, a daily
                        ' wage of 400 with 9 hours gives 50 × 2 × 9 = 900.
                        AUX(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' A worker earning no more than the minimum wage has the whole amount
                        ' exempt and nothing taxed, before the running cap check below.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            'NO SE GRAVA (EXENTO DEL TODO)
                            AUX(1) = AUX(0) : AUX(3) = AUX(0)
                        ElseIf AUX(0) / 2 <= PendienteUms Then 'NO SUPERA LAS UMAS 
                            ' Otherwise half of the amount is exempt while that half fits under
                            ' the period cap; for example, with a cap of 500, an amount of 900
                            ' gives 450 exempt and 450 taxed.
                            AUX(1) = AUX(0) / 2
                            AUX(2) = AUX(0) / 2
                            AUX(3) = AUX(0) / 2
                        Else
                            AUX(1) = PendienteUms
                            AUX(2) = AUX(0) - PendienteUms
                            AUX(3) = PendienteUms
                        End If

                        ' With an earlier running exemption of 200, 200 + 450 exceeds 500, so the
                        ' exempt part drops to 300, the taxed part becomes 600 and the running
                        ' total is capped at 500.
                        If AcumEx + AUX(3) > PendienteUms Then
                            AUX(1) = PendienteUms - AcumEx
                            If AUX(1) < 0 Then AUX(1) = 0
                            AUX(2) = AUX(0) - AUX(1)
                            AUX(3) = PendienteUms
                        Else
                            AUX(3) = AcumEx + AUX(3)
                        End If
                    End If
                    Return AUX
                End With
            End With

        Catch ex As Exception
            ' After an error the function returns Nothing, so the caller's indexing fails and
            ' lands in the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal Horas As Double) As Double()

        Dim RES(3) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    ' The triple rate is the daily wage over 8, tripled; for example, 400 / 8 × 3
                    ' × 3 hours = 450, all of it stored as taxed in slot 2.
                    RES(0) = .SueldoDiario / 8 * 3 * Horas
                    RES(2) = RES(0)
                    RES(2) = RES(0)
                End If
                Return RES
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal Dias As Double _
                                  , ByVal MontoAnterior As Double _
                                  , ByVal nExentos As Double _
                                  , ByVal AcumEx As Double _
                                  , ByVal ExentoUMA As Boolean _
                                  ) As Double()

        Dim nAUX(4) As Double
        Try

            With mTRABAJADOR
                Dim RfcEx As Double
                If Dias > 0 Then
                    Dim UnidadesUms As Double = IIf(ExentoUMA, _
                                                gPARAMS02.UMA_Diario, _
                                                gPARAMS02.SalarioMinimoDf)
                    ' Partial days round up to whole days for the cap; for example, 1.5 days gives
                    ' 2 and 2 days stays 2.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Add(Decimal.Truncate(Dias), 1), Decimal.Truncate(Dias))
                    ' The holiday cap is 5 exemption units per rounded day; for example, a unit of
                    ' 100 and 2 days gives 1000.
                    RfcEx = UnidadesUms * 5 * nExentos
                    ' Holidays pay twice the daily wage per day, with no hourly split.
                    nAUX(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        nAUX(1) = nAUX(0) 'EXENTO TODO
                        nAUX(3) = nAUX(0)
                    ElseIf nAUX(0) / 2 <= RfcEx Then 'NO SUPERA LAS UMAS 
                        nAUX(1) = nAUX(0) / 2
                        nAUX(2) = nAUX(0) / 2
                        nAUX(3) = nAUX(0) / 2
                    Else
                        nAUX(1) = RfcEx
                        nAUX(2) = nAUX(0) - RfcEx
                        nAUX(3) = RfcEx
                    End If

                    ' If the running exemption plus this exemption passes the cap, the exempt part
                    ' shrinks to the room left (never below zero) and the running total becomes
                    ' the cap.
                    If AcumEx + nAUX(3) > RfcEx Then
                        nAUX(1) = RfcEx - AcumEx
                        If nAUX(1) < 0 Then nAUX(1) = 0
                        nAUX(3) = RfcEx
                    Else
                        nAUX(3) = AcumEx + nAUX(3)
                    End If

                End If
                Return nAUX

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal Dias As Double _
                                   , ByVal MontoAnterior As Double _
                                   , ByVal nExentos As Double _
                                   , ByVal AcumEx As Double _
                                   , ByVal ExentoUMA As Boolean _
                                   ) As Double()

        Dim nAUX(4) As Double

        Try


            With mTRABAJADOR
                Dim RfcEx As Double
                If Dias > 0 Then
                    Dim UnidadesUms As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The rest-day cap uses the nExentos passed in, 5 units each; for example, a
                    ' unit of 100 and a passed value of 3 gives 1500.
                    RfcEx = UnidadesUms * 5 * nExentos

                    nAUX(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'NO SE GRAVA (EXENTO DEL TODO)
                        nAUX(1) = nAUX(0)
                        nAUX(3) = nAUX(0)
                    ElseIf nAUX(0) / 2 <= RfcEx Then 'NO SUPERA LAS UMAS 
                        nAUX(1) = nAUX(0) / 2
                        nAUX(2) = nAUX(0) / 2
                        nAUX(3) = nAUX(0) / 2
                    Else
                        nAUX(1) = RfcEx
                        nAUX(2) = nAUX(0) - RfcEx
                        nAUX(3) = RfcEx
                    End If

                    ' Capping against the running total works as in SUB_FESTIVO_, with this
                    ' helper's own cap.
                    If AcumEx + nAUX(3) > RfcEx Then
                        nAUX(1) = RfcEx - AcumEx
                        If nAUX(1) < 0 Then nAUX(1) = 0
                        nAUX(3) = RfcEx
                    Else
                        nAUX(3) = AcumEx + nAUX(3)
                    End If
                End If
                Return nAUX
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes fixed overtime at the daily wage over 7, doubled, exempting half of it up to 5
    ''' units; it does not take the running exemption into account.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim AUX(4) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    ' The cap is 5 daily units, whatever the period category.
                    Dim UnidadesUms As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    AUX(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'NO SE GRAVA (EXENTO DEL TODO)
                        AUX(1) = AUX(0)
                        AUX(3) = AUX(0)
                    ElseIf AUX(0) / 2 <= UnidadesUms Then 'NO SUPERA LAS UMAS 
                        AUX(1) = AUX(0) / 2
                        AUX(2) = AUX(0) / 2
                        AUX(3) = AUX(0) / 2
                    Else
                        AUX(1) = UnidadesUms
                        AUX(2) = AUX(0) - UnidadesUms
                        AUX(3) = UnidadesUms
                    End If
                End If
                Return AUX

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    '===> HORAS EXTRAS FIJAS
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
                                                    )

        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    ' Fixed overtime is valued at the daily wage over 7, doubled per captured
                    ' unit; for example, 4 × 350 / 7 × 2 = 400.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    ' The unit is the daily UMA only when AplicaUma is exactly "SI"; any other
                    ' text selects the minimum wage.
                    Dim ExentoParTiempo As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoParTiempo5 As Double = ExentoParTiempo * 5
                    If .Item("10C").Total <> 0.0 Then
                        ' If the daily wage is no more than the selected unit, the whole amount is
                        ' exempt.
                        If mTRABAJADOR.SueldoDiario <= ExentoParTiempo Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Otherwise half is exempt up to 5 units; for example, with a unit of
                            ' 100, a total of 1200 gives 500 exempt and 700 taxed.
                            If .Item("10C").Total / 2 <= ExentoParTiempo5 Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = ExentoParTiempo5
                                .Item("10C").Gravado = .Item("10C").Total - ExentoParTiempo5
                            End If
                            ' When the exemptions already set for concepts 10, 17 and 18 together
                            ' exceed the 5-unit cap, fixed overtime loses its exemption entirely,
                            ' so those values must be set before this call.
                            Dim AcumEx As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If AcumEx > ExentoParTiempo5 Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' The exempt part of 10C is added to both EX10 and EXEN, so calling this
                        ' twice would count it twice.
                        .Item("EX10").Total = .Item("EX10").Total + .Item("10C").Exento
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes double shifts at twice the daily wage per captured unit plus the direct amount in
    ''' Cap2, and the result is fully taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   )

        Try
            With mCONCEPTOS
                ' If the concept is captured and Cap1 is zero, only Cap2 is paid.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' If the concept is not captured, Cap1 is still valued at the same rate.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' For example, Cap1 2 with a daily wage of 400 gives 1600, and a Cap2 of 100
                ' raises it to 1700.
                .Item("15").Total = .Item("15").Total + .Item("15").Cap2
                ' The shift total is also added to PGR1, so that concept grows with each call.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    '===> [16] BONO
    '----------------------------------------------------------------------->
    Public Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               )
        Try
            With mCONCEPTOS
                ' A captured bonus takes its amount from Cap2; an uncaptured one keeps its
                ' existing Total and is still marked fully taxed.
                If .Item("16").Capturado Then
                    .Item("16").Total = .Item("16").Cap2
                End If
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " & ex.Message)
        End Try
    End Function

    '===> [17] FESTIVO TRABAJADO
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ImportexExento_17 As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Worked holidays pay twice the daily wage per Cap1 day plus Cap2, and the
                    ' exemption is reset to zero here.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("17").Exento = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    '===> [18] DESCANSOS
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The unit is the daily UMA only when AplicaUma is exactly "SI".
                    Dim ImportexExento_18 As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("18").Exento = 0
                    ' Fewer than 2 rest days cap the exemption at 5 units, and 2 or more at 10; in
                    ' both cases at most half of the total is exempt.
                    If .Item("18").Cap1 < 2 Then
                        ' For example, with a unit of 100 and a daily wage of 400, 1 day gives
                        ' 800, of which 400 is exempt; 3 days gives 2400, and half of it (1200) is
                        ' capped to 1000.
                        If .Item("18").Total / 2 > ImportexExento_18 * 5 Then
                            .Item("18").Exento = ImportexExento_18 * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > ImportexExento_18 * 10 Then
                            .Item("18").Exento = ImportexExento_18 * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    '===> [19] PRIMA DOMINICAL
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Nothing is calculated unless Cap1 or Cap2 is nonzero or the concept is
                    ' captured; a captured concept with both at zero falls through with no change.
                    If (mCONCEPTOS.Item("19").Cap1 <> 0.0 Or mCONCEPTOS.Item("19").Cap2 <> 0.0 Or .Item("19").Capturado) Then
                        ' Cap2 takes priority over Cap1 and skips the worker-type, department,
                        ' position and rest-day exclusions below.
                        If mCONCEPTOS.Item("19").Cap2 <> 0.0 Then
                            ' The premium is the number of Sundays times the daily wage times the
                            ' PrimaDominical factor from gPARAMS02.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ImportexExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exemption is the smaller of the premium and one unit per Sunday;
                            ' EX19 is replaced here, not accumulated.
                            If .Item("19").Total > ImportexExento * .Item("19").Cap2 Then
                                .Item("EX19").Total = ImportexExento * .Item("19").Cap2
                                .Item("19").Exento = ImportexExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf mCONCEPTOS.Item("19").Cap1 <> 0.0 Then
                            ' Exclusion lists are matched on ",code,", so an entry only matches
                            ' when commas enclose it in the parameter string.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' Excluded workers have Capturado cleared and the function returns
                                ' without touching Total, Exento or EX19.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is "DOMINGO" gets no premium
                            ' and is handled the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' After the exclusions, Cap1 Sundays are valued and exempted by the
                            ' same rule as the Cap2 branch.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ImportexExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > ImportexExento * .Item("19").Cap1 Then
                                .Item("EX19").Total = ImportexExento * .Item("19").Cap1
                                .Item("19").Exento = ImportexExento * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
