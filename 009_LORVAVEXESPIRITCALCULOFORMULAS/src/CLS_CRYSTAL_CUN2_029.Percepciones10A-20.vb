' Computes payroll perception concepts 10A through 20 for one worker and period. Each routine
' writes Total, Exento and Gravado on items of the concept collection, and many also add their
' totals into the shared PGR1 item and exempt accumulators such as EX10, EXEN, EX17, EX18 and
' EX19. Exemption limits come from gPARAMS02, using either the UMA daily value or the minimum wage
' depending on each concept's flag. Some routines read items filled earlier (DVAC, DVIG, DIASC,
' and the exempt amounts of 10, 17 and 18), so those must be computed first, and because the
' shared items are incremented with +=, each routine should run once per calculation. The two
' private helpers split a double-pay amount into exempt and taxed parts against a running exempt
' total and return the parts in an array.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System.Data.SqlClient
Imports ConsoftLogic
Imports ConsoftCore
Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits double pay for worked rest days into parts, honouring a running exempt total passed
    ''' in as AcumEx. When Dias is zero or negative the array comes back all zeros. On an exception
    ''' the message is shown and the function returns Nothing, so callers indexing the result must
    ''' expect that.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
        ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double,
        ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            ' Slots: 0 is the gross amount, 1 the exempt amount for this call, 2 the taxed amount,
            ' 3 the exempt total accumulated so far. Slot 4 is never written and stays 0.
            Dim mtdSUB_DESCANSO_(4) As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim OpExUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is five daily base units per exempt period; for example, a base of
                    ' 100 with nExentos = 2 gives a cap of 1000.
                    Dim montoExento As Double = OpExUMA * 5 * nExentos
                    mtdSUB_DESCANSO_(0) = .SueldoDiario * 2 * Dias
                    ' Workers at or below the minimum wage get the whole amount as exempt, leaving
                    ' slot 2 at 0. This test uses the minimum wage even when ExentoUMA selects the
                    ' UMA for the cap.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mtdSUB_DESCANSO_(1) = mtdSUB_DESCANSO_(0)
                        mtdSUB_DESCANSO_(3) = mtdSUB_DESCANSO_(0)
                    Else
                        ' Otherwise half of the double pay is exempt up to the cap. For example,
                        ' SueldoDiario 300 and Dias 1 give 600 gross and 300 exempt; with a cap of
                        ' 500 the split is 300 exempt and 300 taxed.
                        If mtdSUB_DESCANSO_(0) / 2 <= montoExento Then
                            mtdSUB_DESCANSO_(1) = mtdSUB_DESCANSO_(0) / 2
                            mtdSUB_DESCANSO_(2) = mtdSUB_DESCANSO_(0) / 2
                            mtdSUB_DESCANSO_(3) = mtdSUB_DESCANSO_(0) / 2
                        Else
                            mtdSUB_DESCANSO_(1) = montoExento
                            mtdSUB_DESCANSO_(2) = mtdSUB_DESCANSO_(0) - montoExento
                            mtdSUB_DESCANSO_(3) = montoExento
                        End If
                    End If
                    ' Applies the running limit: if earlier exempt amounts plus this one exceed
                    ' the cap, only the remainder is exempt and the running total is pinned at the
                    ' cap. For example, AcumEx 400 plus 300 exceeds 500, so slot 1 becomes 100 and
                    ' slot 3 becomes 500.
                    If AcumEx + mtdSUB_DESCANSO_(3) > montoExento Then
                        mtdSUB_DESCANSO_(1) = montoExento - AcumEx
                        ' If earlier amounts already exceed the cap, the remainder is negative,
                        ' and it is floored at zero.
                        If mtdSUB_DESCANSO_(1) < 0 Then
                            mtdSUB_DESCANSO_(1) = 0
                        End If
                        mtdSUB_DESCANSO_(3) = montoExento
                    Else
                        ' Below the cap, slot 3 carries the new running total back to the caller
                        ' for the next call.
                        mtdSUB_DESCANSO_(3) = AcumEx + mtdSUB_DESCANSO_(3)
                    End If
                End If
            End With
            Return mtdSUB_DESCANSO_
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the number of exempt periods comes from Dias itself
    ''' and the nExentos argument is ignored.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
        ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double,
        ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mtdSUB_FESTIVO_(4) As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim OpExUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up to a whole count when it has a fraction. For example, 2.5
                    ' days gives 3 periods, so the cap becomes base × 15, while 2.0 days stays 2.
                    nExentos = IIf((Dias - CDbl(Math.Truncate(CDec(Dias))) > 0), Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                    Dim montoExento As Double = OpExUMA * 5 * nExentos
                    mtdSUB_FESTIVO_(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mtdSUB_FESTIVO_(1) = mtdSUB_FESTIVO_(0)
                        mtdSUB_FESTIVO_(3) = mtdSUB_FESTIVO_(0)
                    Else
                        If mtdSUB_FESTIVO_(0) / 2 <= montoExento Then
                            mtdSUB_FESTIVO_(1) = mtdSUB_FESTIVO_(0) / 2
                            mtdSUB_FESTIVO_(2) = mtdSUB_FESTIVO_(0) / 2
                            mtdSUB_FESTIVO_(3) = mtdSUB_FESTIVO_(0) / 2
                        Else
                            mtdSUB_FESTIVO_(1) = montoExento
                            mtdSUB_FESTIVO_(2) = mtdSUB_FESTIVO_(0) - montoExento
                            mtdSUB_FESTIVO_(3) = montoExento
                        End If
                    End If
                    If AcumEx + mtdSUB_FESTIVO_(3) > montoExento Then
                        mtdSUB_FESTIVO_(1) = montoExento - AcumEx
                        If mtdSUB_FESTIVO_(1) < 0 Then
                            mtdSUB_FESTIVO_(1) = 0
                        End If
                        mtdSUB_FESTIVO_(3) = montoExento
                    Else
                        mtdSUB_FESTIVO_(3) = AcumEx + mtdSUB_FESTIVO_(3)
                    End If
                End If
            End With
            Return mtdSUB_FESTIVO_
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    '10A
    Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 10A is fully taxed. A captured amount in Cap1 replaces Total; otherwise whatever
        ' Total already held is kept and still counted.
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' Adds into the shared PGR1 total, so calling this twice in one calculation counts
                ' 10A twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0


                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    '-----------
    '10C
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 10C is only recalculated when captured. Otherwise its Total, Exento and Gravado
        ' keep their previous values and nothing is added to EX10 or EXEN.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        ' Cap1 counts units of one seventh of the daily wage, paid double. For
                        ' example, Cap1 3 with SueldoDiario 700 gives 3 × 100 × 2 = 600.
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        ' AplicaUma is compared as the text "SI". Any other value, including
                        ' empty, selects the minimum wage.
                        Dim OpExUMA As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim montoExento As Double = OpExUMA * 5

                        If .Item("10C").Total <> 0 Then
                            ' Unlike the helpers, this full-exemption test compares the wage with
                            ' the selected base (UMA or minimum wage), not always with the minimum
                            ' wage.
                            If mTRABAJADOR.SueldoDiario <= OpExUMA Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' Half the total is exempt up to five base units. For example, a
                                ' base of 100 gives a cap of 500, so a total of 600 splits 300
                                ' exempt and 300 taxed.
                                If .Item("10C").Total / 2 <= montoExento Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = montoExento
                                    .Item("10C").Gravado = .Item("10C").Total - montoExento
                                End If

                                ' Reads the exempt amounts already set on concepts 10, 17 and 18,
                                ' so those must be computed before this routine. When together
                                ' they exceed the cap, the difference is negative, the exempt part
                                ' is floored at zero, and all of 10C becomes taxed.
                                Dim sumExentos As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If sumExentos > montoExento Then
                                    .Item("10C").Exento = montoExento - sumExentos
                                    If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If

                            ' The exempt part feeds both the EX10 subtotal and the general EXEN
                            ' accumulator. Both use +=, so repeated calls add again.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    '-----------
    '12
    Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 12 follows the plain captured-amount pattern: Cap1 replaces Total when captured,
        ' Total is added to PGR1, and everything is taxed.
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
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
    '-----------
    '13
    Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 13 is either taken from a captured amount or recalculated as 13% of the daily
        ' wage per qualifying day, capped by a multiple of the daily base.
        Try


            Dim dblMaxMes As Double
            Dim dblMax As Double
            Dim dblDias As Double
            Dim dblCOMP_EJE As Double
            Dim dblINASIST As Double = 0
            Dim dblCLINICA As Double = 0
            Dim recalcularCE As Boolean = False

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        dblMaxMes = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dblDias = mPERIODO.Dias

                        dblCOMP_EJE = 0
                        ' Total starts at zero, so a worker who exits early on the department or
                        ' position exclusions ends with 13 at zero. In that case Exento and
                        ' Gravado keep their previous values.
                        .Item("13").Total = dblCOMP_EJE

                        '////// 2015-Nov / Se elimina porque la comp Ej puede ser capturable
                        If mCONCEPTOS.Item("13").Capturado Then

                            ' A nonzero Cap1 wins. With Cap1 zero, Cap3 = 1 asks for the automatic
                            ' calculation, and any other value forces zero. An uncaptured concept
                            ' is always recalculated.
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                dblCOMP_EJE = mCONCEPTOS.Item("13").Total
                            ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                                recalcularCE = True
                            Else
                                dblCOMP_EJE = 0
                                mCONCEPTOS.Item("13").Total = dblCOMP_EJE
                            End If
                        Else
                            recalcularCE = True
                        End If

                        If recalcularCE = True Then

                            ' Looks up the worker's extra-data row in the global table. Single
                            ' quotes in the key are doubled so the DataTable filter expression
                            ' stays valid.
                            Dim lReads() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "'")
                            Dim _compensacionEjecutiva As Boolean = False

                            If lReads.Length > 0 Then
                                ' Only the first matching row is used. A missing row or a DBNull
                                ' flag means no executive compensation, so Total stays zero.
                                _compensacionEjecutiva = IIf(Not IsDBNull(lReads(0)("COMP_EJECUTIVA")), lReads(0)("COMP_EJECUTIVA"), False)
                            End If

                            If _compensacionEjecutiva Then
                                ' Exclusion uses a plain substring search of the trimmed
                                ' department key inside the parameter string, so a key that
                                ' appears inside a longer key also matches. The same applies to
                                ' the position check below.
                                If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim()) <> 0 Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim()) <> 0 Then
                                    Exit Function
                                End If
                                dblDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                dblINASIST = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                dblCLINICA = .Item("DAUS").Total
                                ' Qualifying days are valid days plus vacation, DIASC and DPEND
                                ' days, minus DAUS days, plus DIASO days. Negative results are
                                ' floored at zero.
                                dblDias = .Item("DVIG").Total + dblINASIST - dblCLINICA
                                dblDias += .Item("DIASO").Total
                                If dblDias <= 0 Then dblDias = 0

                                ' The cap simplifies to base × 1.3 per day. For example, with a
                                ' base of 100 and 15 days the cap is 1950. A daily wage of 500
                                ' gives 975, under the cap, while a wage of 1200 gives 2340, which
                                ' is cut to 1950.
                                dblMax = dblMaxMes * 10 * 30 * 0.13 / 30 * dblDias
                                dblCOMP_EJE = mTRABAJADOR.SueldoDiario * 0.13 * dblDias
                                If dblCOMP_EJE > dblMax Then dblCOMP_EJE = dblMax

                                ' Cap2 keeps the computed amount alongside Total.
                                .Item("13").Cap2 = dblCOMP_EJE
                                .Item("13").Total = dblCOMP_EJE
                            End If
                        End If
                        ' Gravado comes from dblCOMP_EJE, which holds either the captured amount
                        ' or the computed one. It is zero when the automatic path finds no flag.
                        ' Unlike the other concepts here, 13 is not added to PGR1.
                        .Item("13").Exento = 0
                        .Item("13").Gravado = dblCOMP_EJE

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 13A uses the plain pattern: a captured Cap1 replaces Total, the amount is added to
    ''' PGR1, and it is fully taxed.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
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
    '-----------
    '14
    Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 14 checks for a nonzero Cap1 instead of the Capturado flag. A zero Cap1
                ' leaves any previous Total in place.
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
    '-----------
    '15
    Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts double-pay days at twice the daily wage. If the concept is captured
                ' with Cap1 zero, the day part is cleared; if it is not captured, Cap1 is still
                ' multiplied.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added as a fixed amount on top, for example 2 days at SueldoDiario 400
                ' plus Cap2 50 gives 1650. Concept 15 is fully taxed and not added to PGR1.
                .Item("15").Total += .Item("15").Cap2

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    '-----------
    '16
    Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured concept 16 is either Cap1 days at the daily wage or, with Cap1
                    ' zero, the amount in Cap2.
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' Concept 16 is treated as fully exempt and is not added to PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    '-----------
    '16A
    Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concepts 16A, 16B and 17B share one pattern: a captured Cap1 replaces Total,
                ' Cap2 is always added on top, the sum goes into PGR1, and the whole amount is
                ' taxed.
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                ' Cap2 is added even when the concept is not captured, so an uncaptured item
                ' accumulates Cap2 onto its previous Total.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1

                End If
                ' As in 16A, Cap2 is added whether or not Cap1 was captured.
                .Item("16B").Total += .Item("16B").Cap2

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0

                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1

                End If
                ' As in 16A, Cap2 is added whether or not Cap1 was captured.
                .Item("17B").Total += .Item("17B").Cap2

                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0

                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '17
    Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dblMax As Double
                    ' Concept 17 is recomputed on every call, captured or not. The exemption base
                    ' is the UMA when AplicaUma is "SI", otherwise the minimum wage.
                    dblMax = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Cap1 holds days paid double and Cap2 a fixed extra amount.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Half the total is exempt, capped at five base units below two days and ten
                    ' base units from two days on. For example, with SueldoDiario 300 and a base
                    ' of 100, one day gives 600 and 300 exempt, while three days give 1800 and 900
                    ' exempt against a cap of 1000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > dblMax * 5 Then
                            .Item("17").Exento = dblMax * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > dblMax * 10 Then
                            .Item("17").Exento = dblMax * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned rather than added, so it holds only this concept's exempt
                    ' amount. Concept 10C later reads this exempt value.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    '18
    Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim dblMax As Double
                    ' Concept 18 mirrors concept 17 exactly, with its own UMA flag, and writes its
                    ' exempt part into EX18.
                    dblMax = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > dblMax * 5 Then
                            .Item("18").Exento = dblMax * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > dblMax * 10 Then
                            .Item("18").Exento = dblMax * 10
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
    '-----------
    '19
    Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dblMax As Double
                    ' Concept 19 is processed only when a day count is present or the concept is
                    ' captured. A count in Cap2 takes priority over Cap1.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' Total is the Sunday count times the daily wage times the
                            ' PrimaDominical factor. The exempt limit is one daily base per
                            ' Sunday, selected by the Exento_UMA property rather than the
                            ' AplicaUma text.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            dblMax = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' For example, with a factor of 0.25, Cap2 2, SueldoDiario 400 and a
                            ' base of 100, Total is 200 and the limit is 200, so all of it is
                            ' exempt and EX19 is 200.
                            If .Item("19").Total > dblMax * .Item("19").Cap2 Then
                                .Item("EX19").Total = dblMax * .Item("19").Cap2
                                .Item("19").Exento = dblMax * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The Cap1 path, unlike the Cap2 path, applies exclusions. Worker
                            ' type, department and position keys are wrapped in commas, so they
                            ' match only when the parameter list holds the key between commas,
                            ' including at its start and end.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers whose rest day is Sunday are also excluded. Each exclusion
                            ' clears Capturado and leaves Total, Exento and EX19 as they were.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If
                            ' Same calculation and exemption split as the Cap2 path, using Cap1 as
                            ' the count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            dblMax = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > dblMax * .Item("19").Cap1 Then
                                .Item("EX19").Total = dblMax * .Item("19").Cap1
                                .Item("19").Exento = dblMax * .Item("19").Cap1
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
    '-----------
    '20
    Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured concept 20 pays Cap1 days at the daily wage and copies the day
                    ' count into DVAC.Cap1. With Cap1 zero, Cap2 is used as the amount.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ' When not captured, the vacation days already totalled in DVAC drive the
                    ' payment, and the day count is written back into 20.Cap1. So DVAC must be
                    ' computed before this routine.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' If neither branch applies, the previous Total is kept and still added to
                    ' PGR1. Concept 20 is fully taxed.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
