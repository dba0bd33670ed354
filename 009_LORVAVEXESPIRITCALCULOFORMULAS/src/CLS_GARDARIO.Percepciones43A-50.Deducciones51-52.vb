' Computes payroll perceptions 43A, 45, 46 and 50 and the deductions of the 51 family and 52 for
' one worker and period, writing each result into shared concept objects looked up by code in
' mCONCEPTOS. The functions return no value; they work only through side effects on those
' concepts. Perceptions add their taxable part to PGR1 (and vouchers their exempt part to EXEN),
' and both tax routines later read PGR1, so the perceptions must run first. Several methods write
' 51, 51A, 51B, IMP1 and CRED, so the last one to run decides the value. Wherever Cap1, Cap2 or
' Cap3 are checked, the first nonzero one overrides the computed total. Every exception is shown
' in a message box and swallowed, so totals already written before the failure stay in place.
Imports ConsoftCore.Recordset
Imports ConsoftLogic.CaptchaDll
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms

Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO


    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mC As CLS_CONCEPTO
            With mCONCEPTOS
                mC = mCONCEPTOS.ITEM("43A")

                ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, and becomes 0
                ' when all three are zero; nothing is computed for it then.
                If mC.Capturado Then
                    If mC.Cap1 <> 0 Then
                        mC.Total = mC.Cap1
                    ElseIf mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    ElseIf mC.Cap3 <> 0 Then
                        mC.Total = mC.Cap3
                    Else
                        mC.Total = 0
                    End If

                Else
                    ' Division binds before subtraction, so this is the annual accumulation of 54
                    ' minus half of the current total of 71: 10000 - 3000 / 2 = 8500.
                    mC.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2

                End If

            End With

        Catch ex As Exception
            ' The exception is swallowed, so the caller cannot tell a failed calculation from a
            ' successful one, and 43A keeps whatever Total it had before.
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim iVales As Double, Dias As Integer, SMG As Double
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Days that earn vouchers are the sum of the totals of DVIG, DVAC and 02.
                        ' The Integer assignment converts that sum, and any fractional days are
                        ' rounded away.
                        Dias = .ITEM("DVIG").Total + .ITEM("DVAC").Total + .ITEM("02").Total
                        SMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        'Tope de 15.2 días de SMG
                        iVales = SMG * 15.2

                        ' The voucher cap is 15.2 minimum daily wages, rounded to whole units;
                        ' with an SMG of 100 the cap is 1520.
                        iVales = Math.Round(iVales, 0)


                        '------------------------------------------------------------
                        Dim ImpVales, valDes As Double

                        ' A captured 45 uses Cap1 only, unlike the three-level precedence
                        ' elsewhere, and it is still subject to the 15.2 SMG cap below.
                        If .ITEM("45").Capturado Then
                            ImpVales = .ITEM("45").Cap1
                        Else
                            ' The rate depends only on the first character of the trimmed worker
                            ' type: "S" selects ValesDespensaSp, and any other character,
                            ' including an empty type, selects ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                valDes = gPARAMS02.ValesDespensaSp
                            Else
                                valDes = gPARAMS02.ValesDespensaCp
                            End If

                            ' Example: a daily salary of 300 for 15 days at a rate of 0.1 gives
                            ' 450. With an SMG of 100 this stays under the cap of 1520, and a
                            ' result of 2000 would be cut to 1520.
                            ImpVales = mTRABAJADOR.SueldoDiario * Dias * valDes
                        End If
                        'Tope de 15.2 días de SMG
                        If ImpVales > iVales Then
                            ImpVales = iVales
                        End If

                        'redondear al entero mayor si la fraccion de centavos es mayor a 50 centavos
                        If ImpVales - System.Convert.ToDouble(Decimal.Truncate(ImpVales)) > 0.5 Then
                            ImpVales = System.Convert.ToDouble(Decimal.Add(Decimal.Truncate(ImpVales), Decimal.One))
                        Else
                            ImpVales = System.Convert.ToDouble(Decimal.Truncate(ImpVales))
                        End If

                        ' The final voucher amount is stored before the exemption is computed,
                        ' because the exemption is derived from this total.
                        .ITEM("45").Total = ImpVales
                        '------------------------------------------------------------

                        Dim iTopeE, iVAL49, iTOTAL As Double

                        'Exento
                        iTopeE = SMG * Dias

                        ' The exempt part is the voucher total capped at one SMG per voucher day.
                        ' With an SMG of 100 and 15 days the cap is 1500, so 451 in vouchers is
                        ' fully exempt and PGR1 gains nothing.
                        iVAL49 = IIf((mCONCEPTOS.iTEM("45").Total <= iTopeE), mCONCEPTOS.iTEM("45").Total, iTopeE)

                        ' EX49 holds the exempt amount. EXEN accumulates it and PGR1 accumulates
                        ' the taxable rest, so calling this method twice in one calculation adds
                        ' both amounts twice.
                        .ITEM("EX49").Total = iVAL49

                        .ITEM("EXEN").Total += .ITEM("EX49").Total
                        .ITEM("PGR1").Total += .ITEM("45").Total - .ITEM("EX49").Total

                        ' These lines set the exempt and taxable split of concept 49, not 45. Its
                        ' taxable part is 49's own Total minus the voucher exemption just
                        ' computed.
                        .ITEM("49").Exento = iVAL49
                        .ITEM("49").Gravado = .ITEM("49").Total - .ITEM("49").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When Cap1 is set it counts days, paid at 40% of the daily salary: 300 * 0.4 * 3
                ' = 360. Cap2 and Cap3 are amounts taken as they are. When all three are zero,
                ' Total keeps its previous value.
                If .ITEM("46").Cap1 <> 0 Then
                    .ITEM("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .ITEM("46").Cap1
                ElseIf .ITEM("46").Cap2 <> 0 Then
                    .ITEM("46").Total = .ITEM("46").Cap2
                ElseIf .ITEM("46").Cap3 <> 0 Then
                    .ITEM("46").Total = .ITEM("46").Cap3
                End If
                ' The whole allowance is taxable. It is added to PGR1 and recorded with zero
                ' exemption.
                .ITEM("PGR1").Total += .ITEM("46").Total
                .ITEM("46").Exento = 0
                .ITEM("46").Gravado = .ITEM("46").Total - .ITEM("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture precedence as 46, but every capture is an amount. With no capture
                ' the previous Total is kept, and it is still added to PGR1 and counted as fully
                ' taxable.
                If .ITEM("50").Cap1 <> 0 Then
                    .ITEM("50").Total = .ITEM("50").Cap1
                ElseIf .ITEM("50").Cap2 <> 0 Then
                    .ITEM("50").Total = .ITEM("50").Cap2
                ElseIf .ITEM("50").Cap3 <> 0 Then
                    .ITEM("50").Total = .ITEM("50").Cap3
                End If
                .ITEM("PGR1").Total += .ITEM("50").Total
                .ITEM("50").Exento = 0
                .ITEM("50").Gravado = .ITEM("50").Total - .ITEM("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DBM As Double
        Dim DPTU As Double
        Dim SDOPTU As Double
        Dim SDO86 As Double
        Dim UNISPT As Double
        Dim ISPT86 As Double
        Dim i86 As Double

        Dim Impuesto_Sin_Subsidio As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Impuesto_Sin_Subsidio_con_CompensacionPEMEX As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Impuesto_ConSubsidio As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim DIAS_MES As Integer

        Try
            With mCONCEPTOS
                ' The month of the period's start date sets the day count, so a 31-day month gives
                ' a monthly base of 31 daily salaries, not a fixed 30.
                DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                DBM = mTRABAJADOR.SueldoDiario * DIAS_MES

                ' The tax on salary alone is computed first. It is the baseline that the tax on
                ' salary plus the PTU share is compared against.
                Impuesto_Sin_Subsidio.CalculoReglamento113SinSubsEmp_(DBM)

                If .ITEM("31").Reglamento = 86 Then


                    ' Only the taxable part of 31 (its total minus exempt EX31) goes through the
                    ' regulation-86 procedure. That amount is spread as a monthly share over 365
                    ' days and multiplied by 30.4.
                    DPTU = .ITEM("31").Total - .ITEM("EX31").Total
                    SDOPTU = DPTU / 365 * 30.4
                    SDO86 = DBM + SDOPTU
                    Impuesto_Sin_Subsidio_con_CompensacionPEMEX.CalculoReglamento113SinSubsEmp_(SDO86)
                    ' The extra tax caused by the monthly share, divided by that share, is a
                    ' marginal rate, which is then applied to the whole taxable amount. Example:
                    ' taxable 3650 gives a share of 304; an extra tax of 60.8 gives a rate of 0.2,
                    ' so 730 is withheld.
                    UNISPT = Impuesto_Sin_Subsidio_con_CompensacionPEMEX.ISPT - Impuesto_Sin_Subsidio.ISPT
                    If SDOPTU <> 0 Then
                        i86 = UNISPT / SDOPTU
                        ISPT86 = DPTU * i86
                    Else
                        ISPT86 = 0
                    End If
                Else
                    ISPT86 = 0
                End If

                ' 51B is overwritten, not added to, so any earlier value in 51B is lost. When 31
                ' is not under regulation 86, 51B becomes 0.
                .ITEM("51B").Total = ISPT86

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDARIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim iPGR1, iISPT, iSUB, iISR As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The tax base is the accumulated taxable total in PGR1, so every perception
                    ' must already be computed. A base of zero or less gives no tax and no
                    ' subsidy.
                    iPGR1 = .ITEM("PGR1").Total

                    iISPT = 0
                    iSUB = 0
                    If iPGR1 > 0 Then
                        iISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, iPGR1)
                        iSUB = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, iPGR1)
                    End If

                    ' In an operation mode starting with "C", the table subsidy is dropped and
                    ' only the tax is kept.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                        iSUB = 0
                    End If
                    .ITEM("IMP1").Total = iISPT
                    .ITEM("CRED").Total = iSUB
                    iISR = .ITEM("IMP1").Total - .ITEM("CRED").Total

                    ' A positive net goes to 51 and a negative net to 51A as a negative value.
                    ' When the net is exactly zero neither concept is written, so both keep their
                    ' earlier values.
                    If iISR > 0 Then
                        .ITEM("51").Total = iISR
                        .ITEM("51A").Total = 0
                    ElseIf iISR < 0 Then
                        .ITEM("51").Total = 0
                        .ITEM("51A").Total = iISR
                    End If


                    ' A captured 51 forces 51A to 0. If 51A is also captured, that block runs
                    ' second, zeroes 51 and so takes precedence. When no capture is nonzero, the
                    ' computed total stays in place.
                    If .ITEM("51").Capturado Then
                        .ITEM("51A").Total = 0
                        If .ITEM("51").Cap1 <> 0 Then
                            .ITEM("51").Total = .ITEM("51").Cap1
                        ElseIf .ITEM("51").Cap2 <> 0 Then
                            .ITEM("51").Total = .ITEM("51").Cap2
                        ElseIf .ITEM("51").Cap3 <> 0 Then
                            .ITEM("51").Total = .ITEM("51").Cap3
                        End If
                    End If

                    If .ITEM("51A").Capturado Then
                        .ITEM("51").Total = 0
                        If .ITEM("51A").Cap1 <> 0 Then
                            .ITEM("51A").Total = .ITEM("51A").Cap1
                        ElseIf .ITEM("51A").Cap2 <> 0 Then
                            .ITEM("51A").Total = .ITEM("51A").Cap2
                        ElseIf .ITEM("51A").Cap3 <> 0 Then
                            .ITEM("51A").Total = .ITEM("51A").Cap3
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim nLInf, nCuotaFija, iPercent, iBase, iISR, tDias, tAcumuladoDias, SDM As Double
        Dim Subsidio_al_empleo_Anual As Double
        Try

            ' Current days are DVIG + DVAC + DPEND. The month's earlier days come from the monthly
            ' accumulations of the same three concepts in mANUALES.
            tDias = mCONCEPTOS.ITEM("DVIG").Total + mCONCEPTOS.ITEM("DVAC").Total + mCONCEPTOS.ITEM("DPEND").Total
            tAcumuladoDias = mANUALES.ITEM("DVIG").AcumuladoMensual + mANUALES.ITEM("DPEND").AcumuladoMensual + mANUALES.ITEM("DVAC").AcumuladoMensual

            With mTRABAJADOR
                With mPERIODO
                    ' The taxable total is projected to a monthly income using 30.4166 days. At
                    ' the start of the month only the current period counts: 4500 over 15 days
                    ' gives 4500 / 15 * 30.4166 ≈ 9124.98. Later periods add the month's
                    ' accumulated PGR1 and days. Zero days give an SDM of 0.
                    If .IsMesInicio Then
                        If tDias > 0 Then
                            SDM = mCONCEPTOS.ITEM("PGR1").Total / tDias * 30.4166
                        Else
                            SDM = 0
                        End If
                    Else
                        SDM = mCONCEPTOS.ITEM("PGR1").Total + mANUALES.ITEM("PGR1").AcumuladoMensual
                        If tDias + tAcumuladoDias <> 0 Then
                            SDM = SDM / (tDias + tAcumuladoDias)
                            SDM = SDM * 30.4166
                        Else
                            SDM = 0
                        End If
                    End If

                    ' A nonzero capture on PGR1 replaces its total, and the projection is
                    ' recomputed from current days only, even outside the first period of the
                    ' month.
                    If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        SDM = mCONCEPTOS("PGR1").Total / tDias * 30.4166
                    ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                        SDM = mCONCEPTOS("PGR1").Total / tDias * 30.4166
                    ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                        SDM = mCONCEPTOS("PGR1").Total / tDias * 30.4166
                    End If
                End With

                'ISPT *************************************************************************
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SDM)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SDM)
                'tabla Anexo 8, Art. 114 segundo parrafo
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SDM)

                ' Tax on the projected monthly income follows the table row: (SDM - lower limit) *
                ' excess percent / 100 + fixed fee. With a lower limit of 8000, 20% and a fee of
                ' 700, an SDM of 9124.98 gives 924.996.
                With Tabla113
                    nLInf = .LimiteInferior
                    nCuotaFija = .CuotaFija
                    iPercent = .Excedente / 100
                    iBase = (SDM - nLInf)
                    iISR = iBase * iPercent + nCuotaFija
                End With


                ' The monthly tax is turned back into the period's share by days. In a later
                ' period the tax for all days of the month so far is computed, and the amount
                ' already withheld this month is subtracted, so the result can be negative.
                If mPERIODO.IsMesInicio Then
                    mCONCEPTOS("IMP1").Total = iISR / 30.4166 * tDias
                Else
                    mCONCEPTOS("IMP1").Total = iISR / 30.4166 * (tDias + tAcumuladoDias) - mANUALES("IMP1").AcumuladoMensual
                End If


                ' A captured IMP1 replaces the computed tax, following the usual Cap1, Cap2, Cap3
                ' precedence.
                If mCONCEPTOS("IMP1").Capturado Then
                    If mCONCEPTOS("IMP1").Cap1 <> 0 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    ElseIf mCONCEPTOS("IMP1").Cap2 <> 0 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                    ElseIf mCONCEPTOS("IMP1").Cap3 <> 0 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                    End If
                End If


                'Subsidio al empleo
                mCONCEPTOS("SUBS").Total = 0
                ' SUBS and SUBN are cleared on every call. Only CRED carries the subsidy computed
                ' here.
                mCONCEPTOS("SUBN").Total = 0

                'Se determina el Subsidio al empleo Anual
                Subsidio_al_empleo_Anual = Tabla115.CuotaFija
                ' The monthly subsidy is the fixed fee of the regulation-115 table row for SDM. It
                ' is prorated by days the same way as the tax, and in later periods the subsidy
                ' already granted this month is subtracted.
                If mPERIODO.IsMesInicio Then
                    mCONCEPTOS("CRED").Total = Subsidio_al_empleo_Anual / 30.4166 * tDias
                Else
                    mCONCEPTOS("CRED").Total = Subsidio_al_empleo_Anual / 30.4166 * (tDias + tAcumuladoDias) - mANUALES("CRED").AcumuladoMensual
                End If


                ' Any nonzero capture on CRED overrides the computed subsidy, without checking the
                ' Capturado flag.
                If mCONCEPTOS("CRED").Cap1 <> 0 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
                ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
                End If

                ' Unlike d_51_ISPT_SegunTabla, a net of exactly zero is written here: 51 is set to
                ' 0 and 51A to 0.
                iISR = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                If iISR > 0 Then
                    mCONCEPTOS("51").Total = iISR
                    mCONCEPTOS("51A").Total = 0
                Else
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = iISR
                End If


                ' When the month's withholding already exceeds the recalculated tax, IMP1 is
                ' negative. The excess, made positive, goes to concept 800, and both 51 and 51A
                ' are cleared.
                If mCONCEPTOS("IMP1").Total < 0 Then
                    mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = 0
                End If

                If mCONCEPTOS("51").Capturado Then
                    If mCONCEPTOS("51").Cap1 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If
                End If

                ' A nonzero capture on 51A overrides its total, whether or not it is flagged as
                ' captured. It is applied last, so it follows the clearing done above.
                If mCONCEPTOS("51A").Cap1 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SD As Double
        Dim DPTU As Double
        Dim SDOPTU As Double
        Dim SDO86 As Double
        Dim UNISPT As Double
        Dim ISPT86 As Double
        Dim i86 As Double
        Dim ISPT2_86 As Double
        Dim DI, SDOPTU2 As Double

        Dim DIAS_MES As Integer
        Dim Impuesto_Sin_Subsidio As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Impuesto_Con_Subsidio_PTU As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Impuesto_Con_Subsidio_Aguinaldo As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                'ptu
                DIAS_MES = 30
                ' Unlike the PTU-only variant, the month is fixed at 30 days, both for the salary
                ' base and for spreading the extra income.
                SD = mTRABAJADOR.SueldoDiario * DIAS_MES
                Impuesto_Sin_Subsidio.CalculoReglamento113SinSubsEmp_(SD)

                If .ITEM("30").Reglamento = 86 Then


                    ' Withholding 51B or annual adjustment 51D, when captured, supplies the PTU
                    ' withholding through Cap1, in that order of preference, and the calculation
                    ' is skipped.
                    If .ITEM("51B").Capturado Then
                        ISPT86 = .ITEM("51B").Cap1
                    Else
                        If .ITEM("51D").Capturado Then
                            ISPT86 = .ITEM("51D").Cap1
                        Else

                            ' PTU taxable part: concept 30 minus exempt EX30, spread as DPTU / 365
                            ' * 30. The marginal rate below is applied to the whole taxable
                            ' amount, as in d_51x_REGLAMENTO_86_PTU_.
                            DPTU = .ITEM("30").Total - .ITEM("EX30").Total
                            SDOPTU = DPTU / 365 * DIAS_MES
                            SDO86 = SD + SDOPTU

                            Impuesto_Con_Subsidio_PTU.CalculoReglamento113SinSubsEmp_(SDO86)
                            UNISPT = Impuesto_Con_Subsidio_PTU.ISPT - Impuesto_Sin_Subsidio.ISPT

                            If SDOPTU <> 0 Then
                                i86 = UNISPT / SDOPTU
                                ISPT86 = DPTU * i86
                            Else
                                ISPT86 = 0
                            End If
                        End If
                    End If
                Else
                    ISPT86 = 0
                End If

                '*************************************************************************
                'AGUINALDO

                If .ITEM("21").Reglamento = 86 Then


                    ' The year-end bonus (concept 21 minus exempt EX21) goes through the same
                    ' marginal-rate procedure, measured against the same salary-only tax baseline.
                    ' It produces its own withholding.
                    DI = .ITEM("21").Total - .ITEM("EX21").Total
                    SDOPTU2 = DI / 365 * DIAS_MES
                    SDO86 = SD + SDOPTU2

                    Impuesto_Con_Subsidio_Aguinaldo.CalculoReglamento113SinSubsEmp_(SDO86)
                    UNISPT = Impuesto_Con_Subsidio_Aguinaldo.ISPT - Impuesto_Sin_Subsidio.ISPT

                    If SDOPTU2 <> 0 Then
                        i86 = UNISPT / SDOPTU2
                        ISPT2_86 = DI * i86
                    Else
                        ISPT2_86 = 0
                    End If
                Else
                    ISPT2_86 = 0
                End If
                ' TOTAL ISPT 86 PTU + AGUINALDO
                .ITEM("51B").Total = ISPT86 + ISPT2_86

                ' In periods that are special but not special type 2, only the regulation-86
                ' withholding stays. Ordinary tax, subsidy and 51/51A are cleared, so any earlier
                ' tax routine's results are discarded.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .ITEM("51A").Total = 0
                    .ITEM("51").Total = 0
                    .ITEM("IMP1").Total = 0
                    .ITEM("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDARIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DIAS_MES As Integer
        Dim DBM As Double
        Dim IMP As Double = 0
        Dim i, ImpBim As Double
        Dim Impuesto As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                DBM = mTRABAJADOR.SueldoDiario * DIAS_MES

                ' The effective rate is the tax on a month of daily salary divided by that base.
                ' It is applied to PGR3: a tax of 900 on 9000 gives 10%, so a PGR3 of 2000 gives
                ' 200. A base of zero or less writes nothing to 51C.
                If DBM > 0 Then
                    Impuesto.CalculoReglamento113_(DBM)
                    IMP = Impuesto.ISPT
                    i = IMP / DBM
                    ImpBim = .ITEM("PGR3").Total * i
                    .ITEM("51C").Total = ImpBim
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_GARDARIO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mC As CLS_CONCEPTO
            With mCONCEPTOS
                mC = mCONCEPTOS.ITEM("51D")
                ' A captured 51D with Cap3 at zero takes Cap1; any nonzero Cap3 sets the total to
                ' 0.01 instead. An uncaptured 51D keeps its previous total.
                If mC.Capturado Then
                    If mC.Cap3 = 0 Then
                        mC.Total = mC.Cap1
                    Else
                        mC.Total = 0.01
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' A nonzero capture replaces whatever the regulation-86 methods wrote into 51B.
                ' When all captures are zero, the computed value stays.
                If .ITEM("51B").Cap1 <> 0 Then
                    .ITEM("51B").Total = .ITEM("51B").Cap1
                ElseIf .ITEM("51B").Cap2 <> 0 Then
                    .ITEM("51B").Total = .ITEM("51B").Cap2
                ElseIf .ITEM("51B").Cap3 <> 0 Then
                    .ITEM("51B").Total = .ITEM("51B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mS As CLS_SALDOS
            Dim abono As Double

            ' A captured 51C takes only Cap1, or 0, and ignores the balances.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' Each balance for concept 51C pays its installment, or its whole remaining
                ' balance when that is not larger than the installment: balance 500 and
                ' installment 200 pay 200 and leave 300; balance 150 pays 150 and leaves 0. Total
                ' accumulates onto its existing value, while Saldo keeps only the last matching
                ' balance's remainder.
                If Not mSALDOS Is Nothing Then
                    For Each mS In mSALDOS
                        If mS.ClaveConcepto = "51C" Then
                            abono = mS.Saldo - mS.Descuento
                            mCONCEPTOS("51C").Total += IIf(abono > 0, mS.Descuento, mS.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(abono > 0, abono, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mC As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        ' The thresholds and caps below use SalarioMinimoDf from the global
                        ' parameters. SMG from GetSalarioMinimo_ is not used in this calculation.
                        Dim SMG_NETO As Double = gPARAMS02.SalarioMinimoDf
                        Dim SMG As Double

                        SMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        Dim Cred_Subs As Double
                        Dim Cred_Fonacot As Double
                        Dim Cred_Infonavit As Double
                        Dim Ivt_Eventual_Ciudad As Double
                        Dim Cvt_Ciudad As Double
                        Dim Cvst_Ciudad As Integer
                        Dim Ivst_Eventual_Ciudad As Integer

                        Dim Cuota_Excedente, Cuota_Descuento, Cuota_Ivt, Cuota_Cvt, Cuota_Crecpat As Double
                        Dim Dias_Cotizados, Dia_Aut_goce As Integer
                        Dim Dias_Consider_Descuento As Integer

                        Dias_Consider_Descuento = mCONCEPTOS.ITEM("DVIG").Total

                        mC = mCONCEPTOS.ITEM("52")
                        ' A captured 52 takes the first nonzero capture or 0, and the rest of the
                        ' calculation is skipped.
                        If mC.Capturado Then
                            If mC.Cap1 <> 0 Then
                                mC.Total = mC.Cap1
                            ElseIf mC.Cap2 <> 0 Then
                                mC.Total = mC.Cap2
                            ElseIf mC.Cap3 <> 0 Then
                                mC.Total = mC.Cap3
                            Else
                                mC.Total = 0
                            End If
                        ' Workers whose integrated salary is below 1.0452 times SMG_NETO pay
                        ' nothing. With an SMG_NETO of 100 the threshold is 104.52.
                        ElseIf .SueldoIntegrado < SMG_NETO * 1.0452 Then
                            mCONCEPTOS.ITEM("52").Total = 0
                        Else
                            Dim PromFV As Double = (mCONCEPTOS.ITEM("DVAC").Total * mCONCEPTOS.ITEM("21").Total + mCONCEPTOS.ITEM("30").Total) / 365
                            PromFV = (mCONCEPTOS.ITEM("10").Total + mCONCEPTOS.ITEM("19").Total + mCONCEPTOS.ITEM("18").Total + mCONCEPTOS.ITEM("17").Total + mCONCEPTOS.ITEM("45").Total) / .DiasTrabajados
                            Dim Sdm_Cotizar As Double = .SueldoIntegrado

                            '-------------------------------------------------
                            ' cpt      Cuotapat     Cuota patronal %
                            ' pdt      Descto       Descuento %
                            ' crpt     Crecpat      Creciente Patronal %
                            ' ivt      suEveCiu     Sueldo Eventual Ciudad
                            ' cvt      Ciudad       Cuota Ciudad %
                            ' cvst     ocImpCiu     Cuota Imp Ciudad
                            ' ivst     osEveCiu     Sueldo Imp Eventual Ciudad
                            'BUSCA EL PORCENTAJE_IMSS EN TABLA PORCIMSS MAS RECIENTE
                            Dim drT() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

                            ' The rates come from the newest rate row whose FECHA is not later
                            ' than now, and null columns read as 0. With no such row every rate
                            ' stays 0, so the computed deduction is 0.
                            Dim dr As DataRow
                            If drT.Length > 0 Then
                                dr = drT(0)

                                Cred_Subs = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                                Cred_Fonacot = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                                Cred_Infonavit = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                                Ivt_Eventual_Ciudad = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                                Cvt_Ciudad = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                                Cvst_Ciudad = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                                Ivst_Eventual_Ciudad = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                            End If

                            ' Paid days are DVIG + DPEND + DVAC + DPXP. The fee on the excess over
                            ' 3 SMG and the two percentage fees also count authorized absence days
                            ' (DAUS); the two capped fees use paid days only.
                            Dias_Cotizados = Dias_Consider_Descuento + mCONCEPTOS.ITEM("DPEND").Total + mCONCEPTOS.ITEM("DVAC").Total + mCONCEPTOS.ITEM("DPXP").Total
                            Dia_Aut_goce = mCONCEPTOS.ITEM("DAUS").Total
                            Dim dias_incap_pagados As Integer = mCONCEPTOS.ITEM("DINCAP").Total

                            'Cuota patronal sobre el excedente de 3 SMG
                            Cuota_Excedente = (Sdm_Cotizar - SMG_NETO * 3) * (Cred_Subs / 100) * (Dias_Cotizados + Dia_Aut_goce)
                            ' The fee applies only to the part of the integrated salary above 3
                            ' SMG_NETO, and a salary below that gives 0. Example: salary 500,
                            ' SMG_NETO 100, rate 1.1%, 15 days gives 200 * 0.011 * 15 = 33.
                            If Cuota_Excedente < 0 Then
                                Cuota_Excedente = 0
                            End If

                            Cuota_Descuento = Sdm_Cotizar * (Cred_Fonacot / 100) * (Dias_Cotizados + Dia_Aut_goce)
                            Cuota_Crecpat = Sdm_Cotizar * (Cred_Infonavit / 100) * (Dias_Cotizados + Dia_Aut_goce)

                            'Topadas a las veces del salario minimo
                            If .SueldoIntegrado >= Ivst_Eventual_Ciudad * SMG_NETO Then
                                Cuota_Ivt = SMG_NETO * Ivst_Eventual_Ciudad * (Ivt_Eventual_Ciudad / 100) * Dias_Cotizados
                            Else
                                Cuota_Ivt = .SueldoIntegrado * (Ivt_Eventual_Ciudad / 100) * Dias_Cotizados
                            End If

                            If .SueldoIntegrado >= Cvst_Ciudad * SMG_NETO Then
                                Cuota_Cvt = SMG_NETO * Cvst_Ciudad * (Cvt_Ciudad / 100) * Dias_Cotizados
                            Else
                                Cuota_Cvt = .SueldoIntegrado * (Cvt_Ciudad / 100) * Dias_Cotizados
                            End If

                            If Cuota_Excedente < 0 Then
                                Cuota_Excedente = 0
                            End If

                            ' The deduction is the sum of the five fees, and 52A is always cleared
                            ' when 52 is computed this way.
                            mCONCEPTOS.ITEM("52").Total = Cuota_Excedente + Cuota_Descuento + Cuota_Crecpat + Cuota_Ivt + Cuota_Cvt
                            mCONCEPTOS.ITEM("52A").Total = 0
                        End If

                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function


End Class
