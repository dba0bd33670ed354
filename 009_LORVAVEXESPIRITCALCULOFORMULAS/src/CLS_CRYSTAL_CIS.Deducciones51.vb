' Computes and overrides the 51-family deduction totals of a payroll concept collection (tax,
' subsidy, credit, yearly adjustments, fee withholdings), each entry looked up by its code string.
' All methods read and write the same mCONCEPTOS entries, so call order matters: d_51_ISPT_SA_
' fills IMP1, SUBS, SUBN, CRED, 51 and 51A, which d_51x_REGLAMENTO_86_ may then zero for special
' periods, and d_51F_IVA_RETENIDO_ reads the 51J total that d_51J_IVA_CAUSADO_HONORARIOS_ sets.
' Many methods apply a captured-value rule: the first nonzero of Cap1, Cap2, Cap3 replaces the
' computed Total. Errors are caught and shown in a message box instead of being passed to the
' caller.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_COLLECTION_TIEMPO_EXTRA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_COLLECTION_ANUALES


Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Scales PGR1 to a base using wTABLA over the worked days (DNOM plus DPEND), looks up three
    ''' rate tables by that base, and scales each result back to the worked days. Example: PGR1 1000
    ''' over 15 days gives a base of 1000 / 15 * 30.4166 ≈ 2027.77. IMP1 minus SUBS and CRED then
    ''' goes to 51 when positive, otherwise to 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Held outside the Try so the Catch block can put the worker's Clave in the message.
        Dim wTRABAJADOR As CLS_TRABAJADORc

        Try
            wTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim wSUELDO_IMPUESTO As Double
                Dim wTABLA As Double
                Dim wLIMITE_INFERIOR As Double
                Dim wCUOTA_FIJA As Double
                Dim wPORCENTAJE_EXCEDENTE As Double
                Dim wIMPUESTO As Double
                Dim wLIMITE_INFERIOR_SUBS As Double
                Dim wCUOTA_FIJA_SUBS As Double
                Dim wPORCENTAJE_EXCEDENTE_SUBS As Double
                Dim wSUBSIDIO As Double
                Dim wCREDITO As Double
                Dim wANTIGUEDAD_IMPUESTO As Double

                wTABLA = gPARAMS02.DiasProyecta
                ' The formulas below use the constant 30.4166; the DiasProyecta value read just
                ' above is replaced.
                wTABLA = 30.4166

                ' Double division does not throw. Zero days gives Infinity, or NaN when PGR1
                ' is also zero, so the base is set to zero before the table lookups.
                wANTIGUEDAD_IMPUESTO = .Item("DNOM").Total + .Item("DPEND").Total
                wSUELDO_IMPUESTO = .Item("PGR1").Total / wANTIGUEDAD_IMPUESTO * wTABLA

                'CAPTURADO
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    wSUELDO_IMPUESTO = .Item("PGR1").Total / wANTIGUEDAD_IMPUESTO * wTABLA

                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    wSUELDO_IMPUESTO = .Item("PGR1").Total / wANTIGUEDAD_IMPUESTO * wTABLA

                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    wSUELDO_IMPUESTO = .Item("PGR1").Total / wANTIGUEDAD_IMPUESTO * wTABLA

                End If
                ' Forces a finite base for the lookups when no days were worked; the later
                ' prorations then multiply by zero days and give zero totals.
                If wANTIGUEDAD_IMPUESTO = 0 Then wSUELDO_IMPUESTO = 0

                'ENCONTRAR CAMPOS DE CALCULO DE LA TABLA DE IMPUESTO
                Dim wDUSER As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(wSUELDO_IMPUESTO)

                'ENCONTRAR CAMPOS DE CALCULO DE LA TABLA DE SUBSIDIO
                Dim wDUSSUB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(wSUELDO_IMPUESTO)

                'ENCONTRAR CAMPOS DE CALCULO DE LA TABLA DE CREDITO
                Dim wDUSCRE As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(wSUELDO_IMPUESTO)


                wLIMITE_INFERIOR = wDUSER.LimiteInferior
                wCUOTA_FIJA = wDUSER.CuotaFija
                ' Excedente is a percentage, so 10 becomes 0.10.
                wPORCENTAJE_EXCEDENTE = wDUSER.Excedente / 100

                'CALCULAR ISPC
                wIMPUESTO = (wSUELDO_IMPUESTO - wLIMITE_INFERIOR) * wPORCENTAJE_EXCEDENTE + wCUOTA_FIJA
                ' Example: base 2027.77, limit 1000, fixed 50, rate 0.10 gives (1027.77 * 0.10) +
                ' 50 = 152.78 for the base, and 152.78 / 30.4166 * 15 ≈ 75.34 for the 15 days.
                .Item("IMP1").Total = wIMPUESTO / wTABLA * wANTIGUEDAD_IMPUESTO

                ' Captured values override IMP1 only when the Capturado flag is set; if all three
                ' are zero, the computed value stays.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                'OBTENER CALCULO DE SUBSIDIO
                wLIMITE_INFERIOR_SUBS = wDUSSUB.LimiteInferior
                wCUOTA_FIJA_SUBS = wDUSSUB.CuotaFija
                wPORCENTAJE_EXCEDENTE_SUBS = wDUSSUB.Excedente / 100

                'Calcular Subsidio
                wSUBSIDIO = ((wSUELDO_IMPUESTO - wLIMITE_INFERIOR_SUBS) * wPORCENTAJE_EXCEDENTE * wPORCENTAJE_EXCEDENTE_SUBS + wCUOTA_FIJA_SUBS) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = wSUBSIDIO / wTABLA * wANTIGUEDAD_IMPUESTO
                ' Holds the part removed by FactorSubcidio: the unfactored subsidy minus
                ' wSUBSIDIO, prorated. Example: unfactored 40 with factor 0.5 gives 20 in SUBS and
                ' 20 in SUBN before proration.
                .Item("SUBN").Total = ((wSUELDO_IMPUESTO - wLIMITE_INFERIOR_SUBS) * wPORCENTAJE_EXCEDENTE * wPORCENTAJE_EXCEDENTE_SUBS + wCUOTA_FIJA_SUBS - wSUBSIDIO) / wTABLA * wANTIGUEDAD_IMPUESTO

                'Calcular Credito al salario
                wCREDITO = wDUSCRE.CuotaFija
                ' The credit is the fixed quota of table 115 alone, prorated like the tax; its
                ' captured override below does not check Capturado.
                .Item("CRED").Total = wCREDITO / wTABLA * wANTIGUEDAD_IMPUESTO

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Uses the totals after any captured overrides. Example: IMP1 75.34, SUBS 10, CRED
                ' 80 gives -14.66, so 51 = 0 and 51A = -14.66; exactly zero also takes the Else
                ' branch.
                Dim wISPT As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If wISPT > 0 Then
                    .Item("51").Total = wISPT
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = wISPT
                End If

                ' Overriding 51 does not touch 51A, so both can end up nonzero; 51A's own override
                ' below ignores Capturado.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + wTRABAJADOR.Clave.Trim() + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each of concepts 30, 21 and 29 whose Reglamento is 86, spreads the amount over 365 days
    ''' and scales it to 30, adds that to a 30-day salary, and takes the tax increase over salary
    ''' alone as a rate per unit of spread income. That rate is applied to the full amount, and the
    ''' sum goes to 51B. Example: SueldoDiario 200 gives 6000; an amount of 36500 spreads to 3000;
    ''' if the tax on 9000 exceeds the tax on 6000 by 450, the rate is 0.15 and the result is 5475.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' mISPT holds the salary-only tax; mISPT_TMP is used for concept 30, and mISPT_TMP2 is
        ' recalculated for 21 and again for 29 before each read of its ISPT.
        Dim mISPT As New CLS_IMPUESTOS
        Dim mISPT_TMP As New CLS_IMPUESTOS
        Dim mISPT_TMP2 As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                Dim wIMP_ING_EXE_CAP_AÑO As Double
                Dim wIMP_ING_ACU_CAP_AÑO As Double
                Dim wTOT_ING_AÑO As Double
                Dim wFACTOR_IMP As Double

                Dim wSUELDO_DIARIO As Double

                Dim wIMP_AÑO_TOT As Double

                Dim wIMPUESTO_P As Double
                Dim wIMPUESTO_Q As Double
                Dim wIMPUESTO_R As Double
                Dim wIMPUESTO_S As Double

                Dim wDIAS_PAGO_REAL As Integer

                wIMPUESTO_R = 0
                wIMPUESTO_P = 0
                wIMPUESTO_Q = 0
                wIMPUESTO_S = 0

                ' A fixed 30 days, unlike d_51xx_REGLAMENTO_79_, which uses the real days of the
                ' month.
                wDIAS_PAGO_REAL = 30

                'SUELDO MES
                wSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * wDIAS_PAGO_REAL

                mISPT.CalculoReglamento113SinSubsEmp_(wSUELDO_DIARIO)

                'primas de antiguedad
                If .Item("30").Reglamento = 86 Then

                    'pregunta si capturo 51B
                    If .Item("51B").Capturado Then
                        ' A captured 51B skips the concept-30 calculation and takes only Cap1 as
                        ' its part; Cap2 and Cap3 are not consulted.
                        wIMPUESTO_P = .Item("51B").Cap1
                    Else
                        'exento prima3
                        wIMP_ING_EXE_CAP_AÑO = (.Item("30").Total - .Item("EX30").Total)
                        wIMP_ING_ACU_CAP_AÑO = (wIMP_ING_EXE_CAP_AÑO / 365) * wDIAS_PAGO_REAL
                        wTOT_ING_AÑO = wSUELDO_DIARIO + wIMP_ING_ACU_CAP_AÑO

                        mISPT_TMP.CalculoReglamento113SinSubsEmp_(wTOT_ING_AÑO)

                        wIMP_AÑO_TOT = mISPT_TMP.ISPT - mISPT.ISPT

                        ' Guards the division when concept 30 has nothing above its exempt part.
                        If wIMP_ING_ACU_CAP_AÑO <> 0 Then
                            wFACTOR_IMP = wIMP_AÑO_TOT / wIMP_ING_ACU_CAP_AÑO
                            wIMPUESTO_P = wIMP_ING_EXE_CAP_AÑO * wFACTOR_IMP
                        Else
                            wIMPUESTO_P = 0
                        End If

                        ' Zeroes the concept-30 part when 890Z or 590Z is captured with a nonzero
                        ' Cap1. Or and And do not short-circuit, so all four lookups run.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            wIMPUESTO_P = 0
                        End If

                    End If

                Else
                    wIMPUESTO_P = 0
                End If

                'PTU
                If .Item("21").Reglamento = 86 Then

                    ' Same steps as concept 30, using 21 minus EX21, but with no captured shortcut
                    ' and no 890Z/590Z check.
                    wIMP_ING_EXE_CAP_AÑO = (.Item("21").Total - .Item("EX21").Total)
                    wIMP_ING_ACU_CAP_AÑO = (wIMP_ING_EXE_CAP_AÑO / 365) * wDIAS_PAGO_REAL
                    wTOT_ING_AÑO = wSUELDO_DIARIO + wIMP_ING_ACU_CAP_AÑO

                    mISPT_TMP2.CalculoReglamento113SinSubsEmp_(wTOT_ING_AÑO)

                    wIMP_AÑO_TOT = mISPT_TMP2.ISPT - mISPT.ISPT

                    If wIMP_ING_ACU_CAP_AÑO <> 0 Then
                        wFACTOR_IMP = wIMP_AÑO_TOT / wIMP_ING_ACU_CAP_AÑO
                        wIMPUESTO_Q = wIMP_ING_EXE_CAP_AÑO * wFACTOR_IMP
                    Else
                        wIMPUESTO_Q = 0
                    End If

                Else
                    wIMPUESTO_Q = 0
                End If

                'FONACOT
                If .Item("29").Reglamento = 86 Then

                    ' Concept 29 uses its whole Total, with no exempt part subtracted.
                    wIMP_ING_EXE_CAP_AÑO = .Item("29").Total
                    wIMP_ING_ACU_CAP_AÑO = (wIMP_ING_EXE_CAP_AÑO / 365) * wDIAS_PAGO_REAL
                    wTOT_ING_AÑO = wSUELDO_DIARIO + wIMP_ING_ACU_CAP_AÑO

                    mISPT_TMP2.CalculoReglamento113SinSubsEmp_(wTOT_ING_AÑO)

                    wIMP_AÑO_TOT = mISPT_TMP2.ISPT - mISPT.ISPT

                    If wIMP_ING_ACU_CAP_AÑO <> 0 Then
                        wFACTOR_IMP = wIMP_AÑO_TOT / wIMP_ING_ACU_CAP_AÑO
                        wIMPUESTO_R = wIMP_ING_EXE_CAP_AÑO * wFACTOR_IMP
                    Else
                        wIMPUESTO_R = 0
                    End If

                Else
                    wIMPUESTO_R = 0
                End If


                'ISPT EVENTUAL
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' wIMPUESTO_S is never assigned above, so it adds 0; a negative sum is clamped
                    ' to 0.
                    .Item("51B").Total = wIMPUESTO_P + wIMPUESTO_Q + wIMPUESTO_R + wIMPUESTO_S

                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If


                'SI ES ESPCIAL SE ELIMINA EL IMPUESTO DE LA NOMINA ORDINARIA
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C from captured values; otherwise it applies the effective tax rate of one month's
    ''' salary to PGR3. Example: a 31-day month and SueldoDiario 200 give 6200; a tax of 600 gives a
    ''' rate of about 0.0968, and PGR3 10000 gives about 968. A negative result goes to 800 as a
    ''' positive amount, and 51C is set to 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEP As CLS_CONCEPTO
        Dim wDIAS_PAGO_REAL As Integer
        Dim wSUELDO_DIARIO As Double
        Dim wFAC_IMP As Double = 0
        Dim wIMP_AÑO As Double
        Dim mISPT As New CLS_IMPUESTOS

        Try

            mCONCEP = mCONCEPTOS.Item("51C")

            If mCONCEP.Capturado Then
                If mCONCEP.Cap1 <> 0 Then
                    mCONCEP.Total = mCONCEP.Cap1
                ElseIf mCONCEP.Cap2 <> 0 Then
                    mCONCEP.Total = mCONCEP.Cap2
                ElseIf mCONCEP.Cap3 <> 0 Then
                    mCONCEP.Total = mCONCEP.Cap3
                Else
                    ' Captured with all three values zero clears 51C rather than leaving the prior
                    ' Total.
                    mCONCEP.Total = 0
                End If
            Else
                ' Takes the days of the month containing FechaInicial, for example 29 for a
                ' February in a leap year.
                wDIAS_PAGO_REAL = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                wSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * wDIAS_PAGO_REAL
                mISPT.CalculoReglamento113SinSubsEmp_(wSUELDO_DIARIO)
                wFAC_IMP = mISPT.ISPT / wSUELDO_DIARIO
                wIMP_AÑO = mCONCEPTOS.Item("PGR3").Total * wFAC_IMP
                If wIMP_AÑO < 0 Then
                    mCONCEPTOS.Item("800").Total = wIMP_AÑO * -1
                    mCONCEP.Total = 0
                Else
                    mCONCEP.Total = wIMP_AÑO
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D Cap1 into another concept: a negative value goes to 890Z as a positive
    ''' amount (-250 gives 250), and a positive one goes to 590Z. Only those Totals are set. 51D is
    ''' then cleared and uncaptured, even when Cap1 was zero, so later 51D methods see it as not
    ''' captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEP As CLS_CONCEPTO

            mCONCEP = mCONCEPTOS.Item("51D")

            If mCONCEP.Capturado Then
                If mCONCEP.Cap1 <> 0 Then
                    If mCONCEP.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mCONCEP.Cap1 * -1
                    ElseIf mCONCEP.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mCONCEP.Cap1
                    End If
                End If
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-value override of 51B with no Capturado check; if all three values are zero, the
    ''' Total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap1 alone decides 51C. Otherwise each balance whose ClaveConcepto is 51C
    ''' adds its installment: Saldo 500 with Descuento 200 adds 200 and leaves 300; Saldo 150 with
    ''' Descuento 200 adds 150 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim wSALDO As Double
        Dim mSALD As CLS_SALDOS

        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not (mSALDOS Is Nothing) Then
                    For Each mSALD In mSALDOS
                        If mSALD.ClaveConcepto = "51C" Then
                            wSALDO = mSALD.Saldo - mSALD.Descuento
                            ' Adds to whatever 51C Total already holds, so several 51C balances
                            ' accumulate into it.
                            mCONCEPTOS.Item("51C").Total += IIf(wSALDO > 0, mSALD.Descuento, mSALD.Saldo)
                            ' Overwritten on each matching balance, so the last one processed sets
                            ' the remaining Saldo.
                            mCONCEPTOS.Item("51C").Saldo = IIf(wSALDO > 0, wSALDO, 0)
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero captured value replaces 51E's Total, with no Capturado check; otherwise
    ''' the Total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap1 becomes 51B's Total; in every case its Exento and Gravado are reset to
    ''' 0.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1

                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same captured-Cap1 rule for 51C; d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_ also write
    ''' 51C's Total, so the last of them to run decides it.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1

                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' If d_51D_AjusteAnualIspt has already run, it cleared Capturado, so only Exento and Gravado
    ''' are reset here.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1

                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same captured-Cap1 rule for 51E, plus resetting Exento and Gravado.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1

                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Always 10% of 01A (5000 gives 500), with no captured override and no reset of Exento or
    ''' Gravado.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                Dim wISRHONORARIOS As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = wISRHONORARIOS

            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same captured-Cap1 rule for 51H, plus resetting Exento and Gravado.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1

                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same captured-Cap1 rule for 51I, plus resetting Exento and Gravado.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1

                End If

                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Unless captured, 51J is 16% of 01A with a negative sign: 5000 gives -800.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Depends on 51J being computed first. Unless captured, 51F is two thirds of 51J with the sign
    ''' flipped: 51J of -800 gives 533.33.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1

                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try


    End Function

End Class
