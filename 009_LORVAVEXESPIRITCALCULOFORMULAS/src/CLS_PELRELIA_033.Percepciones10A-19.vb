' Computes payroll perception concepts for one worker in one period. Each public method reads
' captured inputs (Capturado, Cap1, Cap2, Cap3) from the item of the concepts collection keyed by
' its concept code, sets that item's Total, and splits the Total into Exento and Gravado. Many
' methods add their Total to the "PGR1" item with +=, and some add their exempt part to
' accumulator items such as "EX10" and "EXEN". Those items are therefore shared state, and each
' method should run once per calculation. p_10C_HORAS_EXTRAS_FIJAS_ reads the exempt parts of
' concepts 10, 17 and 18 as they stand, so its cap depends on those being computed earlier. Exempt
' limits are multiples of a daily reference value, picked per concept as either
' gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf.
Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO

    ''-------------------------------------------------
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Returns a five-slot array: 0 is the double-pay total, 1 the exempt part, 2 the taxed
        ' part and 3 the running exempt total after this concept (AcumEx plus the exempt added
        ' here); slot 4 is never assigned. When Dias is zero or negative, every slot stays 0.
        Dim trab As CLS_TRABAJADORc
        Dim Montos(4) As Double
        Dim MontoExento As Double

        Try
            trab = mTRABAJADOR

            If Dias > 0 Then
                ' The exempt cap is 5 reference days per exempt unit, e.g. reference 100 and
                ' nExentos 2 give 1000.
                MontoExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                ' The pay is double the daily wage per day, e.g. SueldoDiario 300 and Dias 3 give
                ' 1800.
                Montos(0) = trab.SueldoDiario * 2 * Dias
                ' This test always uses SalarioMinimoDf, even when ExentoUMA picked UMA for the
                ' cap. At or below it the whole amount is exempt and slot 2 stays 0, though the
                ' cumulative check below can still trim it.
                If trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(0)
                Else
                    ' Above the minimum, half is exempt up to the cap: 1800/2 = 900 <= 1000 gives
                    ' 900 exempt and 900 taxed, while a total of 2400 gives 1000 exempt and 1400
                    ' taxed.
                    If Montos(0) / 2 <= MontoExento Then
                        Montos(1) = Montos(0) / 2
                        Montos(2) = Montos(0) / 2
                        Montos(3) = Montos(0) / 2
                    Else
                        Montos(1) = MontoExento
                        Montos(2) = Montos(0) - MontoExento
                        Montos(3) = MontoExento
                    End If
                End If
                ' AcumEx is exempt amount already used elsewhere, and the sum may not pass the
                ' cap. With AcumEx 600, 900 exempt here and a cap of 1000, 1500 > 1000, so exempt
                ' becomes 400, taxed becomes 1400 and slot 3 becomes 1000.
                If AcumEx + Montos(3) > MontoExento Then
                    Montos(1) = MontoExento - AcumEx
                    ' When AcumEx alone already exceeds the cap, the difference is negative, so it
                    ' is clamped and the whole amount becomes taxed.
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(2) = Montos(0) - Montos(1)
                    Montos(3) = MontoExento
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If

            Return Montos

        Catch ex As Exception
            ' After the message, the function ends without a Return, so callers receive Nothing
            ' instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''-------------------------------------------------
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Same split as SUB_DESCANSO_, except that the exempt-unit count is derived from Dias
        ' rather than taken from the nExentos argument.
        Dim trab As CLS_TRABAJADORc
        Dim Montos(4) As Double
        Dim MontoExento As Double

        Try
            trab = mTRABAJADOR

            If Dias > 0 Then
                Dim UMA As Double
                UMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The passed nExentos is replaced by Dias rounded up to a whole day: 2.5 becomes 3
                ' and 2 stays 2. Each started day earns a full 5-reference-day cap.
                nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                MontoExento = UMA * 5 * nExentos
                Montos(0) = trab.SueldoDiario * 2 * Dias
                If trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(0)
                Else
                    If Montos(0) / 2 <= MontoExento Then
                        Montos(1) = Montos(0) / 2
                        Montos(2) = Montos(0) / 2
                        Montos(3) = Montos(0) / 2
                    Else
                        Montos(1) = MontoExento
                        Montos(2) = Montos(0) - MontoExento
                        Montos(3) = MontoExento
                    End If
                End If
                If AcumEx + Montos(3) > MontoExento Then
                    Montos(1) = MontoExento - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(2) = Montos(0) - Montos(1)
                    Montos(3) = MontoExento
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If

            Return Montos

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
    '-------------------------------------------------      
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When not captured, the Total already on the item is kept. Either way, that Total is
        ' added to PGR1 and is fully taxed.
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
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
    '-------------------------------------------------      
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' This method is Overridable. Nothing changes unless the concept is captured, and Exento
        ' and Gravado are reset to 0 before being recomputed.
        Dim trab As CLS_TRABAJADORc
        Dim MontoExento As Double

        Try
            With mCONCEPTOS
                trab = mTRABAJADOR
                If .Item("10C").Capturado = True Then
                    ' Cap1 is a count of hours paid at double the hourly rate, with the hourly
                    ' rate taken as the daily wage over 7. For example, Cap1 3 and SueldoDiario
                    ' 280 give 40 per hour, then 80 doubled, then 240.
                    .Item("10C").Total = .Item("10C").Cap1 * (trab.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim UMA As Double
                    UMA = IIf(mCONCEPTOS("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    MontoExento = UMA * 5
                    If .Item("10C").Total <> 0 Then

                        ' Unlike the helpers above, this test compares against the chosen
                        ' reference value, not the minimum wage. In this branch the whole Total is
                        ' exempt and the cumulative check below is skipped.
                        If trab.SueldoDiario <= UMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half of the Total is exempt, up to 5 reference days, with no per-day
                            ' multiplier.
                            If .Item("10C").Total / 2 <= MontoExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = MontoExento
                                .Item("10C").Gravado = .Item("10C").Total - MontoExento
                            End If
                            Dim crit As Double
                            ' crit is the exempt amount already set on concepts 10, 17 and 18 in
                            ' this run. Those methods must have run first for it to count.
                            crit = (.Item("10").Exento + .Item("17").Exento + .Item("18").Exento)
                            ' The combined exempt amount may not pass the cap. With a cap of 500,
                            ' crit 300 and 400 exempt here, 700 > 500, so the exempt part drops to
                            ' 200 and the rest is taxed; it is clamped at 0 when crit alone
                            ' exceeds the cap.
                            If crit + .Item("10C").Exento > MontoExento Then
                                .Item("10C").Exento = MontoExento - crit
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' The exempt part is added to both the concept-10 accumulator and the
                        ' general exempt total, on both wage branches.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as concept 10A: a captured Cap1 replaces the Total, the Total is added to
        ' PGR1, and all of it is taxed.
        Try
            With mCONCEPTOS
                If .Item("12").Capturado = True Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The Total is cleared first and is only computed for companies "001" to "005"; for any
        ' other company the Total stays 0 and Exento and Gravado are not touched.
        Dim trab As CLS_TRABAJADORc
        Dim Uma As Double
        Dim NoGrav As Double
        Dim MontoExento As Double
        Dim Montoex As Double
        Dim Cve As Double
        Dim nDias As Double
        Dim DifPrima As Double
        Dim Puntuales As Double
        Dim Faltas As Double
        Dim PromX_CONCEPTOS, DescansoTrab As Double

        Try
            With mPERIODO
                trab = mTRABAJADOR
                With mCONCEPTOS
                    Uma = IIf(mCONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    NoGrav = 0
                    ' This is 10 reference days times 30 times 13% divided by 30, i.e. 1.3
                    ' reference days; for example, reference 100 gives 130.
                    MontoExento = Uma * 10 * 30 * 0.13 / 30
                    Cve = 0
                    nDias = mPERIODO.Dias
                    DifPrima = 0
                    Puntuales = 0
                    Faltas = 0
                    .Item("13").Total = Cve

                    If trab.ClaveCompania.Trim = "001" Or trab.ClaveCompania.Trim = "002" Or trab.ClaveCompania.Trim = "003" Or trab.ClaveCompania.Trim = "004" Or trab.ClaveCompania.Trim = "005" Then

                        Dim mitpe As Boolean = False

                        ' A captured nonzero Cap1 is used as is. A captured zero Cap1 with Cap3 =
                        ' 1, or no capture at all, triggers the automatic calculation, and any
                        ' other captured case gives 0.
                        If mCONCEPTOS.Item("13").Capturado = True Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                Cve = mCONCEPTOS.Item("13").Total
                            Else
                                If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                    mitpe = True
                                Else
                                    Cve = 0
                                    mCONCEPTOS.Item("13").Total = Cve
                                End If
                            End If
                        ElseIf mCONCEPTOS.Item("13").Capturado = False Then
                            mitpe = True
                        End If
                        If mitpe = True Then
                            Dim dtREGISTROS() As DataRow
                            ' Finds the worker's row in the extra-data table. Single quotes in the
                            ' key are doubled so the key stays one string literal inside the
                            ' filter expression.
                            dtREGISTROS = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & trab.Clave.Trim.Replace("'", "''") & "'")

                            Dim sino As Boolean = False
                            If dtREGISTROS.Length > 0 Then
                                ' Only the first matching row is read. A missing row or a DBNull
                                ' flag counts as False, which leaves Cve at 0.
                                sino = IIf(Not IsDBNull(dtREGISTROS(0).Item("COMP_EJECUTIVA")), dtREGISTROS(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            If sino = True Then
                                ' Both the list and the key are wrapped in commas so only whole
                                ' entries match: list "A1,B2" and department "B2" give ",A1,B2,",
                                ' which contains ",B2,". On a match, Exit Function leaves the
                                ' Total at the 0 set above and skips the Exento/Gravado
                                ' assignment.
                                If trab.ClaveDepartamento.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoDepto & ",", "," & trab.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If trab.ClavePuesto.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoPuesto & ",", "," & trab.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                                PromX_CONCEPTOS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                                ' Paid days are the valid days plus the rest-type days (DVAC,
                                ' DIASC, DPEND), minus absences (DAUS), plus DIASO, floored at 0.
                                ' For example, 15 + 0 - 2 + 1 = 14.
                                DescansoTrab = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                Faltas = .Item("DAUS").Total
                                PromX_CONCEPTOS = .Item("DVIG").Total + DescansoTrab - Faltas
                                PromX_CONCEPTOS = PromX_CONCEPTOS + .Item("DIASO").Total
                                If PromX_CONCEPTOS <= 0 Then PromX_CONCEPTOS = 0

                                ' The amount is 13% of the daily wage per paid day, capped at 1.3
                                ' reference days per paid day. With reference 100, SueldoDiario
                                ' 1500 and 14 days, the cap is 1820 and the computed amount is
                                ' 2730, so 1820 is paid.
                                Montoex = Uma * 10 * 30 * 0.13 / 30 * PromX_CONCEPTOS
                                Cve = trab.SueldoDiario * 0.13 * PromX_CONCEPTOS
                                If Cve > Montoex Then Cve = Montoex

                                ' The computed amount is kept in Cap2 as well as in the Total, so
                                ' it stays visible beside the captured fields.
                                .Item("13").Cap2 = Cve
                                .Item("13").Total = Cve
                            End If
                        End If


                        ' Fully taxed. Gravado comes from Cve, which equals the Total on every
                        ' path that reaches here, and this Total is not added to PGR1.
                        .Item("13").Exento = 0
                        .Item("13").Gravado = Cve
                    End If
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as concept 10A: a captured Cap1 replaces the Total, the Total joins PGR1,
        ' and all of it is taxed.
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado = True Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The trigger is a nonzero Cap1 rather than the Capturado flag, so a zero Cap1 keeps the
        ' existing Total.
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 counts double shifts paid at twice the daily wage, and the captured and uncaptured
        ' branches use the same formula when Cap1 is nonzero. For example, Cap1 2 and SueldoDiario
        ' 300 give 1200.
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is an extra amount added on top, e.g. 1200 + 100 = 1300. The result joins
                ' PGR1 and is fully taxed.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, Cap1 is a day count at the plain daily wage and Cap2 is a fixed amount
        ' used only when Cap1 is zero. When not captured, the existing Total is kept.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado = True Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole amount is exempt and it is not added to PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When not captured, Cap2 is added to whatever Total the item already holds, so a second
        ' call in the same run adds it again. The result joins PGR1 and is fully taxed.
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado = True Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as concept 16A: a captured Cap1 replaces the Total, Cap2 is added, the result joins
        ' PGR1, and all of it is taxed.
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado = True Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 and then Cap2 build the Total as for concept 16A, but this concept is fully taxed
        ' and is not added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)            'GENERICA
        ' Runs whether or not the concept is captured: Cap1 days at double wage plus the Cap2
        ' amount. The Total joins PGR1, and half of it is exempt up to a cap.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    UMA = IIf(mCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Fewer than 2 days caps the exempt half at 5 reference days, otherwise at 10.
                    ' With reference 100 and SueldoDiario 600, Cap1 1 gives a Total of 1200 and a
                    ' half of 600, so 500 is exempt and 700 taxed. Cap1 2 gives 2400 and a half of
                    ' 1200, so 1000 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > UMA * 5 Then
                            .Item("17").Exento = UMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > UMA * 10 Then
                            .Item("17").Exento = UMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is overwritten, not accumulated, and p_10C_HORAS_EXTRAS_FIJAS_ later
                    ' reads the Exento set here.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)            'GENERICA
        ' Same rule as concept 17, applied to concept 18 and its EX18 accumulator; the Exento set
        ' here is also read by p_10C_HORAS_EXTRAS_FIJAS_.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    UMA = IIf(mCONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > UMA * 5 Then
                            .Item("18").Exento = UMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > UMA * 10 Then
                            .Item("18").Exento = UMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------      
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MontoExento As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When neither Cap1 nor Cap2 is nonzero, neither inner branch runs, even if
                    ' the concept is captured, and the item keeps its values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        ' A nonzero Cap2 takes precedence and skips every exclusion check below.
                        ' For example, Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200;
                        ' with reference 100 the cap is 200, and since 200 is not greater, all 200
                        ' is exempt.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' The exempt cap is one reference day per Sunday, and the choice here
                            ' comes from the boolean Exento_UMA rather than the AplicaUma text
                            ' used by the other concepts.
                            MontoExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > MontoExento * .Item("19").Cap2 Then
                                .Item("EX19").Total = MontoExento * .Item("19").Cap2
                                .Item("19").Exento = MontoExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' Only the worker's value is wrapped in commas, so a list entry
                                ' matches only where the parameter string itself has commas on
                                ' both sides of it. Each exclusion marks the concept as not
                                ' captured and exits with the Total unchanged.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & (mTRABAJADOR.TipoTrabajador).Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                ' Workers whose rest day is Sunday get no premium from Cap1.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                MontoExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Same cap as the Cap2 branch, counted per Cap1 Sunday. EX19 is
                                ' overwritten, not accumulated.
                                If .Item("19").Total > MontoExento * .Item("19").Cap1 Then
                                    .Item("EX19").Total = MontoExento * .Item("19").Cap1
                                    .Item("19").Exento = MontoExento * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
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
