' Computes one worker's payroll earnings and writes them back into a concept collection keyed by
' concept codes. Each public p_ method reads its concept's captured inputs (Cap1, Cap2, sometimes
' Cap3 or the Capturado flag), sets Total, splits it into Exento and Gravado, and updates shared
' totals such as PGR1, EX10, EXEN, EX17, EX18 or EX19. Those updates use +=, so processing a
' concept twice adds it twice. Exempt caps are built from gPARAMS02's daily UMA or minimum-wage
' value, chosen per concept. Two private helpers return five-slot arrays that split rest-day and
' holiday pay against a running exempt total. The p_ methods never assign their return value, and
' every method shows errors in a message box instead of raising them.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_BASEDATOS
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

#Region "FORMULAS PARA DETERMINAR LAS PERCEPCIONES "

    ' Descansos y dias festivos
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        ' Slot 0 is the full double pay, 1 the exempt part for this call, 2 the taxed part, and 3
        ' the exempt amount accumulated so far including this call; slot 4 is never written. If
        ' Dias is zero or negative, the all-zero array is returned. If an exception occurs, the
        ' function returns Nothing after the message.
        Dim Monto(4) As Double
        Dim EX As Double
        Dim mTRB As CLS_TRABAJADORc

        Try

            mTRB = mTRABAJADOR

            If Dias > 0 Then

                ' The exempt cap is five daily rates per exempt unit, using UMA or the minimum
                ' wage as ExentoUMA selects; for example, rate 100 and nExentos 2 give EX 1000.
                EX = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                ' Rest-day work pays double: SueldoDiario 200 for 1.5 days gives 600.
                Monto(0) = mTRB.SueldoDiario * 2 * Dias

                ' At or below the minimum wage the whole amount is exempt, so slot 2 stays zero.
                If mTRB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Monto(1) = Monto(0)
                    Monto(3) = Monto(0)

                Else

                    ' Above the minimum wage, half the pay is exempt up to EX and the rest is
                    ' taxed. With EX 500, pay 400 splits 200 and 200, while pay 1200 splits 500
                    ' exempt and 700 taxed.
                    If Monto(0) / 2 <= EX Then

                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                        Monto(3) = Monto(0) / 2

                    Else
                        Monto(1) = EX
                        Monto(2) = Monto(0) - EX
                        Monto(3) = EX
                    End If
                End If

                ' Applies the cap across earlier calls, with AcumEx as the exempt amount already
                ' granted. With AcumEx 400, this call's exempt 200 and EX 500, slot 1 drops to the
                ' remaining 100 and slot 3 becomes 500. Once AcumEx has reached EX, slot 1 is
                ' floored at zero.
                If AcumEx + Monto(3) > EX Then
                    Monto(1) = EX - AcumEx
                    If Monto(1) < 0 Then
                        Monto(1) = 0
                    End If
                    Monto(3) = EX
                Else
                    ' Still under the cap, so the running total grows by this call's exempt part.
                    Monto(3) = AcumEx + Monto(3)
                End If

            End If

            SUB_DESCANSO_ = Monto

        Catch exc As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & exc.Message)
        End Try

    End Function

    ' Descansos y dias festivos
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        ' Uses the same five-slot layout and capping rules as SUB_DESCANSO_, but derives nExentos
        ' from Dias instead of using the value passed in.
        Dim Monto(4) As Double
        Dim EX As Double
        Dim mTRB As CLS_TRABAJADORc
        Dim Aux As Double

        Try

            mTRB = mTRABAJADOR

            If Dias > 0 Then

                Aux = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds Dias up to a whole count, so 2.5 days give 3 exempt units and 2 days give
                ' 2; the nExentos argument is overwritten.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                EX = Aux * 5 * nExentos

                Monto(0) = mTRB.SueldoDiario * 2 * Dias

                If mTRB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Monto(1) = Monto(0)
                    Monto(3) = Monto(0)
                Else

                    If Monto(0) / 2 <= EX Then

                        Monto(1) = Monto(0) / 2
                        Monto(2) = Monto(0) / 2
                        Monto(3) = Monto(0) / 2

                    Else
                        Monto(1) = EX
                        Monto(2) = Monto(0) - EX
                        Monto(3) = EX
                    End If
                End If

                If AcumEx + Monto(3) > EX Then
                    Monto(1) = EX - AcumEx
                    If Monto(1) < 0 Then
                        Monto(1) = 0
                    End If
                    Monto(3) = EX
                Else
                    Monto(3) = AcumEx + Monto(3)
                End If

            End If

            SUB_FESTIVO_ = Monto

        Catch exc As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & exc.Message)
        End Try

    End Function

    '7.- HORAS EXTRAS DOBLES
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        With mCONCEPTOS
            Try

                ' When captured, Cap1 is taken as the amount itself; otherwise the Total already
                ' stored on the concept is kept.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' PGR1 accumulates with +=, so each call adds this concept's Total again.
                .Item("PGR1").Total += .Item("10A").Total

                ' No exemption applies, so the whole Total is taxed.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            Catch ex As Exception
                MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            End Try
        End With

    End Function

    ' 9. HORAS EXTRAS FIJAS
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim Exento As Double
        Dim GRAVADO_UMA As Double
        Dim ValorUMA As Double

        With mCONCEPTOS
            Try

                ' Only a captured concept is recalculated. Cap1 is multiplied by double
                ' SueldoDiario / 7; for example, Cap1 7 with SueldoDiario 280 gives 7 × 40 × 2 =
                ' 560.
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    ValorUMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The exempt cap is five daily rates, using UMA when AplicaUma is "SI" and the
                    ' minimum wage otherwise.
                    GRAVADO_UMA = ValorUMA * 5

                    If .Item("10C").Total <> 0 Then
                        ' At or below the minimum wage everything is exempt, and the combined-cap
                        ' check below is skipped.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Otherwise half is exempt up to the cap: with a cap of 500, Total 560
                            ' gives 280 and 280, and Total 1200 gives 500 exempt and 700 taxed.
                            If .Item("10C").Total / 2 <= GRAVADO_UMA Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = GRAVADO_UMA
                                .Item("10C").Gravado = .Item("10C").Total - GRAVADO_UMA
                            End If

                            ' Concepts 10, 17 and 18 share this cap, so their Exento must already
                            ' be computed for the period. If together they exceed the cap,
                            ' GRAVADO_UMA − EX10_17 is negative and Math.Max makes 10C's exempt
                            ' part zero, leaving all of Total taxed.
                            Dim EX10_17 As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If EX10_17 > GRAVADO_UMA Then
                                .Item("10C").Exento = Math.Max(0, GRAVADO_UMA - EX10_17)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If

                        ' Only the exempt part is added to EX10 and EXEN; nothing from 10C goes to
                        ' PGR1.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
            End Try

        End With

    End Function

    ' 11. COMPENSACION AGUINALDO
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        With mCONCEPTOS
            Try

                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            Catch ex As Exception
                MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 12. COMPENSACION EJECUTIVA
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mTot As Double
        Dim DiasP As Double
        Dim GRAVADO_UMA As Double
        Dim Importe3SM As Double
        Dim Salario3SM As Double
        Dim nExentos As Boolean

        Dim DiasLM As Double
        Dim DiasTr As Double
        Dim DiasTr5 As Double
        Dim DiasTrDescanso As Double

        nExentos = False

        Try

            With mPERIODO
                DiasP = .Dias
            End With

            With mTRABAJADOR

                ' GRAVADO_UMA here is thirty days of ten daily rates, e.g. 100 × 10 × 30 = 30000;
                ' further down it is turned into a per-day cap.
                GRAVADO_UMA = CDbl(IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 10 * 30

                ' Total is cleared first, so any early exit below leaves the concept at zero.
                mCONCEPTOS.Item("13").Total = 0

                ' Only workers of companies "001" to "005" are processed; for others Total stays
                ' zero and Exento and Gravado are left as they were.
                If (.ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or
                    .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or
                    .ClaveCompania.Trim = "005") Then

                    ' A non-zero captured Cap1 is used as the amount. A captured zero with Cap3 =
                    ' 1, or no capture at all, requests the automatic calculation. Any other
                    ' captured zero pays nothing.
                    If mCONCEPTOS.Item("13").Capturado Then
                        If Not mCONCEPTOS.Item("13").Cap1 = 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            mTot = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                nExentos = True
                            Else
                                mTot = (0)
                                mCONCEPTOS.Item("13").Total = mTot
                            End If
                        End If
                    Else
                        nExentos = True
                    End If

                    If nExentos Then

                        ' Apostrophes in the worker key are doubled so the DataTable.Select filter
                        ' literal stays well formed.
                        Dim DatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        ' Pays only if an extra-data row exists and its COMP_EJECUTIVA is true. A
                        ' missing row or DBNull counts as False, leaving mTot at zero.
                        Dim Paga_CompEjecutiva As Boolean = If(DatosExtras.Length > 0, CBool(IIf(Not IsDBNull(DatosExtras(0)("COMP_EJECUTIVA")), DatosExtras(0)("COMP_EJECUTIVA"), False)), False)

                        If Paga_CompEjecutiva Then

                            ' Spaces are stripped from the parameter list, and both the list and
                            ' the key are wrapped in commas, so only a whole entry matches: key
                            ' "12" is found in "10, 12" but not in "120". A match exits before
                            ' Exento and Gravado are set.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            DiasTr5 = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total

                            DiasTr = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total

                            DiasLM = mCONCEPTOS.Item("DAUS").Total   ' Dias de Ausencia LM
                            ' Paid days are DVIG + DVAC + DIASC + DPEND − DAUS, plus DIASO on the
                            ' next step, clamped at zero; e.g. 15 + 0 + 0 + 0 − 2 + 0 = 13.
                            DiasTrDescanso = mCONCEPTOS.Item("DVIG").Total + DiasTr - DiasLM
                            ' dias laborados en el Sistema

                            DiasTrDescanso = DiasTrDescanso + mCONCEPTOS.Item("DIASO").Total

                            If DiasTrDescanso <= 0 Then DiasTrDescanso = 0

                            ' Pay is 13 % of SueldoDiario per day, capped at 13 % of ten daily
                            ' rates per day. With rate 100, SueldoDiario 1500 and 13 days, 195 ×
                            ' 13 = 2535 is compared with 130 × 13 = 1690, so 1690 is paid.
                            Importe3SM = (GRAVADO_UMA * 0.13) / 30 * DiasTrDescanso
                            Salario3SM = (mTRABAJADOR.SueldoDiario * 0.13)
                            mTot = Salario3SM * DiasTrDescanso
                            If mTot > Importe3SM Then
                                mTot = Importe3SM
                            End If

                            ' Cap2 keeps a copy of the computed amount alongside Total.
                            mCONCEPTOS.Item("13").Cap2 = mTot
                            mCONCEPTOS.Item("13").Total = mTot

                        End If
                    End If

                    ' The concept is fully taxed; Gravado takes mTot, which is zero on every path
                    ' that did not set it.
                    mCONCEPTOS.Item("13").Exento = 0
                    mCONCEPTOS.Item("13").Gravado = mTot

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ' 13. COMPENSACION EJECUTIVA 2
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        With mCONCEPTOS
            Try

                ' Same flat pattern as 10A: a captured Cap1 becomes the amount, which is added to
                ' PGR1 and fully taxed.
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            Catch ex As Exception
                MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 14. COMPENSACION RENTA
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        With mCONCEPTOS
            Try

                ' Here a non-zero Cap1 decides the amount instead of the Capturado flag; a zero
                ' Cap1 keeps the existing Total.
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            Catch ex As Exception
                MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 15. TURNOS DOBLES
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        With mCONCEPTOS
            Try

                ' Cap1 is a count paid at double SueldoDiario, e.g. 2 × 300 × 2 = 1200. A captured
                ' zero clears Total, and without capture the same formula runs on whatever Cap1
                ' holds.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is added on top as a direct amount, whether or not the concept was
                ' captured.
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            Catch ex As Exception
                MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
            End Try
        End With

    End Function

    ' 16. Devolucion del Fonacot
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mTrab As CLS_TRABAJADORc
        Dim mConc As CLS_COLLECTION_CONCEPTOS

        With mTRABAJADOR
            Try

                mTrab = mTRABAJADOR
                mConc = mCONCEPTOS

                ' A captured Cap1 is a count of days at SueldoDiario, and a captured zero takes
                ' Cap2 as the amount; without capture the stored Total is kept.
                If mConc.Item("16").Capturado Then
                    If mConc.Item("16").Cap1 <> 0 Then
                        mConc.Item("16").Total = mConc.Item("16").Cap1 * mTrab.SueldoDiario
                    Else
                        mConc.Item("16").Total = mConc.Item("16").Cap2
                    End If
                End If

                ' The whole amount is exempt, and nothing is added to PGR1 or to the exempt
                ' totals.
                mConc.Item("16").Exento = mConc.Item("16").Total
                mConc.Item("16").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 18   COMPENSACION GRATIFICACION POR ANTIGÜEDAD
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        With mCONCEPTOS
            Try

                ' A captured Cap1 replaces Total. Cap2 is then added even when the concept is not
                ' captured, so an uncaptured concept keeps its previous Total plus Cap2.
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                .Item("16A").Total += .Item("16A").Cap2

                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            Catch ex As Exception
                MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 19   COMPENSACION PRIMA RIESGOS
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try

                ' Same Cap1-plus-Cap2 pattern as 16A: the sum goes to PGR1 and is fully taxed.
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If

                .Item("16B").Total += .Item("16B").Cap2

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            Catch ex As Exception
                MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
            End Try


        End With

    End Function

    ' 17B  FESTIVO SINDICAL
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        With mCONCEPTOS
            Try

                ' Same Cap1-plus-Cap2 pattern as 16A: the sum goes to PGR1 and is fully taxed.
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2

                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            Catch ex As Exception
                MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 20. FESTIVO TRABAJADO
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Exento_UMA As Double

        Dim mTrab As CLS_TRABAJADORc
        Dim mConc As CLS_COLLECTION_CONCEPTOS

        With mCONCEPTOS
            Try

                mTrab = mTRABAJADOR
                mConc = mCONCEPTOS
                ' The daily rate for the cap is UMA when AplicaUma is "SI" and the minimum wage
                ' otherwise.
                Exento_UMA = IIf(mConc.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Total is always rebuilt as double pay for Cap1 days plus Cap2 as a direct
                ' amount, e.g. 1 × 300 × 2 + 0 = 600.
                mConc.Item("17").Total = mConc.Item("17").Cap1 * mTrab.SueldoDiario * 2 + mConc.Item("17").Cap2
                .Item("PGR1").Total += mConc.Item("17").Total

                ' Exento is reset before the cap logic; the result is later assigned, not added,
                ' to EX17.
                mConc.Item("17").Exento = 0
                '------------------------------------------------------------------
                If mConc.Item("17").Cap1 < 2 Then  ' 05/04/2012

                    ' With Cap1 below two, the exempt part is half of Total capped at five daily
                    ' rates; from two up, the cap is ten rates. With rate 100, Total 600 gives 300
                    ' exempt, and Total 1400 gives 500 when Cap1 is 1 or 700 when Cap1 is 2.
                    If mConc.Item("17").Total / 2 > Exento_UMA * 5 Then  '35
                        mConc.Item("17").Exento = Exento_UMA * 5
                    Else
                        mConc.Item("17").Exento = mConc.Item("17").Total / 2
                    End If

                Else

                    If mConc.Item("17").Total / 2 > Exento_UMA * 10 Then  '35
                        mConc.Item("17").Exento = Exento_UMA * 10
                    Else
                        mConc.Item("17").Exento = mConc.Item("17").Total / 2
                    End If

                End If
                '------------------------------------------------------------------

                .Item("EX17").Total = mConc.Item("17").Exento
                mConc.Item("17").Gravado = mConc.Item("17").Total - mConc.Item("17").Exento

            Catch ex As Exception
                MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
            End Try
        End With
    End Function

    ' 21. DESCANSO TRABAJADO
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Exento_UMA As Double

        Dim mTrab As CLS_TRABAJADORc
        Dim mConc As CLS_COLLECTION_CONCEPTOS

        With mCONCEPTOS
            Try

                mTrab = mTRABAJADOR
                mConc = mCONCEPTOS

                ' Mirrors p_17 for concept 18: double pay for Cap1 days plus Cap2, half exempt
                ' capped at five or ten daily rates by the Cap1 < 2 test, and EX18 assigned the
                ' exempt part.
                Exento_UMA = IIf(mConc.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mConc.Item("18").Total = mConc.Item("18").Cap1 * mTrab.SueldoDiario * 2 + mConc.Item("18").Cap2

                .Item("PGR1").Total += mConc.Item("18").Total

                mConc.Item("18").Exento = 0
                '------------------------------------------------------------------
                If mConc.Item("18").Cap1 < 2 Then  ' 05/04/2012

                    If mConc.Item("18").Total / 2 > Exento_UMA * 5 Then  '35
                        mConc.Item("18").Exento = Exento_UMA * 5
                    Else
                        mConc.Item("18").Exento = mConc.Item("18").Total / 2
                    End If

                Else

                    If mConc.Item("18").Total / 2 > Exento_UMA * 10 Then  '35
                        mConc.Item("18").Exento = Exento_UMA * 10
                    Else
                        mConc.Item("18").Exento = mConc.Item("18").Total / 2
                    End If

                End If
                '------------------------------------------------------------------

                .Item("EX18").Total = mConc.Item("18").Exento
                mConc.Item("18").Gravado = mConc.Item("18").Total - mConc.Item("18").Exento

            Catch ex As Exception
                MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
            End Try
        End With

    End Function

    ' 22. PRIMA DOMINICAL
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Exento_UMA As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim mConc As CLS_COLLECTION_CONCEPTOS

        With mCONCEPTOS
            Try

                mTrab = mTRABAJADOR
                mConc = mCONCEPTOS

                ' Runs only when Cap1 or Cap2 is non-zero or the concept is captured; otherwise
                ' concept 19 and EX19 are left unchanged.
                If mConc.Item("19").Cap1 <> 0 Or mConc.Item("19").Cap2 <> 0 Or mConc.Item("19").Capturado Then

                    ' A non-zero Cap2 takes precedence and skips the exclusion checks below; Total
                    ' is Cap2 × SueldoDiario × the PrimaDominical parameter.
                    If mConc.Item("19").Cap2 <> 0 Then
                        mConc.Item("19").Total = mConc.Item("19").Cap2 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical

                        ' The rate choice here uses the concept's Exento_UMA flag rather than
                        ' AplicaUma.
                        Exento_UMA = IIf(mConc.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The exempt amount is capped at one daily rate per unit of Cap2, and EX19
                        ' is set to the same exempt amount.
                        If mConc.Item("19").Total > Exento_UMA * mConc.Item("19").Cap2 Then
                            mConc.Item("EX19").Total = Exento_UMA * mConc.Item("19").Cap2
                            mConc.Item("19").Exento = Exento_UMA * mConc.Item("19").Cap2
                            mConc.Item("19").Gravado = mConc.Item("19").Total - mConc.Item("19").Exento
                        Else
                            mConc.Item("EX19").Total = mConc.Item("19").Total
                            mConc.Item("19").Exento = mConc.Item("19").Total
                            mConc.Item("19").Gravado = mConc.Item("19").Total - mConc.Item("19").Exento
                        End If


                    ElseIf mConc.Item("19").Cap1 <> 0 Then

                        ' Exclusion by worker type, department or position, or a Sunday rest day,
                        ' clears Capturado and exits with Total, Exento and Gravado as they were.
                        ' Each list is searched for the key enclosed in commas.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTrab.TipoTrabajador.Trim & ",") <> 0 Then
                            mConc.Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTrab.ClaveDepartamento.Trim & ",") <> 0 Then
                            mConc.Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTrab.ClavePuesto.Trim & ",") <> 0 Then
                            mConc.Item("19").Capturado = False
                            Exit Function
                        End If

                        If mTrab.Descanso1.Trim = "DOMINGO" Or mTrab.Descanso2.Trim = "DOMINGO" Then
                            mConc.Item("19").Capturado = False
                            Exit Function
                        End If

                        ' For example, Cap1 2, SueldoDiario 400 and a PrimaDominical of 0.25 give
                        ' 200; with rate 100 the cap is 200, so all 200 is exempt.
                        mConc.Item("19").Total = mConc.Item("19").Cap1 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical

                        Exento_UMA = IIf(mConc.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mConc.Item("19").Total > Exento_UMA * mConc.Item("19").Cap1 Then
                            mConc.Item("EX19").Total = Exento_UMA * mConc.Item("19").Cap1
                            mConc.Item("19").Exento = Exento_UMA * mConc.Item("19").Cap1
                            mConc.Item("19").Gravado = mConc.Item("19").Total - mConc.Item("19").Exento
                        Else
                            mConc.Item("EX19").Total = mConc.Item("19").Total
                            mConc.Item("19").Exento = mConc.Item("19").Total
                            mConc.Item("19").Gravado = mConc.Item("19").Total - mConc.Item("19").Exento
                        End If
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            End Try
        End With
    End Function


#End Region


End Class
