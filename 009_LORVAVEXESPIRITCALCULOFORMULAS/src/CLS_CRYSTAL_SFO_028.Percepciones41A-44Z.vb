' Computes payroll perception concepts for one worker and one period. Each public function handles
' one concept code and works only by reading and writing entries in the concept collection passed
' in. Most follow one shape: a captured concept takes its Total from a captured field. Otherwise
' the Total is derived from worker attributes, other concepts, balances or global parameters. Then
' Exento and Gravado are set, and the amount is often added to the PGR1 accumulator. Concepts feed
' one another through the shared collection, so call order matters. Exceptions are shown in a
' message box, and whatever was already written stays.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CFG_FORMULAS
Imports LORVAVEX.ESPIRIT
Imports System.Math

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


    ''' <summary>
    ''' Attendance bonus. A captured entry takes Cap2 when it is nonzero, else Cap1. An uncaptured
    ''' entry keeps whatever Total it already holds. For company 012 at month end, a fixed amount is
    ''' added on top. The function declares no return type and returns nothing, so its only result
    ''' is the change to the collection.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' Cap2 is tested as a Boolean, so any nonzero Cap2 wins over Cap1.
                    If .Item("41A").Cap2 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' The bonus is keyed on characters 5 to 7 of the trimmed position key. For
                    ' example, "ABCD610" gives "610", which adds 150. The three code groups do not
                    ' overlap, so at most one amount is added. A key shorter than five characters
                    ' gives Mid an empty result and matches no code.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If

                End If
                ' 53E mirrors the final 41A amount, including the month-end bonus, so this must
                ' run before anything that reads 53E.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is a running total that every function here adds to with +=. Calling a
                ' function twice in one run counts its amount twice.
                .Item("PGR1").Total += .Item("41A").Total


                ' The whole amount is taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Perfect attendance. Captured entries take Cap1. Otherwise only company 005 at branch 005
    ''' gets a value, copied from 40B's captured Cap1 rather than 40B's Total. Every other worker
    ''' keeps whatever Total 41B already holds.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus measured in days of wage. In the two branches that set 41C, the amount is
    ''' also written to 40B, replacing 40B's Total, Exento and Gravado.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 is a number of days: 2 captured days at a SueldoDiario of 300 give 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic bonus needs all four conditions at once: company 002, factor
                    ' category S, worker type SNA or SPA, and department 304 or 1022.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' Any shortfall voids the day's wage. With DAUS 2 and DIASO 2 the
                        ' difference is 0, so the wage stays. DAUS 3, or any nonzero DIASR, sets
                        ' it to 0.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus. Only a captured Cap1 sets the Total. Otherwise the existing Total passes
    ''' unchanged into PGR1 and is taxed in full.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The same pattern as 41D, applied to concept 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings fund contribution (42) and its exempt part (EX42). A captured amount is used as is
    ''' and treated as fully exempt. Otherwise the amount is wage times fund days times a rate, then
    ''' capped and split into exempt and taxable parts. When MOD_CALCULO is "F", vacation days are
    ''' dropped, and the concept is cleared unless it is flagged IsFiniquito. The taxable part goes
    ''' to PSGR, not PGR1.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)


        Dim SM As Double
        Dim DIAS_MES As Double
        Dim DVAC As Double
        Dim ExentoMaximo As Double
        Dim dvig As Double
        Dim DiasFondo As Double
        Dim FINF As Double
        Dim topeXSM As Double
        Dim TasaFondoAhorro As Double
        Dim DFAH As Double = 0
        Dim DFAHT As Double = 0


        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' SM feeds the per-period cap and topeXSM feeds the remaining-room cap.
                        ' They come from separate flags, so the two caps may use different bases.
                        SM = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        topeXSM = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        DVAC = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then DVAC = 0

                        ' The monthly cap is 30 × 10 × 0.13 = 39 times the base, e.g. 3,900 for a
                        ' base of 100.
                        ExentoMaximo = SM * 30 * 10 * 0.13

                        ' The cap is prorated to the days paid this period. With a base of 100 it
                        ' is 130 per day, so 15 days give 1,950.
                        ExentoMaximo = ExentoMaximo / 30 * (.Item("DNOM").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' FINF is the room left under the same 39-times cap after subtracting
                        ' EX42's AcumuladoMensual from mANUALES. It is floored at 0.
                        FINF = (topeXSM * 30) * 10 * 0.13
                        FINF = FINF - mANUALES.Item("EX42").AcumuladoMensual
                        FINF = IIf(FINF <= 0, 0, FINF)

                        DIAS_MES = mPERIODO.Dias

                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                dvig = mCONCEPTOS.Item("42").Total
                            Else
                                dvig = 0
                                mCONCEPTOS.Item("42").Total = dvig
                            End If
                            ' In a settlement run, an entry not flagged IsFiniquito is wiped and
                            ' marked uncaptured, so the Exento set below becomes 0.
                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                dvig = 0
                                mCONCEPTOS.Item("42").Cap1 = dvig
                                mCONCEPTOS.Item("42").Cap2 = dvig
                                mCONCEPTOS.Item("42").Cap3 = dvig
                                mCONCEPTOS.Item("42").Total = dvig
                                mCONCEPTOS.Item("42").Capturado = False

                            End If
                            ' A captured amount is treated as wholly exempt; neither cap applies
                            ' on this branch.
                            .Item("42").Exento = dvig

                        Else
                            ' The exclusion lists are searched for ",code,". A code therefore
                            ' matches only if the list also has a comma before its first entry and
                            ' after its last. An excluded worker exits with 42, EX42 and PSGR
                            ' untouched and skips the compensation step.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                Exit Function
                            End If

                            DiasFondo = .Item("DVIG").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total

                            ' Fund days are DVIG plus vacation, DIASC, pending and separation
                            ' days, minus absences not offset by DIASO. For example, DVIG 15, DFAH
                            ' 0, DAUS 2 and DIASO 0 give 13.
                            DFAH = DVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            DFAHT = .Item("DAUS").Total - .Item("DIASO").Total
                            DiasFondo = .Item("DVIG").Total + DFAH - DFAHT

                            If DiasFondo <= 0 Then DiasFondo = 0

                            ' Worker types starting with S use FondoAhorroSp; all others use
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                TasaFondoAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                TasaFondoAhorro = gPARAMS02.FondoAhorroCp
                            End If


                            ' For example, SueldoDiario 400 × 13 days × a rate of 0.13 = 676. Cap1
                            ' keeps the day count behind the amount.
                            dvig = mTRABAJADOR.SueldoDiario * DiasFondo * TasaFondoAhorro
                            .Item("42").Cap1 = DiasFondo
                            .Item("42").Total = dvig

                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                dvig = 0
                                mCONCEPTOS.Item("42").Cap1 = dvig
                                mCONCEPTOS.Item("42").Cap2 = dvig
                                mCONCEPTOS.Item("42").Cap3 = dvig
                                mCONCEPTOS.Item("42").Total = dvig
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' Capping dvig also caps the Total written after this block, so on
                            ' this branch the contribution does not exceed the prorated cap.
                            If dvig > ExentoMaximo Then
                                dvig = ExentoMaximo

                            End If
                            ' The exempt part is the smaller of the capped amount and FINF; the
                            ' remainder is taxable through PSGR.
                            If dvig > FINF Then
                                .Item("42").Exento = FINF
                            Else
                                .Item("42").Exento = dvig
                            End If

                        End If

                        ' Both branches meet here. Total is rewritten from dvig so that the
                        ' settlement reset and the cap take effect.
                        .Item("42").Total = dvig
                        .Item("EX42").Total = .Item("42").Exento

                        ' Payroll type 6 pays no fund. Once the caps are worked out, the amount,
                        ' its exempt and taxable parts and EX42 are all set to 0.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        ' Only the taxable part feeds PSGR: a Total of 676 with an EX42 of 500
                        ' adds 176.
                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total



                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter stays a valid string literal.
                            Dim drTE() As System.Data.DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                            Dim OK_COMPENSACION As Boolean = False
                            If drTE.Length > 0 Then
                                ' A missing row or a DBNull COMP_EJECUTIVA leaves the flag False.
                                OK_COMPENSACION = IIf(Not IsDBNull(drTE(0).Item("COMP_EJECUTIVA")), drTE(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            ' For flagged workers in company 001, the fund amount is subtracted
                            ' from a positive concept 13, and 13's Gravado is then recomputed with
                            ' Exento 0.
                            If OK_COMPENSACION Then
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
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fund interest. Captured entries take the first nonzero of Cap1, Cap2 and Cap3, else 0.
    ''' Uncaptured entries keep their Total. Exento and Gravado are both forced to 0, and nothing is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'PRECAPTURADOS

            With mCONCEPTOS.Item("42A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fuel vouchers. Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so
    ''' whichever of the two runs later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1

                End If

                .Item("PGR1").Total += .Item("43").Total


                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employee fund refund. Without a capture, the Total is the current Saldo of balance 54. If
    ''' mSALDOS yields no entry for 54, the existing Total is kept.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The same logic as p_44 for the company side: balance 54A is read into 44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employee fund settlement into concept 43. The uncaptured Total is 54's yearly accumulation
    ''' less half of 71's Total, e.g. 12,000 − 1,000 / 2 = 11,500. Exento and Gravado are left as
    ''' they were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Company-side settlement into 43A. Like the employee version, it leaves Exento and Gravado
    ''' untouched and adds nothing to PGR1.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The formula of p_43_LiquidacionFondoAhorroTrabajador, on the company's 54A
                    ' and 71.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Combined fund refund. It folds 44, 44A and 28 into 44Z and then zeroes those three, so it
    ''' must run after p_44 and p_44A. A second uncaptured call would find them at 0 and set 44Z to
    ''' 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' If all three captures are 0, the existing 44Z Total stays, because this branch
                ' has no Else.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 5,000, 44A = 5,000 and 28 = 300 give 10,300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' These are zeroed in both branches, so even a captured 44Z discards the separate
                ' refund amounts.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function

End Class
