' Computes a worker's payroll amounts for concepts 10A through 19 and splits each into an exempt
' part (Exento) and a taxable part (Gravado). Each p_ function reads the capture fields
' (Capturado, Cap1, Cap2, Cap3) of its concept from mCONCEPTOS and writes Total, Exento and
' Gravado back into that same collection. Several also feed the shared accumulator concepts
' "PGR1", "EX10" and "EXEN" with += or set "EX17", "EX18" and "EX19" with =. Exemption ceilings
' come from the global gPARAMS02, which supplies UMA_Diario or SalarioMinimoDf depending on each
' concept's flag. p_10C reads the Exento of "10", "17" and "18", so its result depends on what
' those concepts hold when it runs.
Option Strict Off
Option Explicit On
Imports MINETRA.ESPIRIT.CORE
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array: (0) total pay of SueldoDiario*2*Dias, (1) exempt amount for this
    ''' call, (2) taxable amount, (3) running exempt after adding AcumEx, and (4), which is never
    ''' written. The nExentos argument is a multiplier for the ceiling, not an amount. Example: with
    ''' a base of 100 and nExentos 1 the ceiling is 500; SueldoDiario 500 and Dias 1 give a total of
    ''' 1000, and half of it (500) is within the ceiling, so slots 1 to 3 are 500. If AcumEx were
    ''' 200, then 200+500 exceeds 500, so slot 1 drops to 300 and slot 3 is capped at 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal Dias As Double,
            ByVal MontoAnterior As Double,
            ByVal nExentos As Double,
            ByVal AcumEx As Double,
            ByVal ExentoUMA As Boolean) As Double()

        '//DESCANSO TRABAJADO
        Dim DESCANSOS(4) As Double
        ' When Dias is 0 or negative, every slot stays 0.
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    ' nExentos is ByVal, so reusing it as the ceiling amount does not change the
                    ' caller's value.
                    nExentos = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                    DESCANSOS(0) = .SueldoDiario * 2 * (Dias)
                    ' This test always uses SalarioMinimoDf, even when ExentoUMA chose UMA_Diario
                    ' for the ceiling. When it holds, the whole total counts as exempt and slot 2
                    ' stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        DESCANSOS(1) = DESCANSOS(0)
                        DESCANSOS(3) = DESCANSOS(0)
                    ElseIf DESCANSOS(0) / 2 <= nExentos Then
                        DESCANSOS(1) = DESCANSOS(0) / 2
                        DESCANSOS(2) = DESCANSOS(0) / 2
                        DESCANSOS(3) = DESCANSOS(0) / 2
                    Else
                        DESCANSOS(1) = nExentos
                        DESCANSOS(2) = DESCANSOS(0) - nExentos
                        DESCANSOS(3) = nExentos
                    End If
                    ' Keeps the accumulated exemption at or below the ceiling. Slot 1 is cut to
                    ' whatever room AcumEx leaves and floored at 0.
                    If AcumEx + DESCANSOS(3) > nExentos Then
                        DESCANSOS(1) = nExentos - AcumEx
                        If DESCANSOS(1) < 0 Then DESCANSOS(1) = 0
                        DESCANSOS(3) = nExentos
                    Else
                        DESCANSOS(3) = AcumEx + DESCANSOS(3)
                    End If
                End If
            End With
            Return DESCANSOS
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same split and capping as SUB_DESCANSO_, but it ignores the incoming nExentos.
    ''' The ceiling multiplier is instead derived from Dias rounded up to whole days.
    ''' </summary>
    Private Function SUB_FESTIVO_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal Dias As Double,
            ByVal MontoAnterior As Double,
            ByVal nExentos As Double,
            ByVal AcumEx As Double,
            ByVal ExentoUMA As Boolean) As Double()

        '//iff FESTIVO TRABAJADO
        Dim FestdTrabajados(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then

                    Dim UMA_SMDF As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Rounds Dias up to the next whole number. For example, 2.5 becomes 3 and 2
                    ' stays 2. Under Option Strict Off, the Double converts implicitly to Decimal
                    ' for Truncate.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    ' For example, a base of 100 and 3 rounded days give a ceiling of 100*5*3 =
                    ' 1500.
                    nExentos = UMA_SMDF * 5 * nExentos

                    FestdTrabajados(0) = .SueldoDiario * 2 * (Dias)

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        FestdTrabajados(1) = FestdTrabajados(0)
                        FestdTrabajados(3) = FestdTrabajados(0)
                    ElseIf FestdTrabajados(0) / 2 <= nExentos Then
                        FestdTrabajados(1) = FestdTrabajados(0) / 2
                        FestdTrabajados(2) = FestdTrabajados(0) / 2
                        FestdTrabajados(3) = FestdTrabajados(0) / 2
                    Else
                        FestdTrabajados(1) = nExentos
                        FestdTrabajados(2) = FestdTrabajados(0) - nExentos
                        FestdTrabajados(3) = nExentos
                    End If
                    If AcumEx + FestdTrabajados(3) > nExentos Then
                        FestdTrabajados(1) = nExentos - AcumEx
                        If FestdTrabajados(1) < 0 Then FestdTrabajados(1) = 0
                        FestdTrabajados(3) = nExentos
                    Else
                        FestdTrabajados(3) = AcumEx + FestdTrabajados(3)
                    End If
                End If
            End With
            Return FestdTrabajados
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Callers get nothing back, because results live only in mCONCEPTOS. A captured entry replaces
    ''' Total with Cap1; otherwise the existing Total is kept. The whole amount is added to "PGR1"
    ''' and is fully taxable.
    ''' </summary>
    Function p_10A_HorasDobles(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1

                ' This is +=, so each call adds this concept's Total to "PGR1" again.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only captured entries are processed; otherwise Total, Exento and Gravado are left untouched.
    ''' Cap1 is converted to pay at double the hourly rate taken as SueldoDiario/7. For example,
    ''' Cap1 3.5 with SueldoDiario 700 gives 3.5*100*2 = 700. Unlike 10A, this concept is not added
    ''' to "PGR1".
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' Unlike SUB_DESCANSO_, both the low-wage test and the ceiling below use the
                    ' base chosen by AplicaUma.
                    Dim UMA_SMDF As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim UMA_SMDF5 As Double = UMA_SMDF * 5
                    If .Item("10C").Total <> 0 Then
                        ' A worker earning at or below the base gets the whole amount exempt, and
                        ' the combined check with 10/17/18 is skipped.
                        If mTRABAJADOR.SueldoDiario <= UMA_SMDF Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half the total is exempt up to five times the base. For example,
                            ' with a base of 100, a total of 800 gives 400 exempt and 400 taxable,
                            ' while a total of 1400 gives 500 exempt and 900 taxable.
                            If .Item("10C").Total / 2 <= UMA_SMDF5 Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = UMA_SMDF5
                                .Item("10C").Gravado = .Item("10C").Total - UMA_SMDF5
                            End If

                            ' Adds the exemptions already recorded on concepts 10, 17 and 18;
                            ' 10C's own exemption is not part of the sum.
                            Dim TOTAL_10_17_18 As Double
                            TOTAL_10_17_18 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' This branch runs only when the sum is above UMA_SMDF5, so UMA_SMDF5
                            ' - TOTAL_10_17_18 is negative and Math.Max yields 0. In that case all
                            ' of 10C becomes taxable.
                            If TOTAL_10_17_18 > UMA_SMDF5 Then
                                .Item("10C").Exento = Math.Max(UMA_SMDF5 - TOTAL_10_17_18, 0)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' Both accumulators grow with +=, so calling this again for the same
                        ' worker adds the exemption a second time.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture pattern as 10A: Cap1 when captured, otherwise the existing Total. The amount is
    ''' added to "PGR1" and taxed in full.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first, and the rest runs only for the five listed ClaveCompania values,
    ''' compared after Trim. A nonzero captured Cap1 is taken as the amount. Cap1 0 with Cap3 1, or
    ''' no capture at all, triggers the computed amount. Any other captured case leaves 0. For other
    ''' companies Total stays 0 and Exento and Gravado are not touched.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim MontoE13, SalarioDis, DiasTrab, DiasVac, MontoE As Double
        Dim ImporteAnual As Double
        Dim DiasTrabajados As Double = 0
        Dim DiasAusentismos As Double = 0
        Dim CalculaLORRITOR As Boolean = False
        Try
            With mTRABAJADOR
                SalarioDis = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                DiasTrab = mPERIODO.Dias
                MontoE13 = 0
                mCONCEPTOS.Item("13").Total = MontoE13
                If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or .ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            MontoE13 = mCONCEPTOS.Item("13").Total
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                            CalculaLORRITOR = True
                        Else
                            MontoE13 = 0
                            mCONCEPTOS.Item("13").Total = MontoE13
                        End If
                    Else
                        CalculaLORRITOR = True
                    End If

                    If (CalculaLORRITOR) Then
                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter literal stays well formed.
                        Dim drs() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim.Replace("'", "''") & "'")
                        Dim COMP_EJECUTIVA As Boolean = False
                        ' With no matching row, or a DBNull column, the flag stays False and
                        ' nothing is computed. A non-null value is converted implicitly to Boolean
                        ' under Option Strict Off.
                        If drs.Length > 0 Then COMP_EJECUTIVA = IIf(Not IsDBNull(drs(0)("COMP_EJECUTIVA")), drs(0)("COMP_EJECUTIVA"), False)
                        If COMP_EJECUTIVA Then
                            ' Leaving here also skips the Exento and Gravado assignment at the
                            ' end, so those keep their previous values while Total stays 0.
                            If InStr(gPARAMS02.NoPagaFondoDepto, .ClaveDepartamento.Trim) Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, .ClavePuesto.Trim) Then Exit Function

                            DiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            DiasVac = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                            DiasAusentismos = mCONCEPTOS.Item("DAUS").Total

                            ' Counted days are DVIG plus (DVAC + DIASC + DPEND) minus DAUS, plus
                            ' DIASO. The sum assigned just above is replaced by this one.
                            DiasTrabajados = mCONCEPTOS.Item("DVIG").Total + DiasVac - DiasAusentismos
                            DiasTrabajados += mCONCEPTOS.Item("DIASO").Total

                            If DiasTrabajados <= 0 Then DiasTrabajados = 0

                            ' The arithmetic reduces to SalarioDis*1.3*days. For example,
                            ' SalarioDis 100 and 15 days give a cap of 1950.
                            ImporteAnual = SalarioDis * 10 * 30 * 0.13 / 30 * DiasTrabajados
                            '//CALCULO
                            MontoE13 = mTRABAJADOR.SueldoDiario * 0.13 * (DiasTrabajados)
                            ' Continuing the example, SueldoDiario 1200 gives 1200*0.13*15 = 2340,
                            ' which is above 1950, so 1950 is paid.
                            If MontoE13 > ImporteAnual Then MontoE13 = ImporteAnual

                            ' Cap2 keeps the computed amount alongside Total.
                            mCONCEPTOS.Item("13").Cap2 = MontoE13
                            mCONCEPTOS.Item("13").Total = MontoE13
                        End If
                    End If

                    ' The whole amount is taxable. MontoE13 equals Total in every branch that
                    ' reaches here.
                    mCONCEPTOS.Item("13").Exento = 0
                    mCONCEPTOS.Item("13").Gravado = MontoE13
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same capture pattern as 10A: Cap1 when captured, otherwise the existing Total. The amount is
    ''' added to "PGR1" and taxed in full.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Function p_14_COMPENSACION_RENTA_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The trigger here is a nonzero Cap1, not the Capturado flag. A zero Cap1 keeps
                ' whatever Total already holds.
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In both branches the result equals Cap1 days at double SueldoDiario, since a zero Cap1 gives
    ''' 0 either way. For example, Cap1 2 with SueldoDiario 400 gives 1600.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is an extra amount added on top of the day-based pay before it goes to
                ' "PGR1".
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 as a count of days at SueldoDiario, or Cap2 as a direct amount
    ''' when Cap1 is 0. An uncaptured entry keeps its existing Total. The result is fully exempt and
    ''' is not added to "PGR1".
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If


                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry sets Total to Cap1. Cap2 is then always added, so an uncaptured entry gets
    ''' Cap2 on top of whatever Total already held. The amount goes to "PGR1" and is taxed in full.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1

                .Item("16A").Total += .Item("16A").Cap2

                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as 16A. Cap1 replaces Total only when captured, Cap2 is always added, and the sum
    ''' goes to "PGR1" fully taxable.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1

                .Item("16B").Total += .Item("16B").Cap2

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as 16A. Cap1 replaces Total only when captured, Cap2 is always added, and the sum
    ''' goes to "PGR1" fully taxable.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1

                .Item("17B").Total += .Item("17B").Cap2

                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is recomputed on every call from Cap1 days at double SueldoDiario plus the extra
    ''' amount in Cap2.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA_SMDF As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0

                    ' Half the total is exempt, capped at five times the base when Cap1 is under 2
                    ' and ten times when it is 2 or more. For example, with a base of 100,
                    ' SueldoDiario 400, Cap1 3 and Cap2 0, the total is 2400 and half is 1200.
                    ' That exceeds the cap of 1000, so 1000 is exempt and 1400 taxable.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > UMA_SMDF * 5 Then
                            .Item("17").Exento = UMA_SMDF * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > UMA_SMDF * 10 Then
                            .Item("17").Exento = UMA_SMDF * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' "EX17" is overwritten with =, not accumulated, so it always reflects the
                    ' last call.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_17_FESTIVOTRABAJADO_ exactly, but for concept "18", and stores its exemption in
    ''' "EX18".
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA_SMDF As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > UMA_SMDF * 5 Then
                            .Item("18").Exento = UMA_SMDF * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > UMA_SMDF * 10 Then
                            .Item("18").Exento = UMA_SMDF * 10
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

    ''' <summary>
    ''' Cap2 takes precedence over Cap1 as the day count, and the Cap2 path skips every exclusion
    ''' check. Pay is days * SueldoDiario * gPARAMS02.PrimaDominical, and the exemption is capped at
    ''' base * days. For example, with a factor of 0.25, Cap1 2, SueldoDiario 500 and a base of 100,
    ''' the total is 250 and the cap is 200. That gives 200 exempt and 50 taxable. If Capturado is
    ''' set but both Cap1 and Cap2 are 0, nothing is computed.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(
           ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim Primadominical_Exento As Double
                            Primadominical_Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (Primadominical_Exento * .Item("19").Cap2) Then
                                ' "EX19" is set with =, so it holds only this call's exemption.
                                .Item("EX19").Total = Primadominical_Exento * .Item("19").Cap2
                                .Item("19").Exento = Primadominical_Exento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' The key is wrapped in commas so only whole list entries match. Each
                            ' list must therefore hold commas around every key, including the
                            ' first and last. On a match, Capturado is cleared and Total, Exento
                            ' and Gravado keep their prior values.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers with either rest day equal to "DOMINGO" are excluded the
                            ' same way as the lists above.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim Primadominical_Exento As Double
                            Primadominical_Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Exempt is the smaller of the total and base times Cap1 days, and the
                            ' rest is taxable.
                            If .Item("19").Total > (Primadominical_Exento * .Item("19").Cap1) Then
                                .Item("EX19").Total = Primadominical_Exento * .Item("19").Cap1
                                .Item("19").Exento = Primadominical_Exento * .Item("19").Cap1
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
