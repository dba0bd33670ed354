' Computes the income-tax withholding concepts of one worker for one payroll period and writes
' every result into the concept collection passed in; the functions never set a return value. Four
' alternative methods derive a taxable base from the gross concept PGR1 and look it up in the
' tables returned by GetTablaImpuestos113, 114 and 115. Tax is (base − LimiteInferior) ×
' Excedente% + CuotaFija, and credit is the 115 table's CuotaFija. The two are netted into "51"
' when positive or "51A" when negative. Monthly accumulations in the ANUALES collection let
' non-final periods prorate and the month's final period settle the balance. Manual captures
' (Capturado, Cap1 to Cap3) override computed totals, and later override blocks win over earlier
' ones, so their order matters.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_INTERFACES
Imports System.Math
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_DRYCLEAN : Implements I_FORMULARIO

    ' **************************************************************************************************** 
#Region " IMPUESTO SOBRE LA RENTA - Subsidio al empleo "

    ''' <summary>
    ''' Projects the month's gross as already paid plus accumulated plus daily salary times the
    ''' remaining days, taxes that monthly figure, then withholds only this period's share by days.
    ''' The final period of the month instead settles the monthly tax minus what was already
    ''' withheld.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, _
                                                       mPERIODO As CLS_PERIODO, _
                                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch block can still read the worker's Clave for its
        ' message.
        Dim MyTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            MyTRABAJADOR = mTRABAJADOR
            Dim MyCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MyPERIODO As CLS_PERIODO = mPERIODO
            Dim MyANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim tli, tcf, texc, tisr, tsub, txus, ti_ As Double

            ' APLICAR SUBSIDIO AL_EMPLEO POR QUINCENA Y RESTARLE EL MENSUAL
            Dim ND As Double = MyPERIODO.SecuenciasMes - MyPERIODO.SecuenciaActual + 1 ' NUMERO DE SECUENCIAS POR DELANTE DEL PRESENTE
            ' Clamps ND to at least 1 when the current sequence runs past the month's count, so
            ' the day projections below never become negative.
            If ND <= 0 Then ND = 1
            ' SEMANAL periods count 7 days and every other category counts 15. The rest of this
            ' method only acts on SEMANAL and QUINCENAL.
            Dim DPToap As Integer = IIf(MyPERIODO.Categoria = "SEMANAL", 7, 15)
            ' Projected days are zero in the final period. Otherwise one period is removed on the
            ' next line because PGR1 already covers the current period. For example, weekly with
            ' ND 3 gives 21, then 14.
            Dim DiasProy As Double = IIf(MyPERIODO.IsMesFin, 0, ND * DPToap)
            If DiasProy > 0 Then DiasProy -= DPToap
            ' DiasIsr keeps the current period (weekly with ND 3 gives 21) and is the divisor for
            ' prorating. It is zero only in the final period, whose branches never divide by it.
            Dim DiasIsr As Double = IIf(MyPERIODO.IsMesFin, 0, ND * DPToap)
            ' Number of days in the month measured in periods. For example, 4 weekly sequences
            ' give 28. It is used only for the final-period rescale of 51A.
            Dim DMSUBS As Integer = MyPERIODO.SecuenciasMes * DPToap

            ' DVTS_1 is the number of days paid in this period, taken from DVIG, SEPD and DVAC.
            Dim DVTS_1 = MyCONCEPTOS("DVIG").Total _
                        + MyCONCEPTOS("SEPD").Total _
                        + MyCONCEPTOS("DVAC").Total

            ' DVTS adds the month's accumulated days to DVTS_1 and is rounded by CInt. Below it is
            ' only tested with DVTS + DVTS_1 <> 0, so that a worker with no days at all gets zero
            ' tax and credit.
            Dim DVTS = CInt(DVTS_1 _
                        + MyANUALES("DVIG").AcumuladoMensual _
                        + MyANUALES("SEPD").AcumuladoMensual _
                        + MyANUALES("DVAC").AcumuladoMensual)

            Dim TG As Double

            ' A manual PGR1 capture replaces the gross with Cap1 and uses it alone as the monthly
            ' base, with no accumulation and no projection.
            If MyCONCEPTOS("PGR1").Capturado = True Then
                ' CAPTURA MANUAL
                MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap1
                TG = MyCONCEPTOS("PGR1").Total
            Else
                ' Builds the projected monthly gross. For example, current 1500, accumulated 3000,
                ' SueldoDiario 200 and DiasProy 14 give 7300.
                TG = MyCONCEPTOS("PGR1").Total + MyANUALES("PGR1").AcumuladoMensual + MyTRABAJADOR.SueldoDiario * DiasProy
            End If

            'ISR I
            If MyCONCEPTOS("PGR1").Total > 0 Then

                Dim TablaISRI As CLS_TABLAS_IMPUESTOS
                Dim TablaISRSS As CLS_TABLAS_IMPUESTOS
                Dim TablaISRC As CLS_TABLAS_IMPUESTOS

                ' All three tables are chosen by the same projected monthly base TG, so tax and
                ' credit come from the same bracket position.
                TablaISRI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TG)
                TablaISRSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TG)
                TablaISRC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TG)

                If MyCONCEPTOS("IMP1").Capturado = True Then
                    ' CAPTURA MANUAL
                    MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap1
                Else


                    ' PRIMERAQUINCENA DEL MES

                    tli = TablaISRI.LimiteInferior
                    tcf = TablaISRI.CuotaFija
                    texc = TablaISRI.Excedente / 100
                    ' Excedente is stored as a percentage, hence the division by 100. For example,
                    ' TG 7300, LimiteInferior 6000, Excedente 10 and CuotaFija 300 give 430.
                    tisr = (TG - tli) * texc + tcf


                    ' In a weekly non-final period, the monthly tax left after the accumulated
                    ' IMP1 is spread over the remaining days and multiplied by this period's days.
                    ' For example, (430 − 100) / 21 × 7 = 110. Categories other than SEMANAL and
                    ' QUINCENAL leave IMP1 unchanged.
                    If MyPERIODO.Categoria = "SEMANAL" Then
                        If MyPERIODO.IsMesFin Then
                            If DVTS + DVTS_1 <> 0 Then
                                MyCONCEPTOS("IMP1").Total = tisr - MyANUALES("IMP1").AcumuladoMensual
                            Else
                                MyCONCEPTOS("IMP1").Total = 0
                            End If
                        Else
                            ' MES NORMAL()
                            If DVTS + DVTS_1 <> 0 Then
                                MyCONCEPTOS("IMP1").Total = (tisr - MyANUALES("IMP1").AcumuladoMensual) / DiasIsr * (DVTS_1)
                            Else
                                MyCONCEPTOS("IMP1").Total = 0
                            End If
                        End If
                    End If

                    ' In a quincenal non-final period, the whole monthly tax is spread over
                    ' DiasIsr without subtracting the accumulated IMP1. In the final period it
                    ' matches the weekly rule: monthly tax minus the accumulated IMP1.
                    If MyPERIODO.Categoria = "QUINCENAL" Then
                        If MyPERIODO.IsMesFin Then
                            If DVTS + DVTS_1 <> 0 Then
                                MyCONCEPTOS("IMP1").Total = tisr - MyANUALES("IMP1").AcumuladoMensual
                            Else
                                MyCONCEPTOS("IMP1").Total = 0
                            End If
                        Else
                            ' MES NORMAL
                            If DVTS + DVTS_1 <> 0 Then
                                MyCONCEPTOS("IMP1").Total = tisr / DiasIsr * (DVTS_1)
                            Else
                                MyCONCEPTOS("IMP1").Total = 0
                            End If
                        End If
                    End If
                End If

                If MyCONCEPTOS("CRED").Capturado = True Then
                    ' CAPTURA MANUAL
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap1
                Else

                    ' The credit is the 115 table's fixed fee for the projected monthly base. It
                    ' is prorated with the same weekly and quincenal split as IMP1.
                    txus = TablaISRC.CuotaFija

                    If txus > 0 Then

                        ' PRIMERAQUINCENA DEL MES

                        If MyPERIODO.Categoria = "SEMANAL" Then
                            If MyPERIODO.IsMesFin Then
                                If DVTS + DVTS_1 <> 0 Then
                                    MyCONCEPTOS("CRED").Total = txus - MyANUALES("CRED").AcumuladoMensual
                                Else
                                    MyCONCEPTOS("CRED").Total = 0
                                End If
                            Else
                                ' MES NORMAL
                                If DVTS + DVTS_1 <> 0 Then
                                    MyCONCEPTOS("CRED").Total = (txus - MyANUALES("CRED").AcumuladoMensual) / DiasIsr * (DVTS_1)
                                Else
                                    MyCONCEPTOS("CRED").Total = 0
                                End If
                            End If
                        End If

                        If MyPERIODO.Categoria = "QUINCENAL" Then
                            If MyPERIODO.IsMesFin Then
                                If DVTS + DVTS_1 <> 0 Then
                                    MyCONCEPTOS("CRED").Total = txus - MyANUALES("CRED").AcumuladoMensual
                                Else
                                    MyCONCEPTOS("CRED").Total = 0
                                End If
                            Else
                                ' MES NORMAL
                                If DVTS + DVTS_1 <> 0 Then
                                    MyCONCEPTOS("CRED").Total = (txus / DiasIsr) * (DVTS_1)
                                Else
                                    MyCONCEPTOS("CRED").Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' When the bracket grants no credit, CRED is set to zero. Any credit
                        ' already given this month is then reversed as a negative CRED. For
                        ' example, an accumulated 50 gives −50, which raises the net tax by 50.
                        MyCONCEPTOS("CRED").Total = 0
                        ' CORRECION AL SALDO DE SUBSIDIO
                        If MyANUALES("CRED").AcumuladoMensual > 0 Then
                            MyCONCEPTOS("CRED").Total = MyANUALES("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If 'If MyCONCEPTOS("CRED").Capturado
            Else
                ' With no gross this period, both tax and credit are zero, so the net tax below is
                ' zero.
                MyCONCEPTOS("IMP1").Total = 0
                MyCONCEPTOS("CRED").Total = 0
            End If

            ' A net of exactly zero matches neither branch below, so 51 and 51A keep whatever
            ' totals they already held.
            ti_ = MyCONCEPTOS("IMP1").Total - (MyCONCEPTOS("CRED").Total)

            If ti_ > 0 Then
                MyCONCEPTOS("51").Total = ti_
                MyCONCEPTOS("51A").Total = 0
            ElseIf ti_ < 0 Then
                MyCONCEPTOS("51").Total = 0
                MyCONCEPTOS("51A").Total = ti_
            End If

            ' Outside the final period, a negative net is not paid out. The credit is capped to
            ' the tax so the two cancel. For example, IMP1 80 and CRED 120 give 51A −40, which
            ' becomes 0 with CRED 80.
            If MyPERIODO.IsMesFin = False And MyCONCEPTOS("51A").Total <> 0 Then
                MyCONCEPTOS("51").Total = 0
                MyCONCEPTOS("51A").Total = 0
                MyCONCEPTOS("CRED").Total = MyCONCEPTOS("IMP1").Total

            End If

            ' In the final period, the negative balance is scaled by the month's worked days over
            ' DMSUBS. For example, −40 × (14 accumulated + 7 current) / 28 = −30. The accumulated
            ' DVAC is not part of this numerator.
            If MyPERIODO.IsMesFin = True And MyCONCEPTOS("51A").Total < 0 Then
                MyCONCEPTOS("51A").Total = (MyCONCEPTOS("51A").Total / DMSUBS * (MyANUALES("DVIG").AcumuladoMensual + MyANUALES("SEPD").AcumuladoMensual + DVTS_1))
            End If

            ' CAPTURA MANUAL
            If MyCONCEPTOS("51").Capturado = True Then
                ' The first nonzero of Cap1, Cap2 and Cap3 wins. If all three are zero, the
                ' computed 51 stays, but 51A is zeroed anyway.
                If MyCONCEPTOS("51").Cap1 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap1
                ElseIf MyCONCEPTOS("51").Cap2 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap2
                ElseIf MyCONCEPTOS("51").Cap3 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap3
                End If
                MyCONCEPTOS("51A").Total = CDbl(0)
            End If

            ' This runs after the 51 capture, so if both are captured, 51A wins and 51 ends at
            ' zero.
            If MyCONCEPTOS("51A").Capturado = True Then
                If MyCONCEPTOS("51A").Cap1 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap1
                ElseIf MyCONCEPTOS("51A").Cap2 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap2
                ElseIf MyCONCEPTOS("51A").Cap3 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap3
                End If
                MyCONCEPTOS("51").Total = CDbl(0)
            End If

        Catch ex As Exception
            ' Shows the worker key with the error, then rethrows so the caller still sees the
            ' failure.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & MyTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Taxes the period on a fixed-length month. The period's gross is scaled up to DiasProy days,
    ''' taxed, and the result is scaled back to the days paid. The period and ANUALES arguments are
    ''' not read, so there is no carry-over between periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR As CLS_TRABAJADORc, _
                                                   mPERIODO As CLS_PERIODO, _
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim MyTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            MyTRABAJADOR = mTRABAJADOR
            Dim MyCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim tli, tcf, texc, tisr, tsub, txus, ti_ As Double
            Dim tg_ANUAL, tgm_, tisr_ANUAL, txus_ANUAL As Double
            ' COJEMOS EL MES COMPLETO 365 / 12
            Dim DiasProy As Double = gPARAMS02.DiasProyecta
            Dim DiasIsr As Double
            ' DvDsTs is the number of days this period's tax and credit are prorated over.
            Dim DvDsTs As Double ' DIAS QUE SE VAN A CALCULAR ISR Y SUBS

            'TGM.SUELDO + DVIG.DIAS + DPEND.DIAS + DVAC+SEPD.D
            DvDsTs = MyCONCEPTOS("DVIG").Total _
                    + MyCONCEPTOS("DPEND").Total _
                    + MyCONCEPTOS("DVAC").Total _
                    + MyCONCEPTOS("DIASC").Total _
                    + MyCONCEPTOS("SEPD").Total _
                    + MyCONCEPTOS("DFXV").Total
            ' Absences reduce the prorating days. For example, 15 vigent days with 2 absences
            ' leave 13.
            DvDsTs -= MyCONCEPTOS("DAUS").Total

            'ISR I
            If MyCONCEPTOS("PGR1").Total > 0 Then

                Dim TablaISRI As CLS_TABLAS_IMPUESTOS
                Dim TablaISRSS As CLS_TABLAS_IMPUESTOS
                Dim TablaISRC As CLS_TABLAS_IMPUESTOS

                ' The monthly base is the gross per day times the projected month. For example,
                ' 3000 / 15 × 30 = 6000. It is zero when there are no positive days, which keeps
                ' the division safe.
                DiasIsr = IIf(DvDsTs > 0, (MyCONCEPTOS("PGR1").Total / DvDsTs) * DiasProy, 0)
                ' A captured PGR1 replaces both the gross and the monthly base directly, with no
                ' day scaling. The first nonzero Cap wins.
                If MyCONCEPTOS("PGR1").Cap1 <> 0 Then
                    MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap1
                    DiasIsr = MyCONCEPTOS("PGR1").Total
                ElseIf MyCONCEPTOS("PGR1").Cap2 <> 0 Then
                    MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap2
                    DiasIsr = MyCONCEPTOS("PGR1").Total
                ElseIf MyCONCEPTOS("PGR1").Cap3 <> 0 Then
                    MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap3
                    DiasIsr = MyCONCEPTOS("PGR1").Total
                End If

                TablaISRI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(DiasIsr)
                TablaISRSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(DiasIsr)
                TablaISRC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(DiasIsr)

                tli = TablaISRI.LimiteInferior
                tcf = TablaISRI.CuotaFija
                texc = TablaISRI.Excedente / 100
                tisr = (DiasIsr - tli) * texc + tcf
                ' The monthly tax is brought back to the days paid. For example, 600 / 30 × 15 =
                ' 300.
                tisr = (tisr / DiasProy) * DvDsTs

                ' FORMA ANTIGUA DE SACAR EL DE CAPCAPTURA MANUAL
                MyCONCEPTOS("IMP1").Total = tisr

                ' CAPTURA MANUAL
                If MyCONCEPTOS("IMP1").Capturado = True Then
                    ' A captured IMP1 replaces the prorated tax with the first nonzero Cap. If all
                    ' Caps are zero, the computed value stays.
                    If MyCONCEPTOS("IMP1").Cap1 <> 0 Then
                        MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap1
                    ElseIf MyCONCEPTOS("IMP1").Cap2 <> 0 Then
                        MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap2
                    ElseIf MyCONCEPTOS("IMP1").Cap3 <> 0 Then
                        MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap3
                    End If
                End If

                ' This method grants no SUBS. The credit is prorated like the tax: the monthly
                ' CuotaFija / DiasProy × DvDsTs.
                MyCONCEPTOS("SUBS").Total = CDbl(0)
                txus = TablaISRC.CuotaFija
                txus = (txus / DiasProy) * DvDsTs
                ' The CRED override below takes the first nonzero Cap without checking the
                ' Capturado flag.
                MyCONCEPTOS("CRED").Total = txus
                ' TOTAL DEL MES

                ' CAPTURA MANUAL
                If MyCONCEPTOS("CRED").Cap1 <> 0 Then
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap1
                ElseIf MyCONCEPTOS("CRED").Cap2 <> 0 Then
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap2
                ElseIf MyCONCEPTOS("CRED").Cap3 <> 0 Then
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap3
                End If
            Else
                MyCONCEPTOS("IMP1").Total = 0
                MyCONCEPTOS("SUBS").Total = 0
                MyCONCEPTOS("CRED").Total = 0
            End If

            ' A net of exactly zero leaves 51 and 51A untouched.
            ti_ = MyCONCEPTOS("IMP1").Total - (MyCONCEPTOS("SUBS").Total + MyCONCEPTOS("CRED").Total)

            If ti_ > 0 Then
                MyCONCEPTOS("51").Total = ti_
                MyCONCEPTOS("51A").Total = 0
            ElseIf ti_ < 0 Then
                MyCONCEPTOS("51").Total = 0
                MyCONCEPTOS("51A").Total = ti_
            End If

            ' CAPTURA MANUAL
            If MyCONCEPTOS("51").Capturado = True Then
                ' Capturing 51 always clears 51A, even when every Cap is zero and 51 keeps its
                ' computed value.
                MyCONCEPTOS("51A").Total = CDbl(0)
                If MyCONCEPTOS("51").Cap1 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap1
                ElseIf MyCONCEPTOS("51").Cap2 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap2
                ElseIf MyCONCEPTOS("51").Cap3 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap3
                End If
            End If

            ' 29-MAR-202 NUEVO PARA MODIFICAR 51A
            ' TOMADO DE LA TLS_PERSONALc   Me.Get_51A()
            If MyCONCEPTOS("51A").Capturado = True Then
                ' Processed after 51, so a captured 51A clears 51 and prevails.
                MyCONCEPTOS("51").Total = CDbl(0)
                If MyCONCEPTOS("51A").Cap1 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap1
                ElseIf MyCONCEPTOS("51A").Cap2 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap2
                ElseIf MyCONCEPTOS("51A").Cap3 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' Reports the worker key and rethrows.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & MyTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Withholds the difference between the tax on the projected month and the tax on what was paid
    ''' before the projection, and does the same for the credit. The final period settles the
    ''' monthly totals against the ANUALES accumulations. Later adjustments depend on whether
    ''' earlier days exist this month, on TipoNomina and on MES_COMPLETO.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim MyTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            MyTRABAJADOR = mTRABAJADOR
            Dim MyCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MyPERIODO As CLS_PERIODO = mPERIODO
            Dim MyANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim li, cf, exc, ISPT1, TCT, TCTANT, TCTMES, TACT, TACTANT, TACTMES As Double

            ' APLICAR SUBSIDIO AL_EMPLEO POR QUINCENA Y RESTARLE EL MENSUAL
            Dim ND As Integer = MyPERIODO.SecuenciasMes - MyPERIODO.SecuenciaActual + 1 ' NUMERO DE SECUENCIAS POR DELANTE DEL PRESENTE

            ' DVT counts this period's days. DVTSMES counts only the days accumulated earlier in
            ' the month, so zero marks the first paid period of the month.
            Dim DVT = CInt(MyCONCEPTOS("DVIG").Total _
                            + MyCONCEPTOS("SEPD").Total _
                            + MyCONCEPTOS("DVAC").Total)

            Dim DVTS = CInt(DVT _
                            + MyANUALES("DVIG").AcumuladoMensual _
                            + MyANUALES("SEPD").AcumuladoMensual _
                            + MyANUALES("DVAC").AcumuladoMensual)

            Dim DVTSMES = CInt(MyANUALES("DVIG").AcumuladoMensual _
                            + MyANUALES("SEPD").AcumuladoMensual _
                            + MyANUALES("DVAC").AcumuladoMensual)

            If ND <= 0 Then ND = 1

            Dim DPToap As Integer = IIf(MyPERIODO.Categoria = "SEMANAL", 7, 15)

            ' Unlike the first method, the projection keeps the current period. For example,
            ' weekly with ND 3 gives 21 days. It is zero in the final period.
            Dim DiasProy As Integer = IIf(MyPERIODO.IsMesFin, 0, ND * DPToap)

            ' Number of days in the month in periods, such as 4 × 7 = 28. It is the divisor of
            ' every DVT/DMNORM rescale below.
            Dim DMNORM As Integer = MyPERIODO.SecuenciasMes * DPToap

            ' TCT is the projected monthly gross. For example, 1500 + 3000 + 200 × 21 = 8700.
            TCT = MyCONCEPTOS("PGR1").Total _
                        + MyANUALES("PGR1").AcumuladoMensual _
                        + MyTRABAJADOR.SueldoDiario * DiasProy

            ' TCTANT is the gross without projection (1500 + 3000 = 4500), so the tax difference
            ' between the two bases isolates the projected part.
            TCTANT = MyCONCEPTOS("PGR1").Total _
                        + MyANUALES("PGR1").AcumuladoMensual

            Dim MES_COMPLETO As Boolean = False


            If MyCONCEPTOS("PGR1").Total > 0 Then
                Dim TablaISR, TablaISR1, TablaISR2 As CLS_TABLAS_IMPUESTOS
                TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TCT)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TCT)
                TablaISR1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TCT)

                li = TablaISR.LimiteInferior
                cf = TablaISR.CuotaFija
                exc = TablaISR.Excedente / 100
                ISPT1 = (TCT - li) * exc + cf

                ' The credit is the 115 table's fixed fee for the projected base.
                TACT = TablaISR1.CuotaFija

                ' MES_COMPLETO is set when the projected monthly tax exceeds the credit. It
                ' decides the negative-net branch at month end.
                Dim CALCULO = ISPT1 - TACT

                ' NUEVA LOGICA
                ' PARA RESTAR EL PRIMER MES

                Dim A As Double = MyANUALES("IMP1").AcumuladoMensual
                Dim B As Double = MyANUALES("CRED").AcumuladoMensual

                If CALCULO > 0 Then
                    MES_COMPLETO = True
                End If

                ' In a non-final period, IMP1 and CRED are the differences between the TCT and
                ' TCTANT results. For example, tax 520 on 8700 and 250 on 4500 give IMP1 270.
                If MyPERIODO.IsMesFin = False Then

                    TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TCTANT)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TCTANT)
                    TablaISR2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TCTANT)

                    li = TablaISR.LimiteInferior
                    cf = TablaISR.CuotaFija
                    exc = TablaISR.Excedente / 100
                    Dim ISPT2 = (TCTANT - li) * exc + cf


                    TACTANT = TablaISR2.CuotaFija

                    MyCONCEPTOS("IMP1").Total = (ISPT1 - ISPT2)
                    MyCONCEPTOS("CRED").Total = (TACT - TACTANT)
                    MyCONCEPTOS("SUBS").Total = 0

                    ' LA SACAMOS COMO UN INVERSO PROPORCIONAL

                Else
                    ' MES FIN

                    MyCONCEPTOS("IMP1").Total = (ISPT1 - MyANUALES("IMP1").AcumuladoMensual)
                    ' In the final period, the monthly tax and credit are settled against the
                    ' amounts accumulated earlier.
                    MyCONCEPTOS("CRED").Total = (TACT - MyANUALES("CRED").AcumuladoMensual)
                    MyCONCEPTOS("SUBS").Total = 0

                End If

                ' CAPTURA MANUAL
                If MyCONCEPTOS("IMP1").Capturado = True Then
                    ' A captured IMP1 takes the first nonzero Cap.
                    If MyCONCEPTOS("IMP1").Cap1 <> 0 Then
                        MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap1
                    ElseIf MyCONCEPTOS("IMP1").Cap2 <> 0 Then
                        MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap2
                    ElseIf MyCONCEPTOS("IMP1").Cap3 <> 0 Then
                        MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap3
                    End If
                End If

                ' The CRED override is applied whenever a Cap is nonzero, regardless of Capturado.
                If MyCONCEPTOS("CRED").Cap1 <> 0 Then
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap1
                ElseIf MyCONCEPTOS("CRED").Cap2 <> 0 Then
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap2
                ElseIf MyCONCEPTOS("CRED").Cap3 <> 0 Then
                    MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap3
                End If
            Else
                MyCONCEPTOS("IMP1").Total = 0
                MyCONCEPTOS("CRED").Total = 0
                MyCONCEPTOS("SUBS").Total = 0
            End If

            ' ************************************************* AJUSTES

            If DVTSMES = 0 Then
                ' In the month's first paid period, tax and credit are scaled to the days actually
                ' paid. For example, 270 / 28 × 7 = 67.5.
                MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Total / DMNORM * DVT
                MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Total / DMNORM * DVT
            End If

            ' ti_ is the net tax. A net of zero matches neither branch below and leaves 51 and 51A
            ' untouched.
            Dim ti_ = MyCONCEPTOS("IMP1").Total - MyCONCEPTOS("CRED").Total

            ' FIN DE MES PARA SACAR EL AJUSTE ANUAL
            ' PERO QUE DIFERENCIE LAS CAPTURADAS Y LAS AUTOMATICAS EN CADA MES
            If ti_ > 0 Then
                ' At month end for TipoNomina other than "6", the accumulated 51A is subtracted
                ' unless both the 51 and 51A accumulations are nonzero. The empty Then leaves ti_
                ' as is. For example, 100 − (−20) = 120.
                If MyPERIODO.IsMesFin Then
                    If MyPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        If MyANUALES("51").AcumuladoMensual <> 0 And MyANUALES("51A").AcumuladoMensual <> 0 Then
                        Else
                            ti_ -= MyANUALES("51A").AcumuladoMensual
                        End If
                    Else
                        ' For TipoNomina "6", the positive month-end net is scaled by the days
                        ' paid over DMNORM.
                        ti_ = ti_ / DMNORM * DVT
                    End If
                End If
                MyCONCEPTOS("51").Total = ti_
                MyCONCEPTOS("51A").Total = CDbl(0)
            ElseIf ti_ < 0 Then
                If MyPERIODO.IsMesFin Then
                    ' For a negative month-end net with MES_COMPLETO, only TipoNomina "6" is
                    ' rescaled by days. Other types keep ti_ unchanged.
                    If MES_COMPLETO Then
                        ' FIN DE MES TIPO 6
                        If MyPERIODO.TipoNomina.ToString.Trim = "6" Then
                            ti_ = (ti_ / DMNORM) * DVT
                        Else
                            ' FIN DE MES OTRO TIPO
                        End If
                    Else
                        ' EL PRIMER MES ES MENOR POR DERO NO HAY SALDO DE CREDITO
                        ' EL PRIMER MES NO GENERO CREDITO Y DEVUELVE IMPUESTO

                        If MyPERIODO.TipoNomina.ToString.Trim = "6" Then
                            'CORRECION DE ANUALISTA EXTEMPORANEO
                            'CARACTERISTICAS
                            '1. SU PRIMER MES TIENE UN ISR NEGATIVO
                            '2. EN SU PERIODO DE INCIDENCIAS REPORTA FALTAS
                            'PROBLEMA.
                            'SI CALCULA ISR DE LA FORMA TIPO 6, EL ISR APARECE TOTAL
                            'AL PRIMER PERIODO, Y 0 EN LOS POSTERIORES
                            'SI SOLO INCLUYE LA DIFERENCIA, SE DIFIERE EN SEMANAS DE FALTA (DEVUELVE MENOS)

                            ti_ -= MyANUALES("51").AcumuladoMensual


                            ' For TipoNomina "6" without MES_COMPLETO, the accumulated 51 is
                            ' removed first, then the result is scaled by DVT/DMNORM. For example,
                            ' (−40 − 30) / 28 × 7 = −17.5.
                            ti_ = (ti_ / DMNORM) * DVT
                        Else
                            ' For other types, the accumulated 51 is subtracted unless both the 51
                            ' and 51A accumulations are nonzero.
                            If MyANUALES("51").AcumuladoMensual <> 0 And MyANUALES("51A").AcumuladoMensual <> 0 Then
                            Else
                                ti_ -= MyANUALES("51").AcumuladoMensual
                            End If
                        End If
                    End If


                End If
                ' Negative nets go to 51A and 51 is zeroed, mirroring the positive branch.
                MyCONCEPTOS("51").Total = CDbl(0)
                MyCONCEPTOS("51A").Total = ti_
            End If

            ' CAPTURA MANUAL
            If MyCONCEPTOS("51").Capturado = True Then
                ' A captured 51 wins its Cap value and clears 51A.
                If MyCONCEPTOS("51").Cap1 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap1
                ElseIf MyCONCEPTOS("51").Cap2 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap2
                ElseIf MyCONCEPTOS("51").Cap3 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap3
                End If
                MyCONCEPTOS("51A").Total = CDbl(0)
            End If

            ' Runs after the 51 block, so a captured 51A prevails and clears 51.
            If MyCONCEPTOS("51A").Capturado = True Then
                If MyCONCEPTOS("51A").Cap1 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap1
                ElseIf MyCONCEPTOS("51A").Cap2 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap2
                ElseIf MyCONCEPTOS("51A").Cap3 <> 0 Then
                    MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap3
                End If
                MyCONCEPTOS("51").Total = CDbl(0)
            End If

            ' These final IMP1 and CRED overrides come after the net has been computed. They
            ' change the stored concepts but not 51 or 51A.
            If MyCONCEPTOS("IMP1").Capturado = True Then
                MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap1
            End If

            If MyCONCEPTOS("CRED").Capturado = True Then
                MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap1
            End If

        Catch ex As Exception
            ' Reports the worker key and rethrows.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & MyTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Annualizes by day rate: the gross per paid day times a fixed month length gives the monthly
    ''' base. IMP1, SUBS, SUBN and CRED are taxed on that base and each is scaled back by FD days.
    ''' The period argument is not read.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MyTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            MyTRABAJADOR = mTRABAJADOR
            Dim MyCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim tli, tcf, texc, tisr, tsli, tscf, tsexc, tsub, txus, ti_ As Double
            Dim tg_, tgm_, tisr_, txus_ As Double
            Dim i As Integer

            ' COJEMOS EL MES COMPLETO 365 / 12
            Dim DiasProy As Double

            ' SE TOMA EL MES COMPLETO
            ' 30-AGO-2018
            DiasProy = gPARAMS02.DiasProyecta
            DiasProy = 30.4166

            ' FD is the number of days paid (DNOM + DPEND). It divides the gross and multiplies
            ' every scaled result.
            Dim FD As Double  'ES EL DIVISOR
            Dim FW As Double  'ES EL FACTOR CON QUE SE MULTIPLICA POR LOS DIAS EFECTIVOS

            ' FACTOS

            ' 20-AGO-2018

            ' DIVIDIMOS LOS DIASPROYECTA ENTRE LO PAGADO QUE DEBE SER
            ' PGR1 / DNOM  * MES
            ' MES = 365 /12
            FD = MyCONCEPTOS("DNOM").Total + MyCONCEPTOS("DPEND").Total
            ' For example, 3000 / 15 × 30.4166 ≈ 6083.3. A captured PGR1 below replaces the gross,
            ' and FW is recomputed from it. If FD is zero, the Double division yields Infinity or
            ' NaN instead of throwing.
            FW = MyCONCEPTOS("PGR1").Total / FD * DiasProy

            'ISR I
            If MyCONCEPTOS("PGR1").Cap1 <> 0 Then
                MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap1
                FW = MyCONCEPTOS("PGR1").Total / FD * DiasProy
            ElseIf MyCONCEPTOS("PGR1").Cap2 <> 0 Then
                MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap2
                FW = MyCONCEPTOS("PGR1").Total / FD * DiasProy
            ElseIf MyCONCEPTOS("PGR1").Cap3 <> 0 Then
                MyCONCEPTOS("PGR1").Total = MyCONCEPTOS("PGR1").Cap3
                FW = MyCONCEPTOS("PGR1").Total / FD * DiasProy
            End If

            ' All three tables are chosen by the monthly base FW.
            Dim TablaISRI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(FW)
            Dim TablaISRSS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(FW)
            Dim TablaISRC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(FW)

            tli = TablaISRI.LimiteInferior
            tcf = TablaISRI.CuotaFija
            texc = TablaISRI.Excedente / 100
            tisr = (FW - tli) * texc + tcf
            ' The monthly tax is brought back to the days paid: tisr / DiasProy × FD.
            MyCONCEPTOS("IMP1").Total = (tisr / DiasProy) * FD

            ' CAPTURA MANUAL
            If MyCONCEPTOS("IMP1").Capturado = True Then
                ' A captured IMP1 takes the first nonzero Cap.
                If MyCONCEPTOS("IMP1").Cap1 <> 0 Then
                    MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap1
                ElseIf MyCONCEPTOS("IMP1").Cap2 <> 0 Then
                    MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap2
                ElseIf MyCONCEPTOS("IMP1").Cap3 <> 0 Then
                    MyCONCEPTOS("IMP1").Total = MyCONCEPTOS("IMP1").Cap3
                End If
            End If

            tsli = TablaISRSS.LimiteInferior
            tscf = TablaISRSS.CuotaFija
            tsexc = TablaISRSS.Excedente / 100
            ' tsub is the portion of the 114-table amount that is scaled by
            ' gPARAMS02.FactorSubcidio. SUBS receives that portion and SUBN the remainder, both
            ' prorated by FD / DiasProy, so together they add up to the full prorated amount.
            tsub = ((FW - tsli) * texc * tsexc + tscf) * gPARAMS02.FactorSubcidio

            ' BONIFICA
            MyCONCEPTOS("SUBS").Total = tsub / DiasProy * FD

            ' CARGA
            MyCONCEPTOS("SUBN").Total = ((FW - tsli) * texc * tsexc + tscf - tsub) / DiasProy * FD

            txus = TablaISRC.CuotaFija
            ' The credit is the 115 table's fixed fee, prorated by FD like the tax.
            MyCONCEPTOS("CRED").Total = txus / DiasProy * FD

            ' CAPTURA MANUAL
            If MyCONCEPTOS("CRED").Cap1 <> 0 Then
                ' Takes the first nonzero Cap without checking Capturado.
                MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap1
            ElseIf MyCONCEPTOS("CRED").Cap2 <> 0 Then
                MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap2
            ElseIf MyCONCEPTOS("CRED").Cap3 <> 0 Then
                MyCONCEPTOS("CRED").Total = MyCONCEPTOS("CRED").Cap3
            End If

            ' TOTAL DEL MES
            ti_ = MyCONCEPTOS("IMP1").Total - (MyCONCEPTOS("SUBS").Total + MyCONCEPTOS("CRED").Total)

            ' Here the Else also catches a net of exactly zero, so 51A becomes 0 instead of
            ' keeping its previous value.
            If ti_ > 0 Then
                MyCONCEPTOS("51").Total = ti_
                MyCONCEPTOS("51A").Total = CDbl(0)
            Else
                MyCONCEPTOS("51").Total = CDbl(0)
                MyCONCEPTOS("51A").Total = ti_
            End If

            ' CAPTURA MANUAL
            If MyCONCEPTOS("51").Capturado = True Then
                ' Unlike the other methods, capturing 51 here does not clear 51A.
                If MyCONCEPTOS("51").Cap1 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap1
                ElseIf MyCONCEPTOS("51").Cap2 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap2
                ElseIf MyCONCEPTOS("51").Cap3 <> 0 Then
                    MyCONCEPTOS("51").Total = MyCONCEPTOS("51").Cap3
                End If
            End If


            ' A nonzero 51A Cap overrides 51A without a Capturado check and leaves 51 untouched.
            If MyCONCEPTOS("51A").Cap1 <> 0 Then
                MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap1
            ElseIf MyCONCEPTOS("51A").Cap2 <> 0 Then
                MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap2
            ElseIf MyCONCEPTOS("51A").Cap3 <> 0 Then
                MyCONCEPTOS("51A").Total = MyCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' Reports the worker key and rethrows.
            MessageBox.Show("d_51_ISPT_SA_ (" & MyTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' For concepts 30 and 21 marked with Reglamento 86, the taxable part is taxed at the marginal
    ''' rate it adds on top of a 30-day salary. The combined result is stored in 51B. Exceptions are
    ''' shown and not rethrown.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Each CLS_IMPUESTOS instance keeps its own ISPT, so the base result in MyI stays
        ' available while the 30 and 21 variants are computed.
        Dim MyI As New CLS_IMPUESTOS
        Dim MyI30 As New CLS_IMPUESTOS
        Dim MyI21 As New CLS_IMPUESTOS

        Try
            Dim MyCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasBase2, SDT2, TRASC2 As Double
            Dim Impuesto30, TCT30, Mensual30, Excedente30, MensualCompleto30, ImpuestoCumpleMensual30 As Double
            Dim Impuesto21, TCT21, Mensual21, Excedente21, MensualCompleto21, ImpuestoCumpleMensual21 As Double

            Dim DiasBase30 As Integer = 30

            ' CALCULO DEL MES COMPLETO
            SDT2 = mTRABAJADOR.SueldoDiario * DiasBase30

            ' MyI.ISPT holds the tax on the 30-day salary alone. It is the base subtracted in both
            ' concept blocks.
            MyI.CalculoReglamento113SinSubsEmp_(SDT2)

            '*************************************************** 30
            If MyCONCEPTOS("30").Reglamento = 86 Then
                ' CAPTURA MANUAL AJUSTE
                If MyCONCEPTOS("51B").Capturado = True Then
                    ' A 51B capture takes its Cap1. Otherwise a 51D capture is used only when its
                    ' Cap3 is 1. A captured 51D with any other Cap3 leaves Impuesto30 at its
                    ' default 0.
                    Impuesto30 = MyCONCEPTOS("51B").Cap1
                ElseIf MyCONCEPTOS("51D").Capturado = True Then
                    If MyCONCEPTOS("51D").Cap3 = 1 Then
                        Impuesto30 = MyCONCEPTOS("51D").Cap1
                    End If
                Else
                    ' For example, 9000 total minus 1700 exempt gives 7300 taxable. 7300 / 365 ×
                    ' 30 = 600 per month. The tax on 6600 minus the tax on 6000 = 90 gives a rate
                    ' of 0.15, so Impuesto30 = 1095.
                    TCT30 = MyCONCEPTOS("30").Total - MyCONCEPTOS("EX30").Total
                    Mensual30 = TCT30 / 365 * DiasBase30
                    MensualCompleto30 = SDT2 + Mensual30

                    MyI30.CalculoReglamento113SinSubsEmp_(MensualCompleto30)

                    ImpuestoCumpleMensual30 = MyI30.ISPT - MyI.ISPT

                    ' A zero monthly share means nothing is taxable, which also avoids dividing by
                    ' zero.
                    If Mensual30 <> 0 Then
                        Excedente30 = ImpuestoCumpleMensual30 / Mensual30
                        Impuesto30 = TCT30 * Excedente30
                    Else
                        Impuesto30 = 0
                    End If

                End If
            Else
                Impuesto30 = 0
            End If

            '*************************************************** 21
            If MyCONCEPTOS("21").Reglamento = 86 Then
                ' Same calculation for concept 21, with no manual capture path.
                TCT21 = MyCONCEPTOS("21").Total - MyCONCEPTOS("EX21").Total
                Mensual21 = TCT21 / 365 * DiasBase30
                MensualCompleto21 = SDT2 + Mensual21

                MyI21.CalculoReglamento113SinSubsEmp_(MensualCompleto21)

                ImpuestoCumpleMensual21 = MyI21.ISPT - MyI.ISPT

                If Mensual21 <> 0 Then
                    Excedente21 = ImpuestoCumpleMensual21 / Mensual21
                    Impuesto21 = TCT21 * Excedente21
                Else
                    Impuesto21 = 0
                End If
            Else
                Impuesto21 = 0
            End If
            '***************************************************
            '*************************************************** 
            'APLICADO A CT OTROS REGIMENes

            MyCONCEPTOS("51B").Total = Impuesto30 + Impuesto21

            ' PARA EL AJUSTE DEL ULTMO MES
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                ' In a period flagged IsEspecial but not IsEspecial2, the ordinary tax concepts
                ' are cleared. 51B then remains as the only withholding concept set here.
                MyCONCEPTOS("51A").Total = 0
                MyCONCEPTOS("51").Total = 0
                MyCONCEPTOS("IMP1").Total = 0
                MyCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            ' The error is shown and swallowed, so totals already written stay as they are.
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51C by applying the effective rate of the tax on a full calendar month's salary to
    ''' PGR3, unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, _
                                               mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DiasMes As Integer
        Dim SDT3 As Double
        Dim IMPI As Double = 0
        Dim _ItemIJ As New CLS_IMPUESTOS

        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' CAPTURA MANUAL
            If C.Capturado = True Then
                ' Unlike most other overrides, a capture with every Cap at zero sets 51C to 0
                ' instead of keeping a computed value.
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' The days come from the calendar month of FechaInicial. For example, a 31-day
                ' month with SueldoDiario 200 gives SDT3 = 6200.
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SDT3 = mTRABAJADOR.SueldoDiario * DiasMes

                _ItemIJ.CalculoReglamento113_(SDT3)
                ' IMPI is the average rate. For example, ISPT 620 on 6200 gives 0.10, so a PGR3 of
                ' 2000 yields 200.
                IMPI = _ItemIJ.ISPT / SDT3

                Dim IISPT3 As Double = (mCONCEPTOS("PGR3").Total * IMPI)

                C.Total = IISPT3

            End If

        Catch ex As Exception
            ' The error is shown and swallowed.
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' When 51D is captured, Cap3 = 0 uses Cap1 as the total and any other Cap3 sets the
            ' total to 0.01. Without a capture, the total is untouched. The REGLAMENTO_86 routine
            ' also reads 51D's Cap3 and Cap1.
            Dim C As CLS_CONCEPTO = mCONCEPTOS("51D")

            If C.Capturado = True Then
                If C.Cap3 = 0 Then
                    C.Total = C.Cap1
                Else
                    C.Total = 0.01
                End If
            End If

        Catch ex As Exception
            ' The error is shown and swallowed.
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim MyCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The first nonzero Cap replaces 51B's total without checking Capturado. If all are
            ' zero, 51B keeps whatever total it already holds.
            If MyCONCEPTOS("51B").Cap1 <> 0 Then
                MyCONCEPTOS("51B").Total = MyCONCEPTOS("51B").Cap1
            ElseIf MyCONCEPTOS("51B").Cap2 <> 0 Then
                MyCONCEPTOS("51B").Total = MyCONCEPTOS("51B").Cap2
            ElseIf MyCONCEPTOS("51B").Cap3 <> 0 Then
                MyCONCEPTOS("51B").Total = MyCONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            ' The error is shown and swallowed.
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class

End Namespace
