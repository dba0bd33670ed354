' Computes payroll perception concepts for one worker and period. Each public method reads
' captured inputs (Capturado, Cap1, Cap2, Cap3) from the concept collection and writes Total,
' Exento and Gravado back onto the same item. Several methods also add into shared accumulator
' items such as "PGR1", "EX10" and "EXEN", so each should run once per calculation, and p_10C must
' run after concepts 10, 17 and 18 because it reads their exempt amounts. Exemption caps are built
' from gPARAMS02.UMA_Diario or SalarioMinimoDf times a day count. Each method catches its own
' exceptions and shows them in a message box, leaving any items it already changed as they are.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Splits double pay (2 × SueldoDiario × Dias) against a cap of 5 × base daily value ×
    ''' nExentos. It returns an array where index 0 is the gross amount, 1 the exempt part for this
    ''' call, 2 the part above the cap, and 3 AcumEx plus this call's exempt part, limited to the
    ''' cap. mPERIODO and MontoAnterior are not read. If an exception occurs, the function value is
    ''' never assigned, so the caller receives Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim TRA = mTRABAJADOR
            Dim OpExMax As Double, Montos(4) As Double

            ' Zero or negative days returns the freshly dimensioned array, whose elements are all
            ' 0.
            If Dias <= 0 Then SUB_DESCANSO_ = Montos : Exit Function

            ' IIf evaluates both parameters and picks one. With a base of 100 and nExentos 2, the
            ' cap is 100 × 5 × 2 = 1000.
            OpExMax = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
            ' With SueldoDiario 300 and Dias 2, the gross amount is 600 × 2 = 1200.
            Montos(0) = (TRA.SueldoDiario * 2) * Dias
            ' This test always uses SalarioMinimoDf, even when ExentoUMA chose the UMA for the
            ' cap. At or below it, the whole amount is exempt and index 2 stays 0.
            If TRA.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                Montos(1) = Montos(0) : Montos(3) = Montos(0)
            ElseIf Montos(0) / 2 <= OpExMax Then
                Montos(1) = Montos(0) / 2 : Montos(2) = Montos(0) / 2 : Montos(3) = Montos(0) / 2
            Else
                ' With a gross of 2400, half is 1200 > 1000, so the exempt part is 1000 and index
                ' 2 gets 1400.
                Montos(1) = OpExMax : Montos(2) = Montos(0) - OpExMax : Montos(3) = OpExMax
            End If
            ' This applies the cap to the running exempt total. With AcumEx 700 and 600 exempt
            ' here, 1300 > 1000, so the exempt part becomes 300 and index 3 is clamped to 1000.
            If AcumEx + Montos(3) > OpExMax Then
                Montos(1) = OpExMax - AcumEx
                ' When AcumEx alone already exceeds the cap, the exempt part is floored at zero
                ' instead of going negative.
                If Montos(1) < 0 Then Montos(1) = 0
                Montos(3) = OpExMax
            Else
                ' Below the cap, index 3 carries the accumulated exempt amount forward for the
                ' next caller.
                Montos(3) = AcumEx + Montos(3)
            End If
            '--
            SUB_DESCANSO_ = Montos
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split and running-cap logic as SUB_DESCANSO_. The difference is that the
    ''' nExentos argument is ignored and replaced by Dias rounded up to whole days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim TRA = mTRABAJADOR
            Dim OpExMax As Double, Montos(4) As Double
            Dim Descanso As Double

            If Dias <= 0 Then SUB_FESTIVO_ = Montos : Exit Function

            ' Both branches are read by IIf. The chosen value is the per-day base for the cap.
            Descanso = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' CDec removes binary fraction noise before Fix. With Dias 2.5, Fix gives 2 and the
            ' remainder is above zero, so nExentos is 3. With Dias 3, nExentos stays 3.
            nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
            OpExMax = Descanso * 5 * nExentos
            Montos(0) = (TRA.SueldoDiario * 2) * Dias
            If TRA.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                Montos(1) = Montos(0) : Montos(3) = Montos(0)
            ElseIf Montos(0) / 2 <= OpExMax Then
                Montos(1) = Montos(0) / 2 : Montos(2) = Montos(0) / 2 : Montos(3) = Montos(0) / 2
            Else
                Montos(1) = OpExMax : Montos(2) = Montos(0) - OpExMax : Montos(3) = OpExMax
            End If
            If AcumEx + Montos(3) > OpExMax Then
                Montos(1) = OpExMax - AcumEx
                If Montos(1) < 0 Then Montos(1) = 0
                Montos(3) = OpExMax
            Else
                Montos(3) = AcumEx + Montos(3)
            End If
            '--
            SUB_FESTIVO_ = Montos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise Total keeps whatever value it already held. The
    ''' amount is fully taxed. It is added to PGR1 on every call, so a second call counts it twice.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Pays fixed overtime as Cap1 × (SueldoDiario / 7) × 2. For example, Cap1 3 and SueldoDiario
    ''' 700 give 3 × 100 × 2 = 600. When the concept is not captured, nothing on 10C is touched.
    ''' This method never adds 10C to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                With mTRABAJADOR


                    If mCONCEPTOS.Item("10C").Capturado = True Then
                        mCONCEPTOS.Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (.SueldoDiario / 7) * 2
                        mCONCEPTOS.Item("10C").Exento = 0
                        mCONCEPTOS.Item("10C").Gravado = 0

                        ' AplicaUma is compared as the exact string "SI". Any other value selects
                        ' the minimum wage as the base.
                        Dim Descanso As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The exemption ceiling is five days of the chosen base, e.g. 5 × 100 =
                        ' 500.
                        Dim ExentoMax As Double = Descanso * 5

                        If mCONCEPTOS.Item("10C").Total <> 0 Then
                            ' Unlike the private helpers, this compares the wage to the chosen
                            ' base (UMA or minimum wage), not always to the minimum wage.
                            If .SueldoDiario <= Descanso Then
                                mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                mCONCEPTOS.Item("10C").Gravado = 0
                            Else
                                ' With Total 600 and ExentoMax 500, half is 300 ≤ 500, so 300 is
                                ' exempt and 300 taxed. With Total 1400, 500 is exempt and 900
                                ' taxed.
                                If mCONCEPTOS.Item("10C").Total / 2 <= ExentoMax Then
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                Else
                                    mCONCEPTOS.Item("10C").Exento = ExentoMax
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - ExentoMax
                                End If

                                ' Reads the exempt amounts already set on concepts 10, 17 and 18,
                                ' so those must be calculated first. If their sum passes the
                                ' ceiling, the whole 10C exemption is dropped rather than trimmed.
                                Dim SumExentos As Double = mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento
                                If SumExentos > ExentoMax Then mCONCEPTOS.Item("10C").Exento = 0
                                mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                            End If

                            ' This runs only for a non-zero Total. It adds to both accumulators
                            ' with +=, so repeating the call inflates EX10 and EXEN.
                            mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 10A: a captured Cap1 sets Total, the amount is fully taxed, and it is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Computes concept 13 as 13% of the daily wage per counted day, capped at 13% of ten bases per
    ''' day. The capped path applies only to workers in a fixed set of company keys and flagged in
    ''' the extra-data table. Total is reset to 0 first, so every early exit or non-matching company
    ''' leaves 0. The result is fully taxed and is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasCont As Double, DiasAus As Double
        Dim d13 As Double
        Dim d13MaxE As Double
        Dim Descanso As Double
        Dim DiasLab As Double
        Dim SumaFalt As Double = 0
        Dim CapturarDiasAgui As Boolean = False

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Descanso = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        DiasLab = mPERIODO.Dias

                        d13 = 0
                        mCONCEPTOS.Item("13").Total = d13


                        'SI NO AGUINALDO PROPIO
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then
                            'Dias Con Sueldo no entra Fal y AUS.
                            If mCONCEPTOS.Item("13").Capturado = True Then
                                ' A non-zero Cap1 is taken as the final amount, and the day
                                ' calculation is skipped.
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    d13 = mCONCEPTOS.Item("13").Total
                                Else
                                    ' With Cap1 at zero, Cap3 = 1 requests the day-based
                                    ' calculation; any other Cap3 leaves the amount at zero.
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        CapturarDiasAgui = True
                                    Else
                                        d13 = 0
                                        mCONCEPTOS.Item("13").Total = d13
                                    End If
                                End If
                            Else
                                CapturarDiasAgui = True
                            End If


                            If CapturarDiasAgui = True Then
                                Dim RSTX2() As DataRow
                                ' Doubling single quotes escapes the key inside the
                                ' DataTable.Select filter literal.
                                RSTX2 = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                                Dim CompEje As Boolean

                                ' Only the first matching row is read. With no row or a DBNull
                                ' flag, CompEje stays False and no amount is computed.
                                If RSTX2.Length > 0 Then CompEje = IIf(IsDBNull(RSTX2(0).Item("COMP_EJECUTIVA")) = False, RSTX2(0).Item("COMP_EJECUTIVA"), False)
                                If CompEje Then
                                    ' InStr is a plain substring test, so an excluded key matches
                                    ' wherever it occurs in the parameter string. Exiting here
                                    ' skips setting Exento and Gravado.
                                    If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                                    If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                                    SumaFalt = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                                    DiasCont = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                                    DiasAus = mCONCEPTOS.Item("DAUS").Total
                                    ' Counted days = DVIG + DVAC + DIASC + DPEND − DAUS, plus
                                    ' DIASO on the next line. For example, 10 + 2 + 1 + 0 − 3 + 0
                                    ' = 10.
                                    SumaFalt = mCONCEPTOS.Item("DVIG").Total + DiasCont - DiasAus
                                    SumaFalt += mCONCEPTOS.Item("DIASO").Total
                                    'Valida no menores a 0
                                    If SumaFalt <= 0 Then SumaFalt = 0

                                    ' The ×30 and /30 cancel, leaving Descanso × 10 × 0.13 × days.
                                    ' With a base of 100 and 10 days, the cap is 130.
                                    d13MaxE = Descanso * 10 * 30 * 0.13 / 30 * SumaFalt
                                    ' With SueldoDiario 200 and 10 days, this gives 260, which
                                    ' exceeds the 130 cap and is reduced to 130.
                                    d13 = mTRABAJADOR.SueldoDiario * 0.13 * SumaFalt

                                    If d13 > d13MaxE Then
                                        d13 = d13MaxE
                                    End If
                                    ' The computed amount is also stored in Cap2, so it stays on
                                    ' the item alongside Total.
                                    mCONCEPTOS.Item("13").Cap2 = d13
                                    mCONCEPTOS.Item("13").Total = d13
                                End If
                            End If
                            ' This runs for every listed company, including the captured-Cap1
                            ' path. It sets the whole d13 as taxed with no exemption.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = d13
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 10A: a captured Cap1 sets Total, the amount is fully taxed, and it is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Unlike its neighbours, this uses a non-zero Cap1 as the trigger rather than the Capturado
    ''' flag.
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
    ''' Pays Cap1 shifts at double the daily wage, plus Cap2 as a fixed add-on. For example, Cap1
    ''' 1.5 and SueldoDiario 200 give 600, before Cap2 is added. The result is fully taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured input is either Cap1 days × SueldoDiario or, when Cap1 is zero, the amount in Cap2.
    ''' The result is fully exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is the captured Cap1 plus Cap2, or the existing Total plus Cap2 when not captured. It
    ''' is fully taxed and added to PGR1. 16B and 17B follow the same rule.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Same rule as 16A, applied to item 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Same rule as 16A, applied to item 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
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
    ''' Total is always recomputed as Cap1 days × 2 × SueldoDiario + Cap2, whatever Capturado says.
    ''' The exemption is half of Total, limited by a day-count ceiling.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Descanso As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Fewer than two days gives a ceiling of 5 × base, otherwise 10 × base. With a
                    ' base of 100: Cap1 1 and a wage of 400 give Total 800, half 400 ≤ 500, so 400
                    ' is exempt. Cap1 3 gives 2400, half 1200 > 1000, so 1000 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > Descanso * 5 Then .Item("17").Exento = Descanso * 5 Else .Item("17").Exento = .Item("17").Total / 2
                    Else
                        If .Item("17").Total / 2 > Descanso * 10 Then .Item("17").Exento = Descanso * 10 Else .Item("17").Exento = .Item("17").Total / 2
                    End If
                    ' EX17 is overwritten, not accumulated, so it reflects only this concept.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same rules as concept 17 (double pay plus Cap2, with a 5- or 10-base ceiling on
    ''' half the total), writing EX18 instead.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Descanso As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > Descanso * 5 Then .Item("18").Exento = Descanso * 5 Else .Item("18").Exento = .Item("18").Total / 2
                    Else
                        If .Item("18").Total / 2 > Descanso * 10 Then .Item("18").Exento = Descanso * 10 Else .Item("18").Exento = .Item("18").Total / 2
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
    ''' Pays Cap days × SueldoDiario × the PrimaDominical factor, exempting up to one base per day.
    ''' Cap2 takes priority over Cap1 and skips the exclusion checks. The result is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Descanso As Double
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * (mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            ' Here the base is chosen by the boolean Exento_UMA, not by the
                            ' AplicaUma string used elsewhere.
                            Descanso = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' With Cap2 2 and a base of 100, the exemption is capped at 200. Any
                            ' amount above it is taxed.
                            If .Item("19").Total > Descanso * .Item("19").Cap2 Then
                                .Item("EX19").Total = Descanso * .Item("19").Cap2
                                .Item("19").Exento = Descanso * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then

                                ' Wrapping the key in commas requires the parameter list to hold
                                ' comma-delimited entries with leading and trailing commas. An
                                ' excluded worker gets Capturado reset to False and no amounts
                                ' written.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function

                                ' A worker whose first or second rest day is "DOMINGO" is also
                                ' excluded in the same way.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                                .Item("19").Total = .Item("19").Cap1 * (mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                                Descanso = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > Descanso * .Item("19").Cap1 Then
                                    .Item("EX19").Total = Descanso * .Item("19").Cap1
                                    .Item("19").Exento = Descanso * .Item("19").Cap1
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
