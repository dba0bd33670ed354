' Computes payroll earning concepts: overtime, compensation payments, worked holidays and rest
' days, and Sunday premium. Each method reads the captured inputs (Capturado, Cap1, Cap2, Cap3) of
' one concept in the shared collection and writes its Total, Exento and Gravado back. Most methods
' also add their Total into the PGR1 item, and several add exempt amounts into EX-prefixed items,
' so those results depend on what those items already hold. Exemption caps are multiples of a
' daily base from gPARAMS02, either the UMA or the minimum wage, chosen by a per-concept flag.
' Each method catches its own errors and only shows a message box, so the collection can be left
' partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits double pay for worked rest days into total, exempt and taxed amounts, and carries a
    ''' running exempt total capped at five daily bases per exempt day; mPERIODO and MontoAnterior
    ''' take no part in the result.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Slots are 0 total, 1 exempt, 2 taxed and 3 accumulated exempt after this call; slot
            ' 4 is never written, and every slot stays zero when Dias is not positive.
            Dim Aux(4) As Double
            If Dias > 0 Then
                Dim sm As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' With a base of 100 and nExentos of 1, the cap is 100 * 5 * 1 = 500.
                Dim ExDiasDePago As Double = sm * 5 * nExentos 'exencion topada
                Aux(0) = oTrabajador.SueldoDiario * 2 * Dias 'Total
                ' At or below the base, the whole amount is exempt and slot 2 keeps its zero.
                If oTrabajador.SueldoDiario <= sm Then
                    Aux(1) = Aux(0) 'exento
                    Aux(3) = Aux(0) ' exento
                Else
                    ' Half the pay is exempt up to the cap. With SueldoDiario 300 and Dias 2, the
                    ' total is 1200; half is 600, above a cap of 500, so exempt is 500 and taxed
                    ' is 700.
                    If Aux(0) / 2 <= ExDiasDePago Then                                 'exencion
                        Aux(1) = Aux(0) / 2
                        Aux(2) = Aux(0) / 2 'gravado
                        Aux(3) = Aux(0) / 2
                    Else
                        Aux(1) = ExDiasDePago 'exento
                        Aux(2) = Aux(0) - ExDiasDePago
                        Aux(3) = ExDiasDePago
                    End If
                End If
                ' Adds exempt amounts already used (AcumEx) to this one. With AcumEx 200 and 500
                ' here, 700 exceeds 500, so exempt becomes 500 - 200 = 300 and the accumulated
                ' exempt stops at the cap.
                If AcumEx + Aux(3) > ExDiasDePago Then
                    Aux(1) = ExDiasDePago - AcumEx
                    If Aux(1) < 0 Then Aux(1) = 0
                    Aux(3) = ExDiasDePago
                Else
                    ' Under the cap, the accumulated exempt simply grows by this call's exempt
                    ' amount.
                    Aux(3) = AcumEx + Aux(3)
                End If

            End If
            Return Aux
        Catch ex As Exception
            ' After the message the function falls through and returns Nothing instead of an
            ' array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_ for worked holidays, except that the number of exempt days comes
    ''' from Dias, and the nExentos argument is ignored.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Aux(4) As Double
            If Dias > 0 Then
                Dim sm As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole number of days: 2.5 gives 3, while exactly 2 stays 2.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                Dim ExDiasDePago As Double = sm * 5 * nExentos 'exencion topada
                Aux(0) = oTrabajador.SueldoDiario * 2 * Dias 'Total
                If oTrabajador.SueldoDiario <= sm Then
                    Aux(1) = Aux(0) 'exento
                    Aux(3) = Aux(0) ' exento
                Else
                    If Aux(0) / 2 <= ExDiasDePago Then                                 'exencion
                        Aux(1) = Aux(0) / 2
                        Aux(2) = Aux(0) / 2 'gravado
                        Aux(3) = Aux(0) / 2
                    Else
                        Aux(1) = ExDiasDePago 'exento
                        Aux(2) = Aux(0) - ExDiasDePago
                        Aux(3) = ExDiasDePago
                    End If
                End If
                ' Same cumulative cap as for rest days. The exempt amount shrinks to what is left
                ' under the cap and never drops below zero.
                If AcumEx + Aux(3) > ExDiasDePago Then
                    Aux(1) = ExDiasDePago - AcumEx
                    If Aux(1) < 0 Then Aux(1) = 0
                    Aux(3) = ExDiasDePago
                Else
                    Aux(3) = AcumEx + Aux(3)
                End If
            End If
            Return Aux
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 becomes the total. Either way the total is added to PGR1 and is fully
    ''' taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices captured overtime hours and exempts half of them, up to five daily bases, unless
    ''' exempt amounts from related concepts have already used up that cap.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("10C").Capturado Then
                    ' Cap1 counts hours at a seventh of the daily wage, doubled. With 3 hours and
                    ' SueldoDiario 700: 3 * 100 * 2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (oTrabajador.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' Unlike p_19, this concept uses the text flag AplicaUma = "SI" to choose the
                    ' UMA over the minimum wage.
                    Dim sm As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim TopeDiasHrExtra As Double = sm * 5
                    If .Item("10C").Total <> 0 Then
                        If oTrabajador.SueldoDiario <= sm Then

                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= TopeDiasHrExtra Then                                 'exencion
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = TopeDiasHrExtra
                                .Item("10C").Gravado = .Item("10C").Total - TopeDiasHrExtra
                            End If
                            ' Reads the Exento already stored on concepts 10, 17 and 18, so the
                            ' result depends on whether those ran before this call. Once their sum
                            ' passes the cap, all of 10C is taxed.
                            Dim Exd As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If Exd > TopeDiasHrExtra Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' Exempt amounts are added, not assigned, to EX10 and EXEN; this concept
                        ' never adds its Total to PGR1.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
        Exit Function
    End Function


    ''' <summary>
    ''' Captured Cap1 replaces the total; otherwise the Total already stored is kept. The total goes
    ''' into PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Computes the executive compensation only for workers whose company key is one of five listed
    ''' codes. The amount is either captured or derived from period day counts, capped by a multiple
    ''' of the daily base.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DtaVI As Double
        Dim DtaVA As Double = 0
        Dim DtaLI As Double = 0
        Dim Total As Double
        Dim Anual As Double
        Dim calcular As Boolean = False

        Try
            With mPERIODO


                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS

                    ' The daily base chosen here serves only to cap the computed amount.
                    Dim Tope As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Dias = mPERIODO.Dias
                    Total = 0

                    ' Clears the total first, so a worker outside the listed companies, or one who
                    ' leaves early, ends with a zero total.
                    .Item("13").Total = Total
                    ' For any other company key, Exento and Gravado are left exactly as they were.
                    If oTrabajador.ClaveCompania.Trim = "001" Or oTrabajador.ClaveCompania.Trim = "002" Or oTrabajador.ClaveCompania.Trim = "003" Or oTrabajador.ClaveCompania.Trim = "004" Or oTrabajador.ClaveCompania.Trim = "005" Then
                        ' A captured nonzero Cap1 wins. A zero Cap1 with Cap3 = 1 asks for
                        ' calculation, any other capture forces zero, and no capture at all
                        ' calculates.
                        If mCONCEPTOS.Item("13").Capturado Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                Total = mCONCEPTOS.Item("13").Total
                            ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then  '' ES MONTO
                                calcular = True
                            Else
                                Total = 0
                                mCONCEPTOS.Item("13").Total = Total

                            End If
                        Else
                            calcular = True
                        End If

                        If calcular Then
                            ' Doubles single quotes in the worker key so the DataTable.Select
                            ' filter expression stays well formed.
                            Dim mRowsDatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTrabajador.Clave.Trim.Replace("'", "''") & "'")
                            Dim CompMensual As Boolean = False

                            If mRowsDatosExtras.Length > 0 Then
                                ' Treats a DBNull COMP_EJECUTIVA as False; with no matching row,
                                ' nothing is calculated and Total stays 0.
                                CompMensual = IIf(Not IsDBNull(mRowsDatosExtras(0)("COMP_EJECUTIVA")), mRowsDatosExtras(0)("COMP_EJECUTIVA"), False)
                            End If
                            If CompMensual Then
                                ' A plain substring search in the exclusion strings; a match exits
                                ' before Exento and Gravado are set.
                                If InStr(gPARAMS02.NoPagaFondoDepto, oTrabajador.ClaveDepartamento.Trim) <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, oTrabajador.ClavePuesto.Trim) <> 0 Then Exit Function


                                DtaVI = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                DtaVA = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                DtaLI = .Item("DAUS").Total

                                ' Only this final assignment counts: DVIG + (DVAC + DIASC + DPEND)
                                ' - DAUS + DIASO, floored at zero.
                                DtaVI = .Item("DVIG").Total + DtaVA - DtaLI
                                DtaVI = DtaVI + .Item("DIASO").Total
                                If DtaVI <= 0 Then DtaVI = 0

                                ' Simplifies to Tope * 1.3 per day: with Tope 100 and 15 days, 100
                                ' * 10 * 30 * 0.13 / 30 * 15 = 1950.
                                Anual = Tope * 10 * 30 * 0.13 / 30 * DtaVI

                                ' With SueldoDiario 2000 and 15 days, this gives 3900, which the
                                ' next line caps at 1950.
                                Total = oTrabajador.SueldoDiario * 0.13 * DtaVI
                                If Total > Anual Then Total = Anual
                                ' Cap2 keeps the calculated amount beside the Total.
                                .Item("13").Cap2 = Total
                                .Item("13").Total = Total
                            End If
                        End If
                        ' The whole amount is taxed, whether captured or calculated.
                        .Item("13").Exento = 0
                        .Item("13").Gravado = Total

                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

        Exit Function
    End Function

    ''' <summary>
    ''' Captured Cap1 replaces the total; the total is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Decides by a nonzero Cap1 rather than the Capturado flag; a zero Cap1 keeps the stored
    ''' Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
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
    ''' Pays Cap1 double shifts at twice the daily wage, plus Cap2 as an extra amount.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' A capture with zero Cap1 gives zero from shifts. Without capture the same
                ' formula runs, so the two paths differ only in that zero case.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If
                ' Cap2 is added in both paths. With Cap1 1, SueldoDiario 500 and Cap2 50, the
                ' total is 1050.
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
    ''' Captured Cap1 counts days at the daily wage, and otherwise Cap2 is taken as the amount;
    ''' without capture the stored Total is kept. The full amount is exempt and is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then

                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * oTrabajador.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 replaces the total, and then Cap2 is added onto whatever Total holds, whether
    ''' it was captured or stored before.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Same pattern as 16A: Cap1 replaces the total when captured, Cap2 is added on top, and the
    ''' result is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Same pattern as 16A for this concept: Cap1 replaces the total when captured, Cap2 is added
    ''' on top, and the result goes into PGR1, fully taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Pays Cap1 worked holidays at double wage, plus Cap2, and exempts half the total up to a cap
    ''' that depends on the day count.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim sm As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Computed on every call, captured or not. With Cap1 1, SueldoDiario 800 and Cap2
                ' 0, the total is 1600.
                .Item("17").Total = .Item("17").Cap1 * oTrabajador.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total


                .Item("17").Exento = 0
                ' Under 2 days, the cap is five daily bases; from 2 on, it is ten. With a base of
                ' 100, the 1600 example caps its 800 half at 500, leaving 1100 taxed.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > sm * 5 Then
                        .Item("17").Exento = sm * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > sm * 10 Then
                        .Item("17").Exento = sm * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten rather than accumulated, and p_10C later reads this
                ' concept's Exento.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)

        End Try
        Exit Function

    End Function


    ''' <summary>
    ''' Same calculation as p_17 for worked rest days: double wage plus Cap2, with half exempt up to
    ''' five or ten daily bases.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                Dim sm As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = .Item("18").Cap1 * oTrabajador.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                ' With Cap1 2, SueldoDiario 800 and a base of 100, the total is 3200; half is
                ' 1600, capped at 1000 exempt, so 2200 is taxed.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > sm * 5 Then
                        .Item("18").Exento = sm * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > sm * 10 Then
                        .Item("18").Exento = sm * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                ' EX18 is assigned, not added to, and p_10C reads this concept's Exento.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
        Exit Function

    End Function

    ''' <summary>
    ''' Computes the Sunday premium from Cap2 when it is nonzero, and otherwise from Cap1 after
    ''' checking exclusion lists and the worker's rest days. The exempt part is one daily base per
    ''' Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Exento As Double

        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Any nonzero input or a capture enters; otherwise the concept is left untouched.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    'si es con monto
                    If .Item("19").Cap2 <> 0 Then
                        ' Cap2 takes precedence and skips every exclusion check. With Cap2 2,
                        ' SueldoDiario 400 and a premium factor of 0.25, the total is 200.
                        .Item("19").Total = .Item("19").Cap2 * (oTrabajador.SueldoDiario) * gPARAMS02.PrimaDominical

                        ' Unlike other concepts, the base here is chosen by the Boolean
                        ' Exento_UMA.
                        Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With a base of 100 and Cap2 2, the cap is 200. A total of 200 is not
                        ' above it, so the whole amount is exempt.
                        If .Item("19").Total > Exento * .Item("19").Cap2 Then
                            .Item("EX19").Total = Exento * .Item("19").Cap2
                            .Item("19").Exento = Exento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then
                        'SI ES CON DIAS TRABAJAR
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTrabajador.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTrabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTrabajador.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Workers with Sunday as either rest day get no premium, and the concept
                        ' is marked not captured.
                        If oTrabajador.Descanso1.Trim = "DOMINGO" Or oTrabajador.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        'PRIMADOMINICAL
                        .Item("19").Total = (.Item("19").Cap1 * (oTrabajador.SueldoDiario)) * gPARAMS02.PrimaDominical

                        ' In the Cap1 path the exempt cap is one daily base per counted Sunday,
                        ' and EX19 is overwritten with the exempt amount.
                        Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > Exento * .Item("19").Cap1 Then
                            .Item("EX19").Total = Exento * .Item("19").Cap1
                            .Item("19").Exento = Exento * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If

                End If

            End With
        Catch ex As Exception
            ' Errors only show a message, so values set before the failure stay in the collection.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try


    End Function

End Class
