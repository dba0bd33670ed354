' Computes the withholding concepts in the "51" family for one worker and period by reading and
' overwriting entries of a concept collection looked up by string key, so results flow only
' through that shared collection. Every Function here lacks a return type and assigns no result,
' so callers receive Nothing. Most methods let a captured value win, testing Cap1, Cap2 and Cap3
' in that order and taking the first nonzero one. Call order matters: d_51x_REGLAMENTO_86_ clears
' totals written by d_51_ISPT_SA_, and d_51F_IVA_RETENIDO_ reads the 51J total. Every method
' catches any exception, shows it in a message box and returns, leaving whatever concepts it had
' already written.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.Configuracion
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CALCULO

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's PGR1 amount to a month of DiasProyecta days, applies the bracket
    ''' tables to get tax, subsidy and credit, and scales each back to the period's days. It then
    ''' splits the net into 51 when positive or 51A when zero or negative. Being Overridable, a
    ''' derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTR As CLS_TRABAJADORc
        Try
            ' mTR is assigned before anything else so the Catch message can read its Clave.
            mTR = mTRABAJADOR
            '//////////////////////////////////////
            With mCONCEPTOS
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                ' Whatever gPARAMS02 supplied is replaced here, so every projection and scale-back
                ' below uses 30.4166 days.
                DiasProyecta = 30.4166
                ' Period days are DNOM plus DPEND; if both are zero the Double divisions below
                ' give Infinity or NaN rather than raising an exception.
                Dim diasparaproyeccion As Double = .Item("DNOM").Total + .Item("DPEND").Total
                ' Worked example: a PGR1 of 7000 over 14 period days gives 7000 / 14 * 30.4166 ≈
                ' 15208.3 as the monthly base for the bracket lookups.
                Dim TOTAL As Double = .Item("PGR1").Total / diasparaproyeccion * DiasProyecta  'TOTAL GRAVADO EN EL PERIODOO
                ' A nonzero Cap1, Cap2 or Cap3 on PGR1 replaces its total before projection, with
                ' no Capturado check, and the stored PGR1 total stays changed for later formulas.
                If .Item("PGR1").Cap1 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    TOTAL = .Item("PGR1").Total / diasparaproyeccion * DiasProyecta  'TOTAL GRAVADO EN EL PERIODOO
                ElseIf .Item("PGR1").Cap2 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    TOTAL = .Item("PGR1").Total / diasparaproyeccion * DiasProyecta  'TOTAL GRAVADO EN EL PERIODOO
                ElseIf .Item("PGR1").Cap3 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    TOTAL = .Item("PGR1").Total / diasparaproyeccion * DiasProyecta  'TOTAL GRAVADO EN EL PERIODOO
                End If
                ' All three tables are chosen by the same projected TOTAL, so any PGR1 override
                ' must happen before these lookups.
                Dim tblImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TOTAL)
                Dim tblSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TOTAL)
                Dim tblCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TOTAL)

                'Impuestos Cuadratica
                Dim LimiteImpuesto As Double = tblImpuesto.LimiteInferior
                Dim CuotaImpuesto As Double = tblImpuesto.CuotaFija
                ' Excedente is divided by 100, so the table holds it as a percentage.
                Dim DIFImpuesto As Double = tblImpuesto.Excedente / 100
                ' Excess over the bracket's lower limit times the rate, plus the fixed quota; e.g.
                ' TOTAL 15208.3, limit 10000, rate 20% and quota 800 give 5208.3 * 0.2 + 800 ≈
                ' 1841.66, which the next step scales to 1841.66 / 30.4166 * 14 ≈ 847.7 for a
                ' 14-day period.
                Dim CalculoImpuesto As Double = ((TOTAL - LimiteImpuesto) * DIFImpuesto) + CuotaImpuesto
                .Item("IMP1").Total = CalculoImpuesto / DiasProyecta * diasparaproyeccion

                ' The IMP1 override is applied only when Capturado is set, unlike PGR1, CRED and
                ' 51A; it lands before the net is computed, so it changes the 51/51A split.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                'Subsidio Cuadratica
                Dim LimiteSubsidio As Double = tblSubsidio.LimiteInferior
                Dim CuotaSubsidio As Double = tblSubsidio.CuotaFija
                Dim DIFSubsidio As Double = tblSubsidio.Excedente / 100
                ' fss scales the subsidy; the share it leaves out is kept separately in SUBN.
                Dim fss As Double = gPARAMS02.FactorSubcidio
                ' The excess over the subsidy limit is multiplied by the tax table's rate
                ' DIFImpuesto as well as by DIFSubsidio, then the subsidy quota is added and the
                ' result scaled by fss.
                Dim Resta As Double = ((((TOTAL - LimiteSubsidio) * DIFImpuesto * DIFSubsidio) + CuotaSubsidio) * fss)   '.1
                .Item("SUBS").Total = Resta / DiasProyecta * diasparaproyeccion

                ' Impuesto1 repeats the subsidy formula without fss, so SUBN holds the part
                ' removed by the factor: an unscaled value of 500 with fss 0.9 gives SUBS 450 and
                ' SUBN 50, both before scaling to period days.
                Dim Impuesto1 As Double = ((((TOTAL - LimiteSubsidio) * DIFImpuesto * DIFSubsidio) + CuotaSubsidio))  '.1
                Dim Impuesto2 As Double = Resta
                .Item("SUBN").Total = (Impuesto1 - Impuesto2) / DiasProyecta * diasparaproyeccion

                'Credito Cuadratica
                Dim CuotaCredito As Double = tblCredito.CuotaFija
                ' Only the credit table's fixed quota is used, with no marginal part, scaled to
                ' period days like IMP1 and SUBS.
                .Item("CRED").Total = CuotaCredito / DiasProyecta * diasparaproyeccion

                ' The CRED override applies whenever a Cap is nonzero, and it comes before the net
                ' below, so it changes the 51/51A split.
                If .Item("CRED").Cap1 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Net uses the totals after any overrides; e.g. 847.7 - (300 + 200) = 347.7 goes
                ' to 51 with 51A zero, while 847.7 - (600 + 400) = -152.3 leaves 51 zero and
                ' stores the negative -152.3 in 51A.
                Dim TOTAL_ISPT As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If TOTAL_ISPT > 0 Then
                    .Item("51").Total = TOTAL_ISPT
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = TOTAL_ISPT
                End If

                ' A captured 51 replaces only 51; 51A keeps the value chosen by the split, so both
                ' can end up nonzero.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' The 51A override needs no Capturado flag; any nonzero Cap replaces the split
                ' result.
                If .Item("51A").Cap1 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
            '//////////////////////////////////////
        Catch ex As Exception
            ' The worker's Clave identifies which employee failed; the exception goes no further,
            ' and concepts already written keep their new values.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each of concepts 30, 21, 29 and 08A whose Reglamento is 86, spreads the amount over a
    ''' year, adds its 30-day share to a 30-day salary, and turns the resulting tax increase into a
    ''' rate applied to the full amount. The parts are summed into 51B, and in special periods the
    ''' regular tax totals are cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim L As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mM As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try

            With mCONCEPTOS

                Dim ISPT_30Y As Double = 0, ISPT_21 As Double = 0, ISPT_29 As Double = 0

                Dim diasperido As Integer = 30
                Dim SalarioDiario As Double = mTRABAJADOR.SueldoDiario
                Dim SalarioGravadoPS As Double

                ' The base is always 30 days of SueldoDiario, independent of the period's length
                ' or dates.
                SalarioGravadoPS = SalarioDiario * diasperido

                ' mM.ISPT, the tax on the base alone, is subtracted in every block below, so this
                ' call must come first.
                mM.CalculoReglamento113SinSubsEmp_(SalarioGravadoPS)

                'AGUINLDO
                Dim H, JJ, K, Z As Double

                If mCONCEPTOS.Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        ' When 51B is captured its Cap1 is taken as this part and concept 30 is
                        ' not calculated; the same Cap1 later becomes the whole 51B total anyway.
                        ISPT_30Y = .Item("51B").Cap1
                    Else
                        ' Only the taxable part counts: the concept 30 total minus its exempt
                        ' amount in EX30.
                        Dim GravadoFiniquito As Double = .Item("30").Total - .Item("EX30").Total  'Cantidad gravada de FINIQUITO
                        ' Worked example: 3650 taxable gives JJ = 3650 / 365 * 30 = 300; with a
                        ' base of 9000, H = 9300; if the tax on 9300 is 1000 and on 9000 is 940,
                        ' then K = 60, Z = 0.2 and the part is 3650 * 0.2 = 730.
                        JJ = (GravadoFiniquito / 365) * diasperido
                        H = SalarioGravadoPS + JJ
                        L.CalculoReglamento113SinSubsEmp_(H)
                        K = L.ISPT - mM.ISPT        'A
                        ' JJ is zero only when the amount is zero; the test avoids dividing K by
                        ' zero and sets the part to 0.
                        If JJ Then
                            Z = K / JJ                  'B
                            ISPT_30Y = GravadoFiniquito * Z     'ISPT= A X B
                        Else
                            ISPT_30Y = 0
                        End If

                        ' When 890Z or 590Z is flagged as captured and either has a nonzero Cap1,
                        ' the concept 30 part is dropped; d_51D_AjusteAnualIspt also writes the
                        ' totals of these two concepts.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ISPT_30Y = 0
                        End If


                    End If
                Else
                    ISPT_30Y = 0
                End If

                'FORMULAS PARA PTU
                If mCONCEPTOS.Item("21").Reglamento = 86 Then
                    Dim GravadoPTU As Double = .Item("21").Total - .Item("EX21").Total
                    JJ = (GravadoPTU / 365) * diasperido
                    H = SalarioGravadoPS + JJ
                    I.CalculoReglamento113SinSubsEmp_(H)
                    K = I.ISPT - mM.ISPT        'A
                    If JJ Then
                        Z = K / JJ                  'B
                        ISPT_21 = GravadoPTU * Z    'ISPT= A X B
                    Else
                        ISPT_21 = 0
                    End If
                Else
                    ISPT_21 = 0
                End If

                'FORMULAS PARA VACACIONES
                If mCONCEPTOS.Item("29").Reglamento = 86 Then
                    ' Concepts 29 and 08A use their whole total, with no exempt amount subtracted.
                    Dim VACACIONES As Double = .Item("29").Total
                    JJ = (VACACIONES / 365) * diasperido
                    H = SalarioGravadoPS + JJ
                    I.CalculoReglamento113SinSubsEmp_(H)
                    K = I.ISPT - mM.ISPT        'A
                    If JJ Then
                        Z = K / JJ                  'B
                        ISPT_29 = VACACIONES * Z    'ISPT= A X B
                    Else
                        ISPT_29 = 0
                    End If
                Else
                    ISPT_29 = 0
                End If

                'FORMULAS PARA PRIMA DOMINICAL
                Dim ISPT_08A As Double = 0
                If mCONCEPTOS.Item("08A").Reglamento = 86 Then
                    Dim PrimaDominical As Double = .Item("08A").Total
                    JJ = (PrimaDominical / 365) * diasperido
                    H = SalarioGravadoPS + JJ
                    I.CalculoReglamento113SinSubsEmp_(H)
                    K = I.ISPT - mM.ISPT        'A
                    If JJ Then
                        Z = K / JJ                  'B
                        ISPT_08A = PrimaDominical * Z    'ISPT= A X B
                    Else
                        ISPT_08A = 0
                    End If
                Else
                    ISPT_08A = 0
                End If
                '///////////////////////////////////////////////////////////////////////////////////////////

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = ISPT_30Y + ISPT_21 + ISPT_29 + ISPT_08A
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                ' In a period flagged IsEspecial but not IsEspecial2, totals 51, 51A, IMP1 and
                ' CRED are zeroed; d_51_ISPT_SA_ writes those same totals, so if it runs
                ' afterwards it sets them again.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_RENVOTIX.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C as a monthly effective tax rate applied to PGR3 unless 51C is captured; a
    ''' negative result is moved to concept 800 as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim diasmes As Integer
        Dim isptmes, TASAMENSUAL, ISPT_51xx As Double
        Dim I As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try

            With mCONCEPTOS.Item("51C")
                ' Captured: first nonzero of Cap1, Cap2 and Cap3, or 0 when all are zero.
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'CUANDO EST&Aacute; CALCULANDO 51xx
                    diasmes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    isptmes = mTRABAJADOR.SueldoDiario * diasmes
                    I.CalculoReglamento113SinSubsEmp_(isptmes)

                    ' Effective rate = tax / base; e.g. a 31-day month at 500 a day gives 15500, a
                    ' tax of 1550 on it gives 0.10, and a PGR3 of 2000 yields 200 for 51C. A zero
                    ' SueldoDiario makes this 0/0, which is NaN for a Double.
                    TASAMENSUAL = I.ISPT / isptmes


                    ISPT_51xx = mCONCEPTOS.Item("PGR3").Total * TASAMENSUAL
                    ' Concept 800 is written only here, when the result is negative, and 51C is
                    ' then set to 0.
                    If ISPT_51xx < 0 Then
                        mCONCEPTOS("800").Total = ISPT_51xx * -1
                        .Total = 0
                    Else
                        .Total = ISPT_51xx
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Moves a captured 51D Cap1 into 890Z when negative (as its absolute value) or into 590Z when
    ''' positive, then clears 51D completely, including Capturado.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 Then
                        ' A Cap1 of -250 sets the 890Z total to 250 and a Cap1 of 250 sets the
                        ' 590Z total to 250, replacing rather than adding; Cap2 and Cap3 are never
                        ' routed, only cleared.
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = (.Cap1 * -1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' Clearing Capturado makes a second call do nothing, and
                    ' d_51D_ISR_AJUSTE_ANUAL_ run afterwards will leave 51D at zero.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero Cap of 51B to its total without checking Capturado; if all three
    ''' are zero the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            With mC
                If .Item("51B").Cap1 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51C is captured uses Cap1 or 0; otherwise adds this period's installment from each 51C
    ''' balance in mSALDOS to the 51C total and records the balance left.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim TOTAL As Double
            Dim SALDO As CLS_SALDOS
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' A Nothing collection leaves 51C unchanged.
                If Not mSALDOS Is Nothing Then
                    For Each SALDO In mSALDOS
                        If SALDO.ClaveConcepto = "51C" Then
                            ' TOTAL is what remains of the balance after the scheduled discount.
                            TOTAL = SALDO.Saldo - SALDO.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' If anything remains the discount is added, otherwise the whole
                                ' balance: Saldo 1000 with Descuento 300 adds 300 and leaves 700;
                                ' Saldo 200 with Descuento 300 adds 200 and leaves 0; equal values
                                ' add the balance and leave 0. The += builds on whatever 51C total
                                ' earlier formulas wrote, and with several 51C balances the
                                ' amounts sum while Saldo keeps the last one.
                                .Total += IIf(TOTAL > 0, SALDO.Descuento, SALDO.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(TOTAL > 0, TOTAL, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero Cap of 51E to its total regardless of Capturado; nothing is
    ''' computed.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51B to Cap1 only when captured, even if Cap1 is zero, and always zeroes its Exento and
    ''' Gravado; otherwise the total stays as earlier formulas left it.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_( _
                                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' Same pattern for 51C, which d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_ also write;
    ''' whichever runs last decides the total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_( _
                                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' Same pattern for 51D; once d_51D_AjusteAnualIspt has run, Capturado is False and the total
    ''' stays at 0.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' Same pattern for 51E, which d_51E_ComplementoSubsidioEmpleo instead overrides from any
    ''' nonzero Cap.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Always 10% of 01A with no capture option; an 01A of 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim TOTAL As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = TOTAL
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-Cap1 pattern for 51H, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' Same captured-Cap1 pattern for 51I, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Unless captured, 51J is 16% of 01A stored as a negative amount: 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unless captured, 51F is two thirds of 51J with the sign flipped, so a 51J of -1600 gives
    ''' 1066.67; d_51J_IVA_CAUSADO_HONORARIOS_ must run first or whatever 51J total is present is
    ''' used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    'iva retenido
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
