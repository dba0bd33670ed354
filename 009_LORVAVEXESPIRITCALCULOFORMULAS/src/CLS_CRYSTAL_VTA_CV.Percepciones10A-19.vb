' Computes pay concepts held in a shared concepts collection, keyed by string codes, writing each
' concept's Total, Exento and Gravado back onto its own item. Each public p_ method reads that
' item's capture fields (Capturado, Cap1, Cap2, Cap3) and worker data. Several of them then add
' their Total into "PGR1", or their exempt part into "EX.." items. Call order matters: p_10C reads
' the Exento already stored on "10", "17" and "18". Exempt caps come from a gPARAMS02 daily value
' chosen by an AplicaUma or Exento_UMA flag. Errors are shown in a message box, not rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns a five-slot array: 0 is the gross (SueldoDiario × 2 × Dias), 1 the exempt part, 2
    ''' the taxed part, 3 the running exempt total after adding AcumEx. The cap is the chosen daily
    ''' value × 5 × nExentos. If Dias is 0 or less, every slot stays 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                               ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ExentoTma As Double
            ' Declaring (4) gives indexes 0 to 4; slot 4 is never assigned here, so it is always
            ' 0.
            Dim ResDescanso(4) As Double
            If Dias > 0 Then
                ' Example: daily value 100 and nExentos 2 give a cap of 100 × 5 × 2 = 1000.
                ExentoTma = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ExentoTma *= 5
                ExentoTma *= nExentos
                ' Double pay: SueldoDiario 300 and Dias 2 give a gross of 1200.
                ResDescanso(0) = TRABAJADOR.SueldoDiario * 2 * Dias


                ' The test uses SalarioMinimoDf even when ExentoUMA picked UMA_Diario for the cap.
                ' At or below it, the whole gross is exempt and slot 2 stays 0.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ResDescanso(1) = ResDescanso(0)
                    ResDescanso(3) = ResDescanso(0)

                Else
                    ' Half the gross is exempt while it fits the cap. Gross 1200 with cap 1000:
                    ' half is 600 ≤ 1000, so 600 is exempt and 600 taxed.
                    If ResDescanso(0) / 2 <= ExentoTma Then

                        ResDescanso(1) = ResDescanso(0) / 2
                        ResDescanso(2) = ResDescanso(0) / 2
                        ResDescanso(3) = ResDescanso(0) / 2

                    Else
                        ' Gross 3000 with cap 1000: 1000 is exempt and 3000 − 1000 = 2000 is
                        ' taxed, so the taxed part also takes the excess of the first half.
                        ResDescanso(1) = ExentoTma


                        ResDescanso(2) = ResDescanso(0) - ExentoTma
                        ResDescanso(3) = ExentoTma
                    End If


                End If

                ' This clamps against exemption already used. With AcumEx 700 and 600 here, 1300 >
                ' 1000, so the exempt part drops to 300 and the running total becomes 1000. If
                ' AcumEx already reaches the cap, the exempt part is 0. Slot 2 is not recomputed,
                ' so slots 1 and 2 may then sum to less than the gross.
                If AcumEx + ResDescanso(3) > ExentoTma Then
                    ResDescanso(1) = ExentoTma - AcumEx
                    If ResDescanso(1) < 0 Then ResDescanso(1) = 0
                    ResDescanso(3) = ExentoTma


                Else
                    ' Under the cap, the running total just grows: AcumEx 200 plus 600 gives 800.
                    ResDescanso(3) = AcumEx + ResDescanso(3)
                End If
            End If

            ' If an exception is caught, the function ends without a Return, so the caller
            ' receives Nothing.
            Return ResDescanso

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and clamp as SUB_DESCANSO_, except that the nExentos argument is ignored. It is
    ''' replaced by Dias rounded up to a whole number.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                            ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ExentoTma As Double
            Dim ResDescanso(4) As Double
            If Dias > 0 Then
                Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Any fractional part rounds up: Dias 2.5 gives 3, Dias 2 stays 2. So a cap of 5
                ' daily values applies per started day.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                ExentoTma = UMA * 5
                ExentoTma *= nExentos
                ResDescanso(0) = TRABAJADOR.SueldoDiario * 2 * Dias


                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ResDescanso(1) = ResDescanso(0)
                    ResDescanso(3) = ResDescanso(0)

                Else
                    If ResDescanso(0) / 2 <= ExentoTma Then

                        ResDescanso(1) = ResDescanso(0) / 2
                        ResDescanso(2) = ResDescanso(0) / 2
                        ResDescanso(3) = ResDescanso(0) / 2

                    Else
                        ResDescanso(1) = ExentoTma


                        ResDescanso(2) = ResDescanso(0) - ExentoTma
                        ResDescanso(3) = ExentoTma
                    End If


                End If

                If AcumEx + ResDescanso(3) > ExentoTma Then
                    ResDescanso(1) = ExentoTma - AcumEx
                    If ResDescanso(1) < 0 Then ResDescanso(1) = 0
                    ResDescanso(3) = ExentoTma


                Else
                    ResDescanso(3) = AcumEx + ResDescanso(3)
                End If

            End If

            Return ResDescanso
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total is kept. The amount is added to
    ''' PGR1 and is fully taxed. Each call adds to PGR1 again.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS


                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1

                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 × (SueldoDiario / 7) × 2. With Cap1 3 and SueldoDiario 700, that is 3 × 100 ×
    ''' 2 = 600. It is computed only when the concept is captured; otherwise Total, Exento and
    ''' Gravado are left untouched.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("10C").Capturado = True Then
                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2

                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    'el trabajador ganan mas del salario minimo
                    Dim ExentoUMA As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoHoras = ExentoUMA * 5
                    If .Item("10C").Total <> 0 Then
                        ' Unlike the private helpers, this compares the salary with the same daily
                        ' value that the cap uses. At or below it, the whole amount is exempt and
                        ' the accumulated check below is skipped.
                        If TRABAJADOR.SueldoDiario <= ExentoUMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Total 600 with daily value 100: the cap is 500, half is 300 ≤ 500,
                            ' so 300 is exempt and 300 taxed.
                            If .Item("10C").Total / 2 <= ExentoHoras Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = ExentoHoras
                                .Item("10C").Gravado = .Item("10C").Total - ExentoHoras
                            End If
                            ' This reads the exempt amounts already stored on items 10, 17 and 18,
                            ' so those must be computed first to count. If together they exceed
                            ' the cap, nothing of 10C is exempt. This is all-or-nothing, not a
                            ' partial clamp like the helpers.
                            Dim Acum As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If Acum > ExentoHoras Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' Both accumulators use +=, so they hold the sum over every concept that
                        ' adds to them.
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
    ''' Captured Cap1 becomes Total, otherwise the prior Total is kept. It adds to PGR1 and is
    ''' entirely taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado = True Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only for the five listed company keys. For any other key, Total is set to 0 and Exento
    ''' and Gravado are left as they were. A nonzero captured Cap1 is used as the amount. Cap1 of 0
    ''' with Cap3 = 1, or no capture at all, leads to the computed amount. A captured Cap1 of 0 with
    ''' another Cap3 gives 0. This item does not add to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasVigencia As Double
        Dim DiasAcumulados As Double
        Dim Aplica As Boolean
        Dim DiasCalculados As Double
        Dim ComLimpia As Double
        Dim SalMinimo As Double
        Dim ExentoCal As Double
        Dim DiasAusencia As Double
        Dim MontoCalculado As Double
        Dim DiasTotales As Double


        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                SalMinimo = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                DiasTotales = PERIODO.Dias

                ComLimpia = 0
                ' Total is reset first, so any path that never assigns it ends with 0.
                .Item("13").Total = ComLimpia
                Aplica = False
                If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or _
                   TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or _
                   TRABAJADOR.ClaveCompania.Trim = "005" Then
                    'CALCULO NORMAL

                    If mCONCEPTOS.Item("13").Capturado = True Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            ComLimpia = mCONCEPTOS.Item("13").Total
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                            Aplica = True
                        Else
                            ComLimpia = 0
                            mCONCEPTOS.Item("13").Total = ComLimpia
                        End If

                    Else
                        Aplica = True
                    End If

                    If Aplica = True Then
                        ' Single quotes in the key are doubled so they do not break the DataTable
                        ' filter expression; only the first matching row is read.
                        Dim DATOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim COMEJECUTIVA As Boolean = False
                        If DATOS.Length > 0 Then
                            ' A missing row or a DBNull flag counts as False. Total and Gravado
                            ' then end at 0.
                            COMEJECUTIVA = IIf(Not IsDBNull(DATOS(0).Item("COMP_EJECUTIVA")), DATOS(0).Item("COMP_EJECUTIVA"), False)
                        End If

                        If COMEJECUTIVA Then
                            ' The key is matched as a whole entry of the comma-separated list; an
                            ' empty key matches none. The jump lands after End Try, so Exento and
                            ' Gravado keep their previous values while Total stays 0.
                            If TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo SALTAR_CALCULO_COMPENSACION
                            If TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo SALTAR_CALCULO_COMPENSACION

                            DiasVigencia = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            ' Days are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at 0.
                            ' Example: DVIG 15, DAUS 2, DIASO 1 and the rest 0 give 14.
                            DiasAcumulados = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            DiasAusencia = .Item("DAUS").Total
                            DiasCalculados = .Item("DVIG").Total + DiasAcumulados - DiasAusencia
                            DiasCalculados += .Item("DIASO").Total


                            If DiasCalculados <= 0 Then
                                DiasCalculados = 0
                            End If
                            ' The × 30 and / 30 cancel, so the per-day ceiling is SalMinimo × 10 ×
                            ' 0.13. SalMinimo 100 gives 130 a day, so 14 days cap at 1820. With
                            ' SueldoDiario 1500, 1500 × 0.13 × 14 = 2730 exceeds that, so 1820 is
                            ' paid.
                            ExentoCal = SalMinimo * 10 * 30 * 0.13 / 30
                            MontoCalculado = ExentoCal * DiasCalculados
                            ComLimpia = TRABAJADOR.SueldoDiario * 0.13 * DiasCalculados
                            If ComLimpia > MontoCalculado Then
                                ComLimpia = MontoCalculado
                            End If
                            ' The computed amount is also written to Cap2, so it appears on the
                            ' capture field as well as in Total.
                            .Item("13").Cap2 = ComLimpia
                            .Item("13").Total = ComLimpia
                        End If
                    End If

                    ' The whole amount is taxed. ComLimpia holds Cap1 on the captured path, the
                    ' computed amount on the calculated path, or 0.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = ComLimpia
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
SALTAR_CALCULO_COMPENSACION:
    End Function


    ''' <summary>
    ''' Captured Cap1 becomes Total, otherwise the prior Total is kept. It adds to PGR1 and is fully
    ''' taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado = True Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses Cap1 whenever it is nonzero, without checking Capturado; a zero Cap1 keeps the existing
    ''' Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Both captured branches give Cap1 × SueldoDiario × 2, since a zero Cap1 gives 0 either way.
    ''' Cap2 is then added as a flat amount. Cap1 2, SueldoDiario 400 and Cap2 100 give 1600 + 100 =
    ''' 1700, all taxed and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'TURNOS DOBLES
        Try


            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    'Turnos dobles (2 dias de salario por cada salario trabajado)
                    'Se calculan 1 dia de salario (cantidad capturada) por (2 * sueldo del trabajador)
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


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
    ''' When captured, a nonzero Cap1 is taken as days × SueldoDiario; otherwise Cap2 is taken as
    ''' the amount. When not captured, the prior Total stays. The whole Total is exempt, and it is
    ''' added to neither PGR1 nor EXEN.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * TRABAJADOR.SueldoDiario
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
    ''' Cap2 is added after the capture step whether captured or not. Without capture, that means
    ''' the prior Total plus Cap2, so a repeated call adds Cap2 again.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16A").Capturado = True Then .Item("16A").Total = .Item("16A").Cap1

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
    ''' Same rule as 16A: captured Cap1 plus Cap2 into Total, added to PGR1, all taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado = True Then .Item("16B").Total = .Item("16B").Cap1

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
    ''' Same rule as 16A: captured Cap1 plus Cap2 into Total, added to PGR1, all taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then .Item("17B").Total = .Item("17B").Cap1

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
    ''' Total is always rebuilt as Cap1 days × SueldoDiario × 2 + Cap2, regardless of Capturado.
    ''' Half of Total is exempt, capped at 5 daily values when Cap1 &lt; 2 and at 10 otherwise.
    ''' SueldoDiario 300, Cap1 1 and daily value 100 give Total 600: half is 300, under the cap of
    ''' 500, so 300 is exempt. With Cap1 3, Total is 1800: half is 900, under 1000, so 900 is
    ''' exempt.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                'salarios minimos

                Dim ExentoUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("17").Total = .Item("17").Cap1 * TRABAJADOR.SueldoDiario * 2
                .Item("17").Total += .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total) / 2 > (ExentoUMA * 5) Then
                        .Item("17").Exento = (ExentoUMA * 5)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If (.Item("17").Total) / 2 > (ExentoUMA * 10) Then
                        .Item("17").Exento = (ExentoUMA * 10)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                ' EX17 is assigned rather than added to, unlike EX10 in p_10C. It always mirrors
                ' only this concept.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rule as p_17 on item 18: Total from Cap1 and Cap2, half exempt up to 5 or 10 daily
    ''' values depending on Cap1, with EX18 assigned.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                Dim ExentoUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("18").Total = .Item("18").Cap1 * TRABAJADOR.SueldoDiario * 2
                .Item("18").Total += .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total) / 2 > (ExentoUMA * 5) Then
                        .Item("18").Exento = (ExentoUMA * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If (.Item("18").Total) / 2 > (ExentoUMA * 10) Then
                        .Item("18").Exento = (ExentoUMA * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs when Cap1 or Cap2 is nonzero or the concept is captured. A nonzero Cap2 takes
    ''' precedence and skips every exclusion check; only the Cap1 path applies them. Total is days ×
    ''' SueldoDiario × PrimaDominical. The exempt part is capped at one daily value per day: Cap1 2,
    ''' SueldoDiario 400, PrimaDominical 0.25 give 200. With daily value 100 the cap is 200, so all
    ''' 200 is exempt. This item does not add to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                ' EXCEPCIONES QUE NO PAGAN PRIMA DOMINICAL

                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * (TRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                        ' This uses the Boolean Exento_UMA property rather than the AplicaUma
                        ' string that the other concepts read.
                        Dim ExentoTma As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > ExentoTma * .Item("19").Cap2 Then
                            .Item("EX19").Total = ExentoTma * .Item("19").Cap2
                            .Item("19").Exento = ExentoTma * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' EXCLUIR PRIMA DOMINICAL PARA DIRECTOS E INDIRECTOS
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") Then
                            ' Each exclusion clears Capturado and jumps past End Try. Total,
                            ' Exento, Gravado and EX19 keep whatever values they already had.
                            .Item("19").Capturado = False
                            GoTo NO_APLICA_PRIMA_DOMINICAL
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            GoTo NO_APLICA_PRIMA_DOMINICAL
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            GoTo NO_APLICA_PRIMA_DOMINICAL
                        End If
                        ' A worker whose first or second rest day is "DOMINGO" is excluded the
                        ' same way.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            GoTo NO_APLICA_PRIMA_DOMINICAL
                        End If
                        .Item("19").Total = .Item("19").Cap1 * (TRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        Dim ExentoTma As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > ExentoTma * .Item("19").Cap1 Then
                            .Item("EX19").Total = ExentoTma * .Item("19").Cap1
                            .Item("19").Exento = ExentoTma * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Target of the exclusion jumps; normal completion also falls through here.
NO_APLICA_PRIMA_DOMINICAL:
    End Function

End Class
