' Payroll formulas for individual pay concepts, added to a partial class that implements
' I_FORMULARIO. Each method reads and writes entries of a concept collection keyed by code strings
' such as "42", "PGR1", "PSGR" and "51", and those shared entries are how one formula hands
' results to the next. p_42 and p_45 add their taxable parts to PSGR, and p_50 adds to PGR1, so
' they must run before p_PSGR and before the d_51 tax methods that read those totals. p_44 assigns
' EX44 and p_44A adds to it, so p_44 must come first. Every method catches its exceptions and
' shows them in a message box, so a failure can leave earlier concept writes in place.
Imports LORVAVEX.ESPIRIT.CALCULO.DATA
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_MODELOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GARDAZO
    Implements I_FORMULARIO

#Region " Formulas Individuales "

    ''' <summary>
    ''' Computes the savings-fund concept 42 for one worker and splits it into exempt and taxable
    ''' parts. It uses either the captured Cap1 or a rate-based amount from worked days.
    ''' Illustration: with Salario_UMA = 100 the cap is 100×30×10×0.13/2 = 1950. With an exempt base
    ''' of 100 and an accumulated EX42 of 3000, the remaining exempt room is 3900 − 3000 = 900.
    ''' </summary>
    Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim DiasTrabajados As Integer

                        Dim FondoAhorro As Double
                        Dim TasaFondoAhorro As Double
                        Dim FondoAhorroEmpresa As Double

                        Dim DiasMes As Integer

                        ' AplicaUma is compared with the string "SI" while Exento_UMA is a
                        ' Boolean. Each flag chooses between UMA_Diario and SalarioMinimoDf on its
                        ' own, so the cap and the exempt limit can rest on different daily bases.
                        Dim Salario_UMA As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Salario_UMA_EXENTO As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim SALARIOTOPADO As Double

                        Dim FondoAhorroGraExe As Double
                        Dim Saldo As Double
                        Dim FAhorroTotal As Double
                        Dim FondoAhorroTopado As Double

                        ' The cap is applied only in the non-captured branch below, so a captured
                        ' Cap1 is never reduced by it.
                        FondoAhorroTopado = Salario_UMA * 30 * 10 * 0.13
                        FondoAhorroTopado = FondoAhorroTopado / 2

                        FondoAhorroGraExe = Salario_UMA_EXENTO * 30 * 10 * 0.13
                        ' The remaining exempt room is the yearly exempt limit minus what EX42 has
                        ' already accumulated. The next step floors it at 0, so history above the
                        ' limit makes the whole amount taxable instead of giving a negative
                        ' exemption.
                        FondoAhorroGraExe = FondoAhorroGraExe - mANUALES.Item("EX42").AcumuladoMensual

                        FondoAhorroGraExe = IIf(FondoAhorroGraExe <= 0, 0, FondoAhorroGraExe)

                        DiasMes = mPERIODO.Dias

                        ' Days base is DVIG + DVAC + DICG minus the worker's incapacity and
                        ' absence days, floored at 0. For example, 15 + 0 + 0 − 2 − 1 gives 12.
                        DiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total

                        DiasTrabajados = DiasTrabajados - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

                        DiasTrabajados = IIf(DiasTrabajados < 0, 0, DiasTrabajados)

                        ' A captured amount skips the rate calculation and the cap, but it is
                        ' still limited to the remaining exempt room for the exempt part.
                        If .Item("42").Capturado Then

                            FondoAhorro = .Item("42").Cap1

                            If FondoAhorro > FondoAhorroGraExe Then
                                .Item("42").Exento = FondoAhorroGraExe
                            Else
                                .Item("42").Exento = FondoAhorro
                            End If
                        Else
                            ' The first character of the trimmed TipoTrabajador chooses the rate:
                            ' "S" selects FondoAhorroSp and anything else selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                TasaFondoAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                TasaFondoAhorro = gPARAMS02.FondoAhorroCp
                            End If

                            ' Illustration: SueldoDiario 500 × 12 days × rate 0.13 gives 780. A
                            ' concept 03 total of 1000 adds 130, making 910. That stays under the
                            ' 1950 cap, and the exempt part is then the smaller of 910 and the 900
                            ' room.
                            FondoAhorro = mTRABAJADOR.SueldoDiario * DiasTrabajados * TasaFondoAhorro

                            ' A zero 03 total adds nothing, and a negative one is skipped, so
                            ' concept 03 can only raise the fund.
                            If .Item("03").Total >= 0 Then
                                FondoAhorroEmpresa = .Item("03").Total * TasaFondoAhorro
                                FondoAhorro = FondoAhorro + FondoAhorroEmpresa
                            End If

                            If FondoAhorro > FondoAhorroTopado Then
                                FondoAhorro = FondoAhorroTopado
                            End If

                            If FondoAhorro > FondoAhorroGraExe Then
                                .Item("42").Exento = FondoAhorroGraExe
                            Else
                                .Item("42").Exento = FondoAhorro
                            End If

                        End If

                        ' The same amount is written to 42, 54A and 54. The liquidation formulas
                        ' p_44 and p_44A look up the codes 54 and 54A in the saldos collection.
                        .Item("42").Total = FondoAhorro

                        .Item("54A").Total = FondoAhorro
                        .Item("54").Total = FondoAhorro

                        .Item("EX42").Total = .Item("42").Exento
                        ' PSGR is accumulated, not assigned, and receives only the taxable part
                        ' (total − exempt). Running this formula twice for the same worker adds
                        ' that part twice.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worker's savings-fund liquidation 44. A capture takes the first nonzero of Cap1,
    ''' Cap2 and Cap3, or 0. Without a capture, the total comes from the 54 saldo only when the
    ''' period is flagged IsFondoAhorro and that saldo exists; otherwise Total keeps its earlier
    ''' value. The whole amount is exempt, and EX44 is assigned rather than added to, which resets
    ''' the value that p_44A adds to.
    ''' </summary>
    Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    If mPERIODO.IsFondoAhorro = True Then
                        If mSALDOS("54") IsNot Nothing Then
                            .Total = mSALDOS("54").Saldo
                        End If
                    End If
                End If
                .Exento = .Total
                mCONCEPTOS("EX44").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 for concept 44A and the 54A saldo, but adds its exempt amount to EX44. It must
    ''' run after p_44, or p_44 will overwrite the sum.
    ''' </summary>
    Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    If mPERIODO.IsFondoAhorro = True Then
                        If mSALDOS("54A") IsNot Nothing Then
                            .Total = mSALDOS("54A").Saldo
                        End If
                    End If
                End If
                .Exento = .Total
                mCONCEPTOS("EX44").Total += .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher concept 45 from captured Cap1 or from a rate on salary and days. It
    ''' caps the amount and splits it into an exempt part, stored in 49 and EX49, and a taxable part
    ''' added to PSGR.
    ''' </summary>
    Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            Try
                With mCONCEPTOS

                    ' Absolute values are used, so DINCAP, DAUS and DIPE reduce the day count
                    ' whether they are stored as positive or negative numbers. For example, DVIG
                    ' 15, DINCAP −2 and DAUS 1 give 15 − 3 = 12 days.
                    Dim SumaDiasAjustar As Double = IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total) +
                                                     IIf(.Item("DAUS").Total < 0, .Item("DAUS").Total * -1, .Item("DAUS").Total) +
                                                     IIf(.Item("DIPE").Total < 0, .Item("DIPE").Total * -1, .Item("DIPE").Total)
                    Dim SUMDIAS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total

                    SUMDIAS = SUMDIAS - SumaDiasAjustar

                    SUMDIAS = IIf(SUMDIAS < 0, 0, SUMDIAS)

                    Dim Salario_UMA As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Salario_UMA_EXENTO As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    'MONTO A TOPAR
                    Dim ValesDespensaTopado As Double = Salario_UMA * 30
                    ' The monthly cap is 30 daily bases, rounded with Redondea; with a base of 100
                    ' it is 3000.
                    ValesDespensaTopado = Redondea(ValesDespensaTopado)

                    Dim ValesDespensaGraExe As Double = Salario_UMA_EXENTO * 30
                    ' The exempt room is 30 exempt bases minus the EX49 already accumulated,
                    ' floored at 0 and rounded. A base of 100 with 2700 accumulated leaves 300.
                    ValesDespensaGraExe = ValesDespensaGraExe - mANUALES.Item("EX49").AcumuladoMensual
                    ValesDespensaGraExe = IIf(ValesDespensaGraExe <= 0, 0, ValesDespensaGraExe)
                    ValesDespensaGraExe = Redondea(ValesDespensaGraExe)

                    Dim vVALESDESPENSA As Double
                    Dim lValesDespensa As Double

                    ' A captured Cap1 is not held to ValesDespensaTopado, but its exempt part is
                    ' still limited to the remaining room.
                    If .Item("45").Capturado Then

                        vVALESDESPENSA = .Item("45").Cap1
                        If vVALESDESPENSA > ValesDespensaGraExe Then
                            lValesDespensa = ValesDespensaGraExe
                        Else
                            lValesDespensa = vVALESDESPENSA
                        End If

                    Else
                        Dim vALES_SUELDO As Double
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            vALES_SUELDO = gPARAMS02.ValesDespensaSp
                        Else
                            vALES_SUELDO = gPARAMS02.ValesDespensaCp
                        End If

                        ' Illustration: rate 0.1 × SueldoDiario 500 × 12 days gives 600. That is
                        ' under the 3000 cap, the exempt part is the smaller of 600 and 300, which
                        ' is 300, and PSGR receives 600 − 300 = 300.
                        vVALESDESPENSA = vALES_SUELDO * mTRABAJADOR.SueldoDiario * SUMDIAS
                        vVALESDESPENSA = Redondea(vVALESDESPENSA)

                        If vVALESDESPENSA > ValesDespensaTopado Then
                            vVALESDESPENSA = ValesDespensaTopado
                        End If

                        If vVALESDESPENSA > ValesDespensaGraExe Then
                            lValesDespensa = ValesDespensaGraExe
                        Else
                            lValesDespensa = vVALESDESPENSA
                        End If

                    End If

                    ' A zero or negative amount writes nothing, so 45, 49 and EX49 keep their
                    ' earlier totals and PSGR is not changed.
                    If vVALESDESPENSA > 0 Then

                        .Item("45").Total = vVALESDESPENSA
                        .Item("49").Total = lValesDespensa
                        .Item("49").Exento = lValesDespensa
                        .Item("EX49").Total = lValesDespensa

                        .Item("PSGR").Total += (.Item("45").Total - .Item("49").Exento)
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Concept 46 takes the first nonzero capture when it is captured; otherwise its existing Total
    ''' stays as is. In both cases the full total is marked taxable with no exempt part.
    ''' </summary>
    Overridable Function p_46_Percepcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("46")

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
                .Gravado = .Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_Percepcion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For concept 47, Cap1 is multiplied by SueldoDiario (3 × 500 = 1500), while Cap2 and Cap3 are
    ''' used as plain amounts. Only captured values change Total, and all of it is taxable.
    ''' </summary>
    Overridable Function p_47_Subsidio_Incapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS.Item("47")

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_Percepcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other formulas, this one does not check Capturado: the first nonzero Cap replaces
    ''' Total, and if all three are zero the earlier Total stays. The total is added to PGR1, so
    ''' this must run before the d_51 methods that read PGR1.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finalizes PSGR after p_42 and p_45 have added to it. A capture replaces that accumulated
    ''' amount, with 0 if all caps are zero, and the whole total is taxable.
    ''' </summary>
    Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS.Item("PSGR")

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
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_PSGR_PrevisionSocialGravable : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured Cap1 is used; Cap2 and Cap3 are ignored, and a concept that is not captured
    ''' keeps its Total.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_890Z for the deduction code 590Z: only a captured Cap1 replaces the total.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps CalculaISRNominaSegunTabla so that its exceptions are shown as a message instead of
    ''' being raised.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's withholding. It builds a monthly income base, looks up tax in table
    ''' 113 and credit in table 115, and prorates or subtracts what was already accumulated for the
    ''' month. A positive net goes to 51 and a negative net to 51A, and month-end periods adjust
    ''' negative tax. A captured 51 skips all of this except the closing 51A capture.
    ''' </summary>
    Overridable Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' With 51 captured and all three caps zero, 51 keeps its earlier Total.
                    If .Item("51").Capturado Then
                        'Captura Nueva
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    Else

                        Dim Excedente As Double
                        Dim SumaComplementoTabla As Double
                        Dim SumaISR As Double
                        Dim ImpuestoProvisional As Double
                        Dim CreditoSaldoFavor As Double
                        Dim SubsidioCausado As Double
                        Dim BaseISR As Double
                        Dim DiasProyectar As Double
                        Dim DiasMes As Integer

                        'Dias
                        Dim SUMDIAS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total

                        Dim DiasMesAcumulado As Double = mANUALES.Item("DVIG").AcumuladoMensual
                        Dim DiasPendienteAcumulado As Double = mANUALES.Item("DPEND").AcumuladoMensual
                        Dim DiasPrimaVacACumulado As Double = mANUALES.Item("DVAC").AcumuladoMensual
                        Dim DiasICgraAcumulado As Double = mANUALES.Item("DICG").AcumuladoMensual

                        'Proyección de Sueldos Netos Gravados
                        Dim PercepcionesBase As Double
                        ' In a month-start period the current income is projected to 30 days:
                        ' (PGR1 6000 + PSGR 300) / 15 days × 30 = 12600. Otherwise the base is the
                        ' current plus the accumulated PGR1 and PSGR for the month. Zero days
                        ' gives a base of 0 instead of a division by zero.
                        If mPERIODO.IsMesInicio = True Then

                            If SUMDIAS > 0 Then
                                PercepcionesBase = (.Item("PGR1").Total + .Item("PSGR").Total) / SUMDIAS * 30
                            Else
                                PercepcionesBase = 0
                            End If

                        Else
                            'Proyeccion Inciso F
                            PercepcionesBase = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total
                        End If

                        Dim Y_99 As Double

                        ' A captured PGR1 overrides the base set above, in either kind of period.
                        ' It uses only PGR1 projected to 30 days, without PSGR or accumulations.
                        ' If all caps are zero, the existing PGR1 total is still projected.
                        If .Item("PGR1").Capturado Then
                            'Captura Nueva
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                            End If
                            If SUMDIAS > 0 Then
                                PercepcionesBase = .Item("PGR1").Total / SUMDIAS * 30
                            Else
                                PercepcionesBase = 0
                            End If

                        End If


                        ' All tables are looked up with the same base. Table 113 supplies the tax
                        ' row and table 115 supplies the credit amount.
                        Dim TabladeImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercepcionesBase)

                        Dim TabladeImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercepcionesBase)

                        Dim TabladeImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercepcionesBase)

                        'ISR (D51)

                        If .Item("IMP1").Capturado Then
                            'Captura Nueva
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            Else

                                .Item("IMP1").Total = 0

                            End If
                        Else

                            'Tabla Impuesto al Salario
                            Dim LimiteInferior As Double = TabladeImpuestos113.LimiteInferior
                            ' The tax row gives a lower limit, a fixed amount, and a rate
                            ' expressed as a percent, which is divided by 100 here.
                            Dim CuotaFija As Double = TabladeImpuestos113.CuotaFija
                            Dim SobreExcedente As Double = TabladeImpuestos113.Excedente / 100

                            'Impuesto ISR
                            Excedente = (PercepcionesBase - LimiteInferior) * SobreExcedente
                            ' Illustrative row: base 12600, lower limit 10000, rate 20 and fixed
                            ' amount 800 give (2600 × 0.20) + 800 = 1320.
                            SumaComplementoTabla = Excedente + CuotaFija
                            Excedente = SumaComplementoTabla

                            'ISR sobre la totalidad de percepciones
                            SumaISR = Excedente


                            Y_99 = SumaISR

                            ImpuestoProvisional = SumaISR

                            ' At month start the monthly tax is scaled back to the period's days,
                            ' so 1320 / 30 × 15 = 660. Later periods subtract the IMP1 already
                            ' accumulated in the month, which can give a negative amount.
                            If mPERIODO.IsMesInicio Then
                                ImpuestoProvisional = ImpuestoProvisional / 30 * (SUMDIAS)
                                .Item("IMP1").Total = ImpuestoProvisional
                            Else
                                ImpuestoProvisional = ImpuestoProvisional - mANUALES.Item("IMP1").AcumuladoMensual
                                .Item("IMP1").Total = ImpuestoProvisional
                            End If

                        End If

                        'CREDITO AL SALARIO

                        If .Item("CRED").Capturado Then
                            'Captura Nueva
                            If .Item("CRED").Cap1 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            ElseIf .Item("CRED").Cap2 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap2
                            ElseIf .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If
                        Else

                            ' The credit follows the same rule as the tax: prorated by days at
                            ' month start, or reduced by the CRED already accumulated in later
                            ' periods.
                            Dim CreditoSaldoDefault As Double = TabladeImpuestos115.CuotaFija

                            'SubsidioCausado
                            If mPERIODO.IsMesInicio Then
                                CreditoSaldoDefault = CreditoSaldoDefault / 30 * (SUMDIAS)
                                .Item("CRED").Total = CreditoSaldoDefault
                            Else
                                CreditoSaldoDefault = CreditoSaldoDefault - mANUALES.Item("CRED").AcumuladoMensual
                                .Item("CRED").Total = CreditoSaldoDefault
                            End If


                        End If

                        ' Illustration: IMP1 660 − CRED 200 = 460 puts 460 in 51 and 0 in 51A.
                        ' With CRED 900 the net is −240, which goes to 51A as a negative value
                        ' while 51 is 0.
                        BaseISR = .Item("IMP1").Total - .Item("CRED").Total


                        If BaseISR > 0 Then
                            .Item("51").Total = BaseISR
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = BaseISR
                        End If

                        If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then


                            ' DiasMesReal is the calendar length (28 to 31 days) of the month that
                            ' contains FechaInicial.
                            Dim DiasMesReal As Integer
                            'Dias Modificado
                            DiasMesReal = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim DiasMesReconstruido As Double = 0

                            ' Rebuilds the month's days from the current and accumulated DVIG,
                            ' SEPD, DPEND and DVAC, less DAUS and the absolute value of DINCAP.
                            ' For example, (15 − 1 − 2) now plus 15 accumulated gives 27.
                            DiasMesReconstruido += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total

                            DiasMesReconstruido = DiasMesReconstruido - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))


                            DiasMesReconstruido += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            DiasMesReconstruido = DiasMesReconstruido - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                            ' With refunds enabled and a negative IMP1, the negated tax goes to
                            ' 800 and 51 is cleared. 51A becomes the credit prorated over the
                            ' rebuilt days: CRED 300 / 30 × 27 × −1 = −270.
                            If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then

                                .Item("800").Total = .Item("IMP1").Total * -1

                                .Item("51").Total = 0

                                .Item("51A").Total = (.Item("CRED").Total / DiasMesReal) * DiasMesReconstruido * -1

                                If .Item("PERC").Total <= 0 Then

                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0

                                End If

                            ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then

                                ' Without refunds, a negative IMP1 clears tax, credit, 51 and 51A.
                                ' When IMP1 is zero or positive, neither month-end branch changes
                                ' anything.
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0

                            End If

                        End If

                    End If

                    ' A captured 51A has the last word, even after a captured 51 or the month-end
                    ' adjustment, and all-zero caps set it to 0.
                    If .Item("51A").Capturado = True Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        Else
                            .Item("51A").Total = 0
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projection method. The current PGR1 is multiplied over the periods left in the month and
    ''' added to the month's accumulation, and the monthly tax and credit net of accumulations are
    ''' then spread evenly over those remaining periods.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim Excedente As Double
                    Dim SumaComplementoTabla As Double
                    Dim SumaISR As Double
                    Dim ImpuestoProvisional As Double
                    Dim CreditoSaldoFavor As Double
                    Dim SubsidioCausado As Double
                    Dim BaseISR As Double
                    Dim DiasProyectar As Double

                    ' Counts the current period as remaining: 4 periods in the month with period 2
                    ' current gives 4 − 2 + 1 = 3. A count of 0 or less becomes 1, which avoids a
                    ' division by zero later.
                    Dim SecuenciasRestantes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                    If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1

                    Dim TablaPercepciones As Double
                    Dim ReconstruidaPercepciones As Double

                    ' A captured PGR1 uses Cap1 alone as the base, with no projection or
                    ' accumulation. Otherwise, for example, 3000 × 3 + 3000 accumulated gives
                    ' 12000.
                    If .Item("PGR1").Capturado Then
                        'Captura Nueva
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ReconstruidaPercepciones = .Item("PGR1").Total
                    Else

                        'Proyecta Ingresos
                        ReconstruidaPercepciones = (.Item("PGR1").Total * SecuenciasRestantes) + mANUALES.Item("PGR1").AcumuladoMensual

                    End If

                    'Percepciones Capturadas
                    If .Item("PGR1").Total > 0 Then
                        ' This block runs only when the current PGR1 is positive; otherwise IMP1,
                        ' CRED and SUBS are set to 0.
                        Dim TabladeImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ReconstruidaPercepciones)

                        Dim TabladeImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ReconstruidaPercepciones)

                        Dim TabladeImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ReconstruidaPercepciones)


                        If .Item("IMP1").Capturado Then
                            'Captura Nueva
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            'Tabla Impuesto al Salario
                            Dim LimiteInferior As Double = TabladeImpuestos113.LimiteInferior
                            Dim CuotaFija As Double = TabladeImpuestos113.CuotaFija
                            Dim SobreExcedente As Double = TabladeImpuestos113.Excedente / 100

                            'Impuesto ISR
                            Excedente = (ReconstruidaPercepciones - LimiteInferior) * SobreExcedente
                            SumaComplementoTabla = Excedente + CuotaFija
                            Excedente = SumaComplementoTabla

                            'ISR sobre la totalidad de percepciones
                            SumaISR = Excedente

                            ' The tax is on the projected monthly income, minus the IMP1 already
                            ' accumulated. Illustration: 1320 − 330 = 990, which becomes 990 / 3 =
                            ' 330 for this period after the division below.
                            ImpuestoProvisional = SumaISR - mANUALES.Item("IMP1").AcumuladoMensual
                            .Item("IMP1").Total = ImpuestoProvisional

                        End If

                        'CREDITO AL SALARIO

                        If .Item("CRED").Capturado Then
                            'Captura Nueva
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else

                            'SubsidioCausado
                            CreditoSaldoFavor = TabladeImpuestos115.CuotaFija
                            CreditoSaldoFavor = CreditoSaldoFavor - mANUALES.Item("CRED").AcumuladoMensual
                            .Item("CRED").Total = CreditoSaldoFavor

                        End If

                        ' Captured IMP1 and CRED values from Cap1 are divided here as well.
                        .Item("IMP1").Total = .Item("IMP1").Total / SecuenciasRestantes 'Periodos del mes faltantes por proyectar, si es el mes completo hay 4 Se divide el impuesto reconstruid entre el numero de secuencia faltantes
                        .Item("CRED").Total = .Item("CRED").Total / SecuenciasRestantes 'Periodos del mes faltantes por proyectar, si es el mes completo hay 4 Se divide el impuesto reconstruid entre el numero de secuencia faltantes

                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    ' A BaseISR of exactly 0 leaves 51 and 51A with their earlier totals, unlike
                    ' d_51_Ispt, which clears 51.
                    BaseISR = .Item("IMP1").Total - .Item("CRED").Total

                    If BaseISR > 0 Then
                        .Item("51").Total = BaseISR
                        .Item("51A").Total = 0
                    ElseIf BaseISR < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = BaseISR
                    End If

                    ' Captures are checked after the computed values: a captured 51 clears 51A,
                    ' and a captured 51A is checked last, so if both are captured 51A wins and 51
                    ' is cleared.
                    If .Item("51").Capturado Then

                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0

                    End If

                    If .Item("51A").Capturado Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes Operacion through to CalculaISRNominaIncisoCMixto and only adds exception reporting.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies table 113 directly to the current PGR1, with no day projection, no accumulated
    ''' amounts and no credit. The whole tax goes to 51 and 51A is cleared. A captured 51 whose caps
    ''' are all zero keeps its earlier total.
    ''' </summary>
    Overridable Function d_51_IsptSinSub(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("51").Capturado Then
                        'Captura Nueva
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    Else

                        Dim GRA_ITx2 As Double = .Item("PGR1").Total
                        Dim TabladeImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRA_ITx2)

                        'Tabla Impuesto al Salario
                        Dim LimiteInferior As Double = TabladeImpuestos113.LimiteInferior
                        Dim CuotaFija As Double = TabladeImpuestos113.CuotaFija
                        Dim SobreExcedente As Double = TabladeImpuestos113.Excedente / 100

                        'Impuesto ISR
                        Dim Excedente As Double = (GRA_ITx2 - LimiteInferior) * SobreExcedente
                        Dim SumaComplementoTabla As Double = Excedente + CuotaFija
                        Excedente = SumaComplementoTabla

                        ' Illustration: PGR1 12600 on the row with lower limit 10000, rate 20 and
                        ' fixed amount 800 gives 2600 × 0.20 + 800 = 1320, written to both IMP1
                        ' and 51.
                        .Item("IMP1").Total = Excedente

                        Dim ImpuestoProvisional As Double = .Item("IMP1").Total
                        .Item("51").Total = ImpuestoProvisional
                        .Item("51A").Total = 0

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_IsptSinSub (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function


#End Region


End Class
