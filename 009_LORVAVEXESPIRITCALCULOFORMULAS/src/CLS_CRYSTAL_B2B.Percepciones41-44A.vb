' Calculates a group of payroll perceptions for one worker: attendance and productivity bonuses,
' savings-fund contributions, interest, returns and settlements, and fuel vouchers. Each method
' reads and writes entries of the shared concept collection, keyed by concept code. A captured
' value (Capturado, with Cap1, Cap2 or Cap3) overrides the formula; otherwise the amount comes
' from day counters such as DVIG, DAUS and DPEND and from global parameters in gPARAMS02. Many
' methods then split the total into Exento and Gravado and add it to running totals such as PGR1,
' PSGR or EX44, so each should run once per worker, after the concepts it reads are filled. Errors
' are caught and shown in a message box, not rethrown, which leaves the collection as far as the
' method got.
Imports LORVAVEX.ESPIRIT.MODELO
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim Exento_Defecto As Double
            Dim diaria_uma As Double
            Dim EX41 As Double
            Dim DNOM As Double
            Dim SueldoDiario As Double
            Dim PremioAsistencia As Double
            Dim c41 As CLS_CONCEPTO


            ' Chooses the daily base from the concept's AplicaUma flag: the UMA daily value when
            ' it is "SI", otherwise the minimum-wage figure. This base scales both the formula and
            ' the cap.
            Exento_Defecto = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            PremioAsistencia = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SueldoDiario = mCONCEPTOS("DNOM").Total

            ' Cap for the uncaptured formula: the daily base times the DNOM total. For example, a
            ' base of 100 and DNOM 15 gives a cap of 1500.
            EX41 = Exento_Defecto * SueldoDiario

            c41 = mCONCEPTOS("41")
            With c41
                ' Captured values take priority in the order Cap1, Cap2, Cap3, and the first
                ' non-zero one wins. For example, Cap1 0, Cap2 250 and Cap3 300 give 250; all zero
                ' gives 0. Captured totals are not capped.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Category "C" workers use the Cp factor, or the flat Cc amount when Cp is not
                    ' positive. Other workers use the Sc amount, or the Sp factor when Sc is not
                    ' positive. If none of these parameters is positive, Total keeps whatever
                    ' value it arrived with.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            ' Paid days are DVIG minus the absences not covered by DPEND. For
                            ' example, DVIG 15, DAUS 2 and DPEND 1 give 14 days, so a base of 100
                            ' and Cp 0.1 give 140.
                            .Total = Exento_Defecto * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DPEND").Total))
                        Else
                            If gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' Sc is treated as an amount for 15 days and prorated per paid day.
                            ' For example, Sc 300 with 14 paid days gives 280.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DPEND").Total))
                        Else
                            If gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = Exento_Defecto * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DPEND").Total))
                            End If
                        End If
                    End If
                    ' Applies the cap from EX41 to formula results only, after every branch has
                    ' set Total.
                    If .Total >= EX41 Then
                        .Total = EX41
                    End If
                End If
                ' The whole premium is taxable. Unlike 41A to 41E, this method adds nothing to
                ' PGR1.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS
                ' A captured Cap2 wins over Cap1, even when Cap1 is zero. When nothing is
                ' captured, Total keeps its incoming value and the bonuses below are added to it.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' Month-end bonuses for company "012" depend on characters 5 to 7 of the trimmed
                ' position key. For example, a key whose fifth to seventh characters are "610"
                ' adds 150. The three code lists don't overlap, so at most one bonus applies.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' Mirrors the final amount into 53E. This happens after the bonuses, so 53E, PGR1
                ' and the taxable split all include them.
                .Item("53E").Total = .Item("41A").Total


                .Item("PGR1").Total += .Item("41A").Total

                With .Item("41A")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS

                ' When nothing is captured, only company "005" with branch "005" takes the amount,
                ' copied from Cap1 of concept 40B. Other workers keep the incoming Total.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                ' Adds the amount to the PGR1 running total and marks it fully taxable.
                .Item("PGR1").Total += .Item("41B").Total

                With .Item("41B")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured Cap1 is treated as a number of days and multiplied by the worker's
                ' daily salary. For example, Cap1 2 and a daily salary of 300 give 600. The same
                ' amount is copied into 40B as fully taxable.
                If mCONCEPTOS("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' The bonus is forfeited when there is any absence not offset by DIASO, or any
                    ' DIASR days. For example, DAUS 1 and DIASO 1 keep it, while DAUS 2 and DIASO
                    ' 1 zero it. Workers outside both branches keep their incoming 41C Total and
                    ' leave 40B untouched.
                    If (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total <> 0) Or (mCONCEPTOS("DIASR").Total <> 0) Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                ' Adds the amount to PGR1 whichever branch ran, then marks the whole amount
                ' taxable.
                .Item("PGR1").Total += .Item("41C").Total

                With .Item("41C")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Only a captured Cap1 changes the amount; otherwise the incoming Total is kept.
                ' Either way it is added to PGR1 and treated as fully taxable.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                With .Item("41D")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Follows the same pattern as 41D: a captured Cap1 replaces Total, which is then
                ' added to PGR1 and marked fully taxable.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                With .Item("41E")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        ' Stays zero when the captured Cap1 is zero or the settlement rule below clears it.
        Dim FondoAhorro As Double = 0
        Dim PorcentajeFondoAhorro As Double
        Dim DiasFinal As Double
        Dim Diaria_UMA As Double
        Dim Diaria_SMG As Double
        Dim SueldoDiario As Double
        Dim Diaria_FA As Double
        Dim EX42 As Double
        Dim DiasVacaciones As Double
        Dim DIASC As Double = 0
        Dim CPENSADOS As Double = 0
        Dim DIASAUSENCIA As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS


                        ' AplicaUma picks the base for the contribution ceiling, while the
                        ' Exento_UMA flag separately picks the base for the exempt limit. The two
                        ' can differ.
                        Diaria_UMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Diaria_SMG = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        DiasVacaciones = .Item("DVAC").Total

                        ' In mode "F", vacation days are left out of both the ceiling proration
                        ' and the day count.
                        If MOD_CALCULO = "F" Then
                            DiasVacaciones = 0
                        End If


                        ' Monthly ceiling: the daily base times 30, times 10, times 0.13. With a
                        ' base of 100 this is 3900.
                        SueldoDiario = Diaria_UMA * 30 * 10 * 0.13

                        ' Prorates the ceiling by the days paid in the period. For example, 3900 /
                        ' 30 = 130 per day, and 15 days give 1950. Despite its name, this value is
                        ' later used only as the cap on the contribution.
                        SueldoDiario = (SueldoDiario / 30) * (.Item("DNOM").Total + DiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        Diaria_FA = Diaria_SMG * 30 * 10 * 0.13

                        ' Exempt room left this month: the monthly limit minus the EX42 amount
                        ' already accumulated, floored at zero. For example, 3900 − 3000 = 900,
                        ' and an accumulated 4000 leaves 0.
                        EX42 = Diaria_FA - mANUALES.Item("EX42").AcumuladoMensual
                        EX42 = IIf(EX42 <= 0, 0, EX42)


                        DiasFinal = mPERIODO.Dias

                        If mCONCEPTOS("42").Capturado Then
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                FondoAhorro = mCONCEPTOS("42").Total
                            Else
                                FondoAhorro = 0
                                mCONCEPTOS("42").Total = FondoAhorro
                            End If

                            If (MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False) Then


                                '20080708 Se verifica si se trata de un calculo de finiquito.
                                'Si es el caso, el fondo de ahorro no se paga.
                                FondoAhorro = 0
                                mCONCEPTOS("42").Cap1 = FondoAhorro
                                mCONCEPTOS("42").Cap2 = FondoAhorro
                                mCONCEPTOS("42").Cap3 = FondoAhorro
                                mCONCEPTOS("42").Total = FondoAhorro
                                mCONCEPTOS("42").Capturado = False
                            End If
                            .Item("42").Exento = FondoAhorro
                        Else
                            Dim mvarDIASVaca As Double
                            'Si este conceto esta en esta cadena en la columna 
                            'BPS_CON_DESTOS y gls_parametros_generales, no debe
                            'de calcularse el fondo de ahorro.

                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            DiasFinal = .Item("DVIG").Total + DiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total
                            DIASC = DiasVacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                            ' Absences are counted net of DIASO.
                            DIASAUSENCIA = .Item("DAUS").Total - .Item("DIASO").Total

                            ' Contribution days are DVIG plus the credited days (vacation, DIASC,
                            ' DPEND, SEPD) minus net absences. For example, 15 + 1 − 1 = 15.
                            DiasFinal = .Item("DVIG").Total + DIASC - DIASAUSENCIA

                            If DiasFinal <= 0 Then
                                DiasFinal = 0
                            End If

                            ' Worker types beginning with "S" use the Sp percentage; all others
                            ' use the Cp percentage.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp

                            Else
                                PorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp

                            End If

                            ' For example, a daily salary of 500, 15 days and a percentage of 0.1
                            ' give 750. Cap1 records the days used.
                            FondoAhorro = mTRABAJADOR.SueldoDiario * DiasFinal * PorcentajeFondoAhorro

                            .Item("42").Cap1 = DiasFinal
                            .Item("42").Total = FondoAhorro

                            If (MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False) Then

                                '20080708 Se verifica si se trata de un calculo de finiquito.
                                'Si es el caso, el fondo de ahorro no se paga.
                                FondoAhorro = 0
                                mCONCEPTOS("42").Cap1 = FondoAhorro
                                mCONCEPTOS("42").Cap2 = FondoAhorro
                                mCONCEPTOS("42").Cap3 = FondoAhorro
                                mCONCEPTOS("42").Total = FondoAhorro
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' Caps the contribution at the prorated ceiling, then limits the
                            ' exempt part to the remaining monthly room. For example, with 750 and
                            ' EX42 900, all 750 is exempt; with EX42 500, only 500 is.
                            If FondoAhorro > SueldoDiario Then
                                FondoAhorro = SueldoDiario
                            End If

                            If FondoAhorro > EX42 Then
                                .Item("42").Exento = EX42
                            Else
                                .Item("42").Exento = FondoAhorro
                            End If

                        End If

                        ' Overwrites the earlier Total with the final, possibly capped, amount.
                        .Item("42").Total = FondoAhorro
                        ' EX42 carries the exempt part forward, and PSGR accumulates only the
                        ' taxable remainder (Total minus exempt).
                        .Item("EX42").Total = .Item("42").Exento

                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)


                        ' Payroll type 6 zeroes the contribution and its exempt figures.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Looks up the worker's extra-data row by key, doubling single quotes
                            ' so the DataTable.Select filter string stays valid. A missing row or
                            ' a DBNull flag counts as False.
                            Dim drEXTRA As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim COMP_EJECUTIVA As Boolean = False
                            If drEXTRA.Length > 0 Then
                                COMP_EJECUTIVA = IIf(IsDBNull(drEXTRA(0)("COMP_EJECUTIVA")) = False, drEXTRA(0)("COMP_EJECUTIVA"), False)
                            End If

                            If COMP_EJECUTIVA Then

                                ' For flagged workers with a positive concept 13, the contribution
                                ' is deducted from 13, which is then made fully taxable. For
                                ' example, 2000 − 750 = 1250.
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If


                            End If

                        End If



                    End With
                End With
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS.Item("42A")

                ' Only a captured value replaces Total, in the order Cap1, Cap2, Cap3. Whatever
                ' the amount, both Exento and Gravado are set to zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim DiasFinal As Double

            With mCONCEPTOS

                ' Takes only the worker, period and concepts. A captured Cap1 replaces Total,
                ' which is then added to PGR1 and treated as fully taxable.
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
            End With


            With mCONCEPTOS.Item("43")

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("44")

                ' Captured amounts follow the Cap1, Cap2, Cap3 order, but leave Exento and Gravado
                ' as they were and add nothing to EX44.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Uncaptured, the return equals the balance of saldo "54" when that entry
                    ' exists. It is fully exempt and accumulated into EX44; with no entry, Total
                    ' is left unchanged.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("44A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Same rule as 44, using saldo "54A". Both methods add to EX44, so returns of
                    ' 1000 each raise it by 2000.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Writes concept 43, the same entry used by p_43_ValesGasolina_, so whichever runs
            ' later determines its Total.
            With mCONCEPTOS.Item("43")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Settlement is 54's annual accumulation minus half of concept 71. For
                    ' example, 12000 − 2000 / 2 = 11000. Exento and Gravado are not set here.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("43A")

                ' Captured values follow the Cap1, Cap2, Cap3 order of preference, and all zero
                ' gives 0.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Uses the same formula as the worker settlement, based on concept 54A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
End Class
