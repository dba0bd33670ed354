' Payroll formula routines that each read and write entries of a concept collection keyed by code
' strings, so one method's results feed later ones. p_45_ValesDespensa adds its taxable part to
' PSGR, which d_51_ISPT_ reads, and d_53_VALES_DESPENSA_ either mirrors 45 or overwrites it.
' Throughout, a concept marked Capturado takes its Total from Cap1 instead of the computed value.
' The ISR routines pick brackets through CLS_TABLAS_IMPUESTOS and subtract monthly accumulated
' values from the anuales collection. Errors are only shown in a message box, so a failing method
' leaves its concepts partly updated and the run goes on.
Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim D_Faltas As Double = 0
            Dim diaPagado As Double = 0

            ' Days in DAUS beyond those in DIASO count as absences; for example DAUS 3 and DIASO 1
            ' take 2 days off the paid days below.
            D_Faltas = mCON("DAUS").Total - mCON("DIASO").Total

            diaPagado = mCON("DVIG").Total + mCON("DVAC").Total + mCON("SEPD").Total + mCON("DPEND").Total + mCON("DVAA").Total + mCON("SEPVA").Total - D_Faltas

            ' A worker hired inside the period is paid only from the hire date to the period end,
            ' inclusive, and this replaces the sum above, absences included; hired on day 10 with
            ' the period ending on day 15 gives 5 + 1 = 6 days.
            If mTRAB.FechaIngreso >= mPER.FechaInicial And mTRAB.FechaIngreso <= mPER.FechaFinal Then
                diaPagado = DateDiff(DateInterval.Day, mTRAB.FechaIngreso, mPER.FechaFinal) + 1
            End If

            Dim vc_AnualAgui As Double
            Dim vc_MensualAgui As Double
            Dim VAlesprA As Double = +0
            Dim VAlesprM As Double = +0
            ' Calendar days in the month of the period start, used to prorate both the cap and the
            ' fixed monthly amounts.
            Dim dias As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            vc_MensualAgui = IIf(mCON("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vc_AnualAgui = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The proportional cap is the daily base times 30.4, prorated by month days over the
            ' counted day concepts; a base of 100, a 30-day month and 15 counted days give 3040 /
            ' 30 * 15 = 1520.
            VAlesprA = vc_MensualAgui * 30.4

            VAlesprA = ((VAlesprA / dias) * (mCON("DNOM").Total + mCON("DVAC").Total + mCON("SEPD").Total + mCON("DPEND").Total + mCON("DIASO").Total + mCON("DVAA").Total + mCON("SEPVA").Total))

            ' The exempt limit is the daily base times 30 less what EX49 has already taken this
            ' month, floored at zero; 100 * 30 - 2000 leaves 1000.
            VAlesprM = vc_AnualAgui * 30

            VAlesprM = VAlesprM - mANU("EX49").AcumuladoMensual

            VAlesprM = IIf(VAlesprM <= 0, 0, VAlesprM)


            Dim Vales As Double = 0

            Dim exento As Double = 0

            Dim sDia As Double = 0

            ' Base for the per-unit parameters Cp and Sp, which multiply it directly.
            sDia = mCON("01").Total + mCON("02").Total


            ' A captured amount is used as given, with no proportional cap; only its exempt part
            ' is bounded by the monthly limit.
            If mCON("45").Capturado = True Then
                Vales = mCON("45").Cap1
                If Vales > VAlesprM Then
                    exento = VAlesprM
                Else
                    exento = Vales
                End If

            Else
                ' Category C uses the Cp/Cc pair and others use Sp/Sc; exactly one of a pair must
                ' be positive, otherwise Vales stays 0 and nothing is written. The C-type amount
                ' is monthly and prorated, for example 1000 / 30 * 15 = 500.
                If mTRAB.CategoriaFactor.Trim() = "C" Then
                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                        Vales = sDia * gPARAMS02.ValesDespensaCp
                    ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                        Vales = (gPARAMS02.ValesDespensaCc / dias) * diaPagado
                    End If
                Else
                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                        Vales = sDia * gPARAMS02.ValesDespensaSp
                    ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                        Vales = (gPARAMS02.ValesDespensaSc / dias) * diaPagado
                    End If
                End If


                ' Computed amounts are cut to the proportional cap before the exempt split; the
                ' exempt part is then the smaller of the amount and the remaining monthly limit.
                If Vales > VAlesprA Then
                    Vales = VAlesprA
                End If

                If Vales > VAlesprM Then
                    exento = VAlesprM
                Else
                    exento = Vales
                End If

            End If

            ' Only a positive amount writes the concepts, so a zero result keeps any earlier 45,
            ' 49 and PSGR values. PSGR is added to, not set; with Vales 1200 and exento 1000, PSGR
            ' grows by 200.
            If Vales > 0 Then
                mCON("45").Total = Vales
                mCON("49").Total = exento
                mCON("45").Exento = exento
                mCON("PSGR").Total += mCON("45").Total - mCON("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function
    Public Function p_45P_Prevision_Social(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ExentoUMA As Double = IIf(mCON("45P").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Exempt ceiling of UMA_Diario * 30 * 15; a daily value of 100 gives 45000.
            Dim ExentoRegla111 As Double = gPARAMS02.UMA_Diario * 30 * 15


            ' A captured amount is treated as fully taxable.
            If mCON("45P").Capturado = True Then
                mCON("45P").Total = mCON("45P").Cap1
                mCON("45P").Exento = 0
                mCON("45P").Gravado = mCON("45P").Total

            ElseIf mCON("01").Total > 0 And mTRAB.SueldoMensual > 0 Then
                ' Otherwise the amount is the monthly salary less what concept 01 already paid,
                ' exempt up to the ceiling; 20000 - 15000 gives 5000, all exempt. When neither
                ' branch applies, 45P is left untouched.
                mCON("45P").Total = mTRAB.SueldoMensual - mCON("01").Total
                If mCON("45P").Total > ExentoRegla111 Then
                    mCON("45P").Exento = ExentoRegla111
                Else
                    mCON("45P").Exento = mCON("45P").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_45P_Prevision_Social (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function


    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Without a capture the Total computed elsewhere stays; either way the whole amount is
            ' set as taxable.
            If mCON("46").Capturado = True Then
                mCON("46").Total = mCON("46").Cap1
            End If
            mCON("46").Exento = 0
            mCON("46").Gravado = mCON("46").Total - mCON("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a capture sets the Total; Exento and Gravado are not touched here.
            If mCON("890Z").Capturado = True Then
                mCON("890Z").Total = mCON("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("590Z").Capturado = True Then
                mCON("590Z").Total = mCON("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same pattern as concept 46: an optional captured Total, then the whole amount
            ' taxable.
            If mCON("50").Capturado = True Then
                mCON("50").Total = mCON("50").Cap1
            End If
            mCON("50").Exento = 0
            mCON("50").Gravado = mCON("50").Total - mCON("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured deduction also overwrites concept 45, so the perception follows the
            ' captured figure; otherwise 53 copies 45, which must already be calculated.
            If mCON("53").Capturado = True Then
                mCON("53").Total = mCON("53").Cap1
                mCON("45").Total = mCON("53").Cap1
            Else
                mCON("53").Total = mCON("45").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim LimiteInferior, CuotaFija, Excedente, ISR As Double
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            Dim diaspago As Double = 0
            Dim diascredito As Double = 0

            Dim DiasPeriodo As Double = 0


            ' Paid days for this period, less DAUS absences.
            diaspago = mCON("DVIG").Total + mCON("SEPD").Total + mCON("DPEND").Total + mCON("DVAC").Total + mCON("DIASC").Total + mCON("DVAA").Total + mCON("SEPVA").Total - mCON("DAUS").Total
            ' The same day concepts accumulated earlier in the month, so that current plus earlier
            ' days give the span the projection divides by.
            diascredito = mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("DIASC").AcumuladoMensual + mANU("DVAA").AcumuladoMensual + mANU("SEPVA").AcumuladoMensual - mANU("DAUS").AcumuladoMensual

            DiasPeriodo = diaspago + diascredito


            ' Tax is computed only when PGR1 is positive; otherwise IMP1, SUBS and CRED are set to
            ' zero.
            If mCON("PGR1").Total > 0 Then
                Dim mTABLA113 As CLS_TABLAS_IMPUESTOS
                Dim mTABLA114 As CLS_TABLAS_IMPUESTOS
                Dim mTABLA115 As CLS_TABLAS_IMPUESTOS
                Dim BaseISR As Double = 0

                ' At month end the base is the whole month's PGR1 and PSGR, accumulated plus
                ' current. Otherwise the current amount is projected: 5000 over 15 days with
                ' DiasProyecta 30 gives 10000. A zero DiasPeriodo makes the Double division give
                ' Infinity or NaN rather than an exception.
                If mPER.IsMesFin Then
                    BaseISR = mANU("PGR1").AcumuladoMensual + mCON("PGR1").Total + mCON("PSGR").Total + mANU("PSGR").AcumuladoMensual
                Else
                    BaseISR = ((mCON("PGR1").Total + mCON("PSGR").Total) / DiasPeriodo) * DiasProyecta
                End If

                ' A captured PGR1 replaces the base with Cap1 as given, with no projection, after
                ' the base above has been computed.
                If mCON("PGR1").Capturado = True Then
                    mCON("PGR1").Total = mCON("PGR1").Cap1
                    BaseISR = mCON("PGR1").Total
                End If

                mTABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseISR)
                mTABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseISR)
                mTABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseISR)

                ' Bracket formula: Excedente is a percent, so a base of 10000, lower limit 7000,
                ' rate 10 and fixed fee 500 give 3000 * 0.10 + 500 = 800.
                LimiteInferior = mTABLA113.LimiteInferior
                CuotaFija = mTABLA113.CuotaFija
                Excedente = mTABLA113.Excedente / 100
                ISR = ((BaseISR - LimiteInferior) * Excedente) + CuotaFija
                ' At month end the tax already withheld this month is subtracted; otherwise the
                ' projected tax is scaled back to paid days, so 800 / 30 * 15 = 400.
                If mPER.IsMesFin Then
                    ISR = ISR - mANU("IMP1").AcumuladoMensual
                Else
                    ISR = (ISR / DiasProyecta) * diaspago
                End If
                mCON("IMP1").Total = ISR

                If mCON("IMP1").Capturado = True Then
                    mCON("IMP1").Total = mCON("IMP1").Cap1
                End If
                mCON("SUBS").Total = 0

                ' The CuotaFija of the table 115 row for the same base is the credit. At month end
                ' the credit already given is subtracted and the rest is prorated by the period's
                ' Dias; otherwise it is prorated from the projection days.
                Dim Credito As Double = mTABLA115.CuotaFija
                If mPER.IsMesFin Then
                    Credito = (Credito - mANU("CRED").AcumuladoMensual)
                    Credito = (Credito / (mPER.Dias)) * diaspago
                Else
                    Credito = (Credito / DiasProyecta) * diaspago
                End If
                mCON("CRED").Total = Credito
                If mCON("CRED").Capturado = True Then
                    mCON("CRED").Total = mCON("CRED").Cap1
                End If
            Else
                mCON("IMP1").Total = 0
                mCON("SUBS").Total = 0
                mCON("CRED").Total = 0
            End If

            ' The net of tax and credit goes to 51 when positive or to 51A, still negative, when
            ' negative; an exact zero leaves both as they were.
            Dim DEVOL As Double = mCON("IMP1").Total - mCON("CRED").Total

            If DEVOL > 0 Then
                mCON("51").Total = DEVOL
                mCON("51A").Total = 0

            ElseIf DEVOL < 0 Then

                mCON("51").Total = 0
                mCON("51A").Total = DEVOL
            End If

            'APLICAR DEVOLUCION DE ISR
            If mPER.IsMesFin And mCON("PERC").Total > 0 Then
                ' This block runs only at month end with positive PERC. DiasCred adds current and
                ' accumulated days and subtracts DAUS and the absolute value of DINCAP, which may
                ' be stored negative.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                Dim DiasCred As Double = 0

                DiasCred = DiasCred + mCON("DVIG").Total + mCON("SEPD").Total + mCON("DPEND").Total + mCON("DVAC").Total - (mCON("DAUS").Total + IIf(mCON("DINCAP").Total < 0, mCON("DINCAP").Total * -1, mCON("DINCAP").Total))
                DiasCred = DiasCred + mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual + mANU("DVAC").AcumuladoMensual - (mANU("DAUS").AcumuladoMensual + IIf(mANU("DINCAP").AcumuladoMensual < 0, mANU("DINCAP").AcumuladoMensual * -1, mANU("DINCAP").AcumuladoMensual))

                ' With the refund flag and a negative IMP1, concept 800 receives the positive
                ' amount and 51A the credit prorated by DiasCred over the month's days, as a
                ' negative value.
                If mTRAB.Aplica_Dev_ISR And mCON("IMP1").Total < 0 Then
                    mCON("800").Total = mCON("IMP1").Total * -1
                    mCON("51").Total = 0
                    mCON("51A").Total = (((mCON("CRED").Total / DiasMes) * DiasCred)) * -1
                    If mCON("PERC").Total <= 0 Then
                        mCON("IMP1").Total = 0
                        mCON("CRED").Total = 0
                        mCON("800").Total = 0
                    End If
                ElseIf Not mTRAB.Aplica_Dev_ISR And mCON("IMP1").Total < 0 Then
                    ' Without the flag a negative IMP1 clears the tax, the credit and both net
                    ' concepts.
                    mCON("IMP1").Total = 0
                    mCON("CRED").Total = 0
                    mCON("51").Total = 0
                    mCON("51A").Total = 0
                End If
            End If

            ' Captures are applied last and each clears the other; if both are captured, 51A wins
            ' because it is checked second.
            If mCON("51").Capturado = True Then
                mCON("51").Total = mCON("51").Cap1
                mCON("51A").Total = 0
            End If

            If mCON("51A").Capturado = True Then
                mCON("51").Total = 0
                mCON("51A").Total = mCON("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim LimiteInferior, CuotaFija, Excedente, ISR As Double
            Dim mTABLA113 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA112 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA115 As CLS_TABLAS_IMPUESTOS

            ' Number of periods left in the month, counting the current one, at least 1; 4 periods
            ' with the current one second give 3.
            Dim Sec As Integer = mPER.SecuenciasMes - mPER.SecuenciaActual + 1

            If Sec <= 0 Then Sec = 1

            Dim TotalISR As Double = 0
            If mCON("PGR1").Capturado = True Then
                mCON("PGR1").Total = mCON("PGR1").Cap1
                TotalISR = mCON("PGR1").Total
            Else
                ' Month income is projected as if the remaining periods repeat this one: 2000 * 3
                ' + 2000 accumulated = 8000. A captured PGR1 is used as the month figure directly.
                TotalISR = (mCON("PGR1").Total * Sec) + mANU("PGR1").AcumuladoMensual
            End If


            If mCON("PGR1").Total > 0 Then
                mTABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalISR)
                mTABLA112 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalISR)
                mTABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalISR)

                If mCON("IMP1").Capturado = True Then
                    mCON("IMP1").Total = mCON("IMP1").Cap1
                Else
                    LimiteInferior = mTABLA113.LimiteInferior
                    CuotaFija = mTABLA113.CuotaFija
                    Excedente = (mTABLA113.Excedente / 100)
                    ISR = ((TotalISR - LimiteInferior) * Excedente) + CuotaFija

                    ' Monthly tax minus tax already withheld this month; the credit below follows
                    ' the same pattern.
                    mCON("IMP1").Total = ISR - mANU("IMP1").AcumuladoMensual

                End If

                If mCON("CRED").Capturado = True Then
                    mCON("CRED").Total = mCON("CRED").Cap1
                Else
                    Dim CSub As Double = mTABLA115.CuotaFija

                    mCON("CRED").Total = CSub - mANU("CRED").AcumuladoMensual
                End If


                ' What remains is spread evenly over the remaining periods; captured IMP1 and CRED
                ' are divided by Sec too, so a capture stands for the month's remainder.
                mCON("IMP1").Total = mCON("IMP1").Total / Sec
                mCON("CRED").Total = mCON("CRED").Total / Sec
            Else
                mCON("IMP1").Total = 0
                mCON("CRED").Total = 0
                mCON("SUBS").Total = 0
            End If

            ' The same net split and capture rules as in d_51_ISPT_.
            Dim DIFERENCIAISR As Double = mCON("IMP1").Total - mCON("CRED").Total

            If DIFERENCIAISR > 0 Then
                mCON("51").Total = DIFERENCIAISR
                mCON("51A").Total = 0

            ElseIf DIFERENCIAISR < 0 Then
                mCON("51").Total = 0
                mCON("51A").Total = DIFERENCIAISR
            End If


            If mCON("51").Capturado = True Then
                mCON("51").Total = mCON("51").Cap1
                mCON("51A").Total = 0
            End If
            If mCON("51A").Capturado = True Then
                mCON("51A").Total = mCON("51A").Cap1
                mCON("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            ' The whole calculation is done by MOD_FUNCIONES, with Operacion passed through
            ' unchanged.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured amount sets the Total; exempt and taxable are both zeroed.
            If mCON("51C").Capturado = True Then
                mCON("51C").Total = mCON("51C").Cap1
            End If
            mCON("51C").Exento = 0
            mCON("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same pattern as 51C.
            If mCON("51D").Capturado = True Then
                mCON("51D").Total = mCON("51D").Cap1
            End If
            mCON("51D").Exento = 0
            mCON("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim base As New CLS_IMPUESTOS
        Dim baseFaltas As New CLS_IMPUESTOS
        Dim baseVacaciones As New CLS_IMPUESTOS
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' SDIARIO_481 is the daily salary times 30, and base.ISPT is the tax on that month
            ' salary alone, used as the reference for each increment below.
            Dim DiasCalculo As Integer = 30

            'Calculos anticipados
            Dim SDIARIO_481 As Double = mTRABAJADOR.SueldoDiario * DiasCalculo


            base.CalculoReglamento113SinSubsEmp_(SDIARIO_481)

            'Calculos para el concepto 51B Subsidio al empleo por regla 86 -------------------------------
            Dim ISR_51B As Double   'Impuesto
            Dim ISR_51Bb As Double  'Impuesto
            Dim AUX1_51B As Double  'Acumulador
            Dim AUX2_51B As Double  'Determina ISR 31 / 28
            Dim AUX3_51B As Double  'ISR_51B FAL(+) VAC(-)

            'Calculos para el concepto 21 Vacaciones por regla 86 -------------------------------
            Dim ISR_21 As Double 'Impuesto
            Dim ISR_21B As Double 'Impuesto
            Dim AUX1_21B As Double 'Acumulador
            Dim AUX2_21B As Double  'Determina ISR 31 / 28
            Dim AUX3_21 As Double 'ISR_21
            Dim Sueldo As Double 'Sueldo

            'Calculos para el concepto 29 Otras percepciones por regla 86 -------------------------------
            Dim ISR_29 As Double 'Impuesto
            Dim ISR_29B As Double 'Impuesto
            Dim AUX1_29B As Double 'Acumulador
            Dim AUX2_29B As Double 'Determina ISR 31 / 28
            Dim AUX3_29 As Double 'ISR_29

            'FALTAS '-------------------------------
            Select Case mCON("30").Reglamento

                Case 86
                    ' The part for concept 30 spreads its taxable amount as a 365-day figure over
                    ' 30 days, taxes salary plus that share, and takes the rise over base.ISPT.
                    ' The rise divided by the share is a rate applied to the whole amount: 36500
                    ' gives a share of 3000, a rise of 300 gives 0.10, so 3650. A zero share gives
                    ' 0 and avoids the division.
                    If mCON("51B").Capturado Then
                        ISR_51B = mCON("51B").Cap1
                    Else
                        AUX1_51B = mCON("30").Total - mCON("EX30").Total
                        AUX2_51B = (AUX1_51B / 365) * DiasCalculo
                        Sueldo = SDIARIO_481 + AUX2_51B
                        baseFaltas.CalculoReglamento113SinSubsEmp_(Sueldo)
                        AUX3_51B = baseFaltas.ISPT - base.ISPT
                        If AUX2_51B <> 0 Then
                            ISR_51Bb = AUX3_51B / AUX2_51B
                            ISR_51B = AUX1_51B * ISR_51Bb
                        Else
                            ISR_51B = 0
                        End If
                        ' When 890Z or 590Z is captured and either Cap1 is nonzero, this part is
                        ' dropped.
                        If (mCON("890Z").Capturado = True Or mCON("590Z").Capturado = True) And (mCON("890Z").Cap1 <> 0 Or mCON("590Z").Cap1 <> 0) Then
                            ISR_51B = 0
                        End If
                    End If
                Case Else
                    ISR_51B = 0
            End Select

            'VACACIONES '----------------------------
            Select Case mCON("21").Reglamento

                Case 86
                    ' Same method for concept 21, using its amount less EX21.
                    AUX1_21B = mCON("21").Total - mCON("EX21").Total
                    AUX2_21B = (AUX1_21B / 365) * DiasCalculo
                    Sueldo = (SDIARIO_481 + AUX2_21B)
                    baseVacaciones.CalculoReglamento113SinSubsEmp_(Sueldo)
                    AUX3_21 = baseVacaciones.ISPT - base.ISPT

                    If AUX2_21B <> 0 Then
                        ISR_21B = AUX3_21 / AUX2_21B
                        ISR_21 = AUX1_21B * ISR_21B
                    Else
                        ISR_21 = 0
                    End If
                Case Else
                    ISR_21 = 0
            End Select


            Select Case mCON("29").Reglamento

                Case 86
                    ' Concept 29 uses its full Total with no exempt part subtracted, and reuses
                    ' baseVacaciones, whose ISPT is recalculated here.
                    AUX1_29B = mCON("29").Total
                    AUX2_29B = (AUX1_29B / 365) * DiasCalculo
                    Sueldo = (SDIARIO_481 + AUX2_29B)
                    baseVacaciones.CalculoReglamento113SinSubsEmp_(Sueldo)
                    AUX3_29 = baseVacaciones.ISPT - base.ISPT

                    If AUX2_29B <> 0 Then
                        ISR_29B = AUX3_29 / AUX2_29B
                        ISR_29 = AUX1_29B * ISR_29B
                    Else
                        ISR_29 = 0
                    End If
                Case Else
                    ISR_29 = 0
            End Select


            ' A captured 51B overrides the sum; otherwise the three parts are added and a negative
            ' total becomes 0.
            If mCON("51B").Capturado = True Then
                mCON("51B").Total = mCON("51B").Cap1
            Else
                mCON("51B").Total = ISR_51B + ISR_21 + ISR_29
                If mCON("51B").Total < 0 Then mCON("51B").Total = 0
            End If


            ' In periods flagged IsEspecial but not IsEspecial2 the regular tax concepts are
            ' zeroed.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON("51A").Total = 0
                mCON("51").Total = 0
                mCON("IMP1").Total = 0
                mCON("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim conc51D As CLS_CONCEPTO = mCONCEPTOS("51D")
            ' A captured 51D becomes an adjustment: a negative Cap1 goes to 890Z as a positive
            ' amount (-500 gives 500), a positive one to 590Z, and zero to neither.
            If conc51D.Capturado Then
                If conc51D.Cap1 <> 0 Then

                    If conc51D.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = conc51D.Cap1 * (-1)
                    ElseIf conc51D.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = conc51D.Cap1
                    End If

                End If

                ' 51D is then reset and marked not captured, so later code no longer finds the
                ' captured value.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

End Class
