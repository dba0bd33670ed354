' Computes the payroll withholding concepts in the 51 family for one worker and period by reading
' and writing entries of a shared concept collection keyed by code strings. Most methods let a
' captured value override a computed total, usually taking the first nonzero of Cap1, Cap2 and
' Cap3. The main calculation projects gravable pay to a month, reads three tax tables, prorates
' the results back to paid days, and nets tax against subsidy and credit into 51 or 51A. The
' regulation methods derive an effective rate from ISPT on a monthly salary base and apply it to
' extra amounts. Some methods read others' outputs (51F reads 51J; 51G and 51J read 01A), and
' every method catches its own exceptions and shows them in a message box, leaving the collection
' as far as it had been updated.
#Region "MODULOS"
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_DBCALCULOS
Imports MINETRA.INVERT.BFW.ObjetosTexto
Imports MINETRA.INVERT.BFW.Personalizacion_SIZE
Imports System.Windows.Forms
Imports System.Windows.Forms.Control
Imports System.Drawing.Color
#End Region

#Region "CLASES"
Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

#Region "Variables Generales"
#Region "I_Formulario"

#Region "Impuesto Normal. Conceptos"
    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaIncisoCMixto with the same worker,
    ''' period, concepts, annual concepts and operation; it declares no return type, so callers only
    ''' see the effects on the collections.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            ' The exception is reported and swallowed, so the payroll run continues with whatever
            ' the delegated call had already written.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    '--: FUNCIONALIDAD PARA CALCULAR IMPUESTOS DEL SUBSIDO AL EMPLEO. LEGADO: 504
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Projects gravable pay (PGR1) to a month and applies three tax tables: 113 for tax, 114
        ' for subsidy and 115 for credit. Each result is prorated back to paid days, and tax minus
        ' subsidy and credit goes into 51 when positive or 51A when not, with captured values
        ' overriding several steps.
        Dim mTraba As CLS_TRABAJADORc
        Try
            mTraba = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mLimiteInferior, mCuotaFija, mExcedente, mCalculoImpuesto, mLI, mCf, mExcede, mCalculoSubsidio, mTA, mIMSS, SalarioTotal, DNOM As Double
            Const DiasMes As Double = 30.4166
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            ' The parameter value read on the previous line is replaced, so every projection and
            ' proration below uses 30.4166 days.
            DiasProyecta = DiasMes
            ' This is paid plus pending days. If both are zero, the projected salary is taken as
            ' zero, so the prorated amounts below come out zero.
            DNOM = mCON("DNOM").Total + mCON("DPEND").Total
            ' Monthly projection: a PGR1 total of 5000 over 15 days gives 5000 / 15 × 30.4166 ≈
            ' 10138.87.
            SalarioTotal = mCON("PGR1").Total / DNOM * DiasProyecta
            ' The first nonzero capture replaces PGR1's total in the shared collection itself, not
            ' only locally, and the projection is redone from that value.
            If mCON("PGR1").Cap1 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap1
                SalarioTotal = mCON("PGR1").Total / DNOM * DiasProyecta
            ElseIf mCON("PGR1").Cap2 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap2
                SalarioTotal = mCON("PGR1").Total / DNOM * DiasProyecta
            ElseIf mCON("PGR1").Cap3 <> 0 Then
                mCON("PGR1").Total = mCON("PGR1").Cap3
                SalarioTotal = mCON("PGR1").Total / DNOM * DiasProyecta
            End If
            If DNOM = 0 Then SalarioTotal = 0
            ' Each lookup receives the projected monthly amount and returns a row with
            ' LimiteInferior, CuotaFija and Excedente; Excedente is a percentage and is divided by
            ' 100 before use.
            Dim TBL113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SalarioTotal)
            Dim TBL114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SalarioTotal)
            Dim TBL115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SalarioTotal)
            mLimiteInferior = TBL113.LimiteInferior
            mCuotaFija = TBL113.CuotaFija
            mExcedente = TBL113.Excedente / 100
            ' Tax = (salary − lower limit) × rate + fixed fee. Salary 10000, limit 8000, rate 20 %
            ' and fee 500 give 2000 × 0.20 + 500 = 900 monthly, and 900 / 30.4166 × 15 days ≈
            ' 443.84 is stored in IMP1.
            mCalculoImpuesto = (SalarioTotal - mLimiteInferior) * mExcedente + mCuotaFija
            mCon("IMP1").Total = mCalculoImpuesto / DiasProyecta * DNOM
            ' IMP1's captures apply only when the concept is flagged Capturado; if the flag is set
            ' but all three captures are zero, the computed tax stays.
            If mCon("IMP1").Capturado Then
                If mCon("IMP1").Cap1 <> 0 Then
                    mCon("IMP1").Total = mCon("IMP1").Cap1
                ElseIf mCon("IMP1").Cap2 <> 0 Then
                    mCon("IMP1").Total = mCon("IMP1").Cap2
                ElseIf mCon("IMP1").Cap3 <> 0 Then
                    mCon("IMP1").Total = mCon("IMP1").Cap3
                End If
            End If
            mLI = TBL114.LimiteInferior
            mCf = TBL114.CuotaFija
            mExcede = TBL114.Excedente / 100
            ' The excess over table 114's lower limit is multiplied by table 113's rate and by
            ' table 114's rate. Table 114's fixed fee is added, and the sum is scaled by
            ' gPARAMS02.FactorSubcidio.
            mCalculoSubsidio = ((SalarioTotal - mLI) * mExcedente * mExcede + mCf) * gPARAMS02.FactorSubcidio
            mCon("SUBS").Total = mCalculoSubsidio / DiasProyecta * DNOM
            ' SUBN holds the part of the gross subsidy left out by FactorSubcidio, prorated like
            ' SUBS; with a factor of 0.8 it is one fifth of the gross prorated amount.
            mCon("SUBN").Total = ((SalarioTotal - mLI) * mExcedente * mExcede + mCf - mCalculoSubsidio) / DiasProyecta * DNOM
            'Sujeto a Impuestos
            mTA = TBL115.CuotaFija
            ' Only table 115's CuotaFija is used as the monthly credit, prorated to paid days;
            ' CRED's captures below are applied without checking Capturado.
            mCon("CRED").Total = mTA / DiasProyecta * DNOM
            If mCon("CRED").Cap1 <> 0 Then
                mCon("CRED").Total = mCon("CRED").Cap1
            ElseIf mCon("CRED").Cap2 <> 0 Then
                mCon("CRED").Total = mCon("CRED").Cap2
            ElseIf mCon("CRED").Cap3 <> 0 Then
                mCon("CRED").Total = mCon("CRED").Cap3
            End If
            Dim mTotal As Double
            ' IMP1 400, SUBS 100 and CRED 350 give −50, so 51 becomes 0 and 51A keeps −50 as a
            ' negative amount; with IMP1 600, the +150 goes to 51 and 51A is 0.
            mTotal = mCon("IMP1").Total - (mCon("SUBS").Total + mCon("CRED").Total)
            If mTotal > 0 Then
                mCON("51").Total = mTotal
                mCON("51A").Total = 0
            Else
                mCON("51").Total = 0
                mCON("51A").Total = mTotal

            End If
            ' Concept 51 is overridden only when flagged Capturado, while 51A's captures below
            ' take effect whenever any of them is nonzero.
            If mCON("51").Capturado Then
                If mCON("51").Cap1 <> 0 Then
                    mCon("51").Total = mCon("51").Cap1
                ElseIf mCon("51").Cap2 <> 0 Then
                    mCon("51").Total = mCon("51").Cap2
                ElseIf mCon("51").Cap3 <> 0 Then
                    mCon("51").Total = mCon("51").Cap3
                End If
            End If
            If mCON("51A").Cap1 <> 0 Then
                mCon("51A").Total = mCon("51A").Cap1
            ElseIf mCON("51A").Cap2 <> 0 Then
                mCon("51A").Total = mCon("51A").Cap2
            ElseIf mCon("51A").Cap3 <> 0 Then
                mCon("51A").Total = mCon("51A").Cap3
            End If
        Catch ex As Exception
            ' The message carries the worker's Clave so the failing worker can be told apart;
            ' concepts keep whatever had been written before the exception.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTraba.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR IMPUESTOS  --AJUSTE ANUAL --. LEGADO: REGLAMENTO
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Taxes concepts 30, 21 and 29 that carry Reglamento 86 at an effective marginal rate. The
        ' monthly base is taxed alone and then with a 30-day slice of the annual amount added; the
        ' tax difference divided by the slice is the rate, and that rate is applied to the full
        ' amount. The three parts are summed into 51B.
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        ' With As New after a list of names, each variable gets its own CLS_IMPUESTOS instance;
        ' mIMP keeps the tax of the base alone, while mIMP1 and mIMP2 are recalculated for the
        ' combined amounts.
        Dim mIMP, mIMP1, mIMP2 As New CLS_IMPUESTOS
        Dim mImpOrd, mImpTe, mImpTotExtras, mImpotenes As Double
        Dim mIMPext1, mIMPext2, mIMPext3, mIMPOT, mTE, mT As Double
        Dim mTEUdias, mTEX, dias As Integer
        Dim mBaseImp As Double
        Try
            mCON = mCONCEPTOS
            mImpOrd = 0
            mImpTotExtras = 0
            mImpotenes = 0
            mTEUdias = 0
            mTEX = 30
            ' The base is 30 days of daily salary: SueldoDiario 300 gives 9000. The ISPT of this
            ' base is subtracted in every marginal calculation below.
            mBaseImp = mTRABAJADOR.SueldoDiario * mTEX
            mIMP.CalculoReglamento113SinSubsEmp_(mBaseImp)

            If mCON("30").Reglamento = 86 Then
                If mCON("51B").Capturado Then
                    ' A captured 51B makes the extras part equal to Cap1; the same Cap1 later
                    ' becomes 51B's total directly anyway.
                    mImpTotExtras = mCON("51B").Cap1
                Else
                    'Coeficiente Para Impuestos Tiempo Extra
                    Dim mBI, mBIP, mI1, mI2, mSueldoDiarioBase As Double
                    ' The taxable part of concept 30 is its total minus its exempt companion EX30.
                    mBI = mCON("30").Total - mCON("EX30").Total
                    mBIP = mBI / 365 * mTEX
                    mSueldoDiarioBase = mBaseImp + mBIP
                    mIMP1.CalculoReglamento113SinSubsEmp_(mSueldoDiarioBase)
                    mI2 = mIMP1.ISPT - mIMP.ISPT
                    If mBIP <> 0 Then
                        ' Base 9000 and mBI 3650 give a slice of 3650 / 365 × 30 = 300. If
                        ' ISPT(9300) − ISPT(9000) = 30, the rate is 0.1 and the tax on the whole
                        ' 3650 is 365; a zero slice sets the tax to zero.
                        mT = mI2 / mBIP
                        mImpTotExtras = mBI * mT
                    Else
                        mImpTotExtras = 0
                    End If

                    ' A nonzero Cap1 captured on 890Z or 590Z cancels the overtime tax just
                    ' computed.
                    If (mCON("890Z").Capturado Or mCON("590Z").Capturado) And (mCON("890Z").Cap1 <> 0 Or mCON("590Z").Cap1 <> 0) Then
                        mImpTotExtras = 0
                    End If
                End If
            Else
                mImpTotExtras = 0
            End If
            ' The same marginal method is applied to concept 21 (commented as PTU), taxed on its
            ' total minus EX21.
            If mCON("21").Reglamento = 86 Then
                Dim mBIP, mBIP1, mBI1, mSBD As Double
                'PTU
                mBI1 = mCON("21").Total - mCON("EX21").Total
                mBIP = mBI1 / 365 * mTEX
                mSBD = mBaseImp + mBIP
                ' mIMP2 is recalculated again for concept 29 below, so its ISPT only reflects the
                ' latest call.
                mImp2.CalculoReglamento113SinSubsEmp_(mSBD)
                mBIP1 = mImp2.ISPT - mIMP.ISPT
                If mBIP <> 0 Then
                    mT = mBIP1 / mBIP
                    mIMPOT = mBI1 * mT
                    mImpotenes = mIMPOT
                Else
                    mImpotenes = 0
                End If
            Else
                mImpotenes = 0
            End If
            '--: IMPUESTOS PARA ART. 109 Y PRIMA DOMINICAL ----
            If mCON("29").Reglamento = 86 Then
                Dim mBIP, mBIP1, mBI1, mSBD As Double
                ' Unlike 30 and 21, concept 29 has no exempt part subtracted; its whole total is
                ' taxed.
                mBI1 = mCON("29").Total
                mBIP = mBI1 / 365 * mTEX
                mSBD = mBaseImp + mBIP
                mImp2.CalculoReglamento113SinSubsEmp_(mSBD)
                mBIP1 = mImp2.ISPT - mIMP.ISPT
                If mBIP <> 0 Then
                    mT = mBIP1 / mBIP
                    mIMPOT = mBI1 * mT
                    mImpTe = mIMPOT
                Else
                    mImpTe = 0
                End If
            Else
                mImpTe = 0
            End If
            If mCON("51B").Capturado Then
                mCON("51B").Total = mCON("51B").Cap1
            Else
                ' The three parts are summed and a negative sum is clamped to zero, while a
                ' captured 51B takes Cap1 as it stands, even if negative.
                mCON("51B").Total = mImpTotExtras + mImpotenes + mImpTe
                If mCON("51B").Total < 0 Then mCON("51B").Total = 0
            End If
            ' In a period flagged IsEspecial but not IsEspecial2, the ordinary tax concepts 51,
            ' 51A, IMP1 and CRED are cleared and only 51B keeps a value.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON("51A").Total = 0
                mCON("51").Total = 0
                mCON("IMP1").Total = 0
                mCON("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_504.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes 51C as PGR3 taxed at the average rate of a monthly salary base, unless 51C
        ' carries a captured value.
        Dim DIAS_MES As Integer
        Dim BASE_IMPUESTOS_MES As Double
        Dim INT_IMP As Double = 0
        Dim mOBJIMP1 As New CLS_IMPUESTOS
        Dim mIMP As CLS_CONCEPTO
        Try
            mIMP = mCONCEPTOS("51C")
            ' With Capturado set, the first nonzero capture wins, and all-zero captures force 51C
            ' to zero.
            If mIMP.Capturado Then
                If mIMP.Cap1 <> 0 Then
                    mIMP.Total = mIMP.Cap1
                ElseIf mIMP.Cap2 <> 0 Then
                    mIMP.Total = mIMP.Cap2
                ElseIf mIMP.Cap3 <> 0 Then
                    mIMP.Total = mIMP.Cap3
                Else
                    mIMP.Total = 0
                End If
            Else
                ' The base uses the real length, 28 to 31 days, of the month holding FechaInicial.
                DIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                BASE_IMPUESTOS_MES = mTRABAJADOR.SueldoDiario * DIAS_MES
                mOBJIMP1.CalculoReglamento113SinSubsEmp_(BASE_IMPUESTOS_MES)
                ' Average rate = tax / base. SueldoDiario 300 in a 31-day month gives 9300; ISPT
                ' 930 makes the rate 0.1, so PGR3 2000 yields 200 in 51C.
                INT_IMP = mOBJIMP1.ISPT / BASE_IMPUESTOS_MES
                Dim mValor As Double = mCONCEPTOS("PGR3").Total * INT_IMP
                ' A negative result is not kept as negative tax: PGR3 −500 at 0.1 gives −50,
                ' written as +50 to concept 800, and 51C is set to zero. For a non-negative
                ' result, 800 is left unchanged.
                If mValor < 0 Then
                    mCONCEPTOS("800").Total = mValor * -1
                    mIMP.Total = 0
                Else
                    mIMP.Total = mValor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Routes a captured 51D by sign: a negative Cap1 goes as its absolute value to 890Z,
            ' and a positive one goes to 590Z. A zero Cap1 routes nothing, even when Cap2 or Cap3
            ' hold values.
            Dim mCON As CLS_CONCEPTO
            mCON = mCONCEPTOS("51D")
            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    If mCON.Cap1 < 0 Then
                        'Eliminar concepto
                        mCONCEPTOS("890Z").Total = mCON.Cap1 * -1
                    ElseIf mCON.Cap1 > 0 Then
                        'Ingreso 
                        mCONCEPTOS("590Z").Total = mCON.Cap1
                    End If
                End If
                ' Clearing the captures, total, exempt amount and Capturado flag consumes the
                ' capture, so a second run routes nothing and 51D contributes zero.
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
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The first nonzero capture becomes 51B's total whether or not Capturado is set; when
            ' all three are zero, the total already in the collection is left as it is.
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
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Saldo As CLS_SALDOS
        Dim mTotal As Double
        Try
            ' A captured 51C takes Cap1 or zero. Otherwise each balance whose ClaveConcepto is 51C
            ' adds this period's installment to the total, and a missing balance collection leaves
            ' 51C untouched.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each Saldo In mSALDOS
                        'SI MNEMONICO ES IGUAL A CONCEPTO
                        If Saldo.ClaveConcepto = "51C" Then
                            ' mTotal is what would remain of the balance after the scheduled
                            ' installment.
                            mTotal = Saldo.Saldo - Saldo.Descuento
                            'Se totaliza los conceptos
                            With mCONCEPTOS("51C")
                                ' Saldo 1000 with Descuento 300 adds 300 and leaves 700 pending;
                                ' Saldo 200 with Descuento 300 adds only 200 and leaves 0. Amounts
                                ' from several matching balances accumulate onto whatever 51C
                                ' already held, but the concept's Saldo ends with the last match's
                                ' value.
                                .Total += IIf(mTotal > 0, Saldo.Descuento, Saldo.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(mTotal > 0, mTotal, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Uses the same precedence as the 51B adjustment without checking Capturado; all-zero
            ' captures keep 51E's existing total.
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
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    '--: FUNCIONALIDAD PARA CALCULAR LAS PERCEPCIONES GRAVADAS DE RLISR_ART_1_48_142 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' A captured 51B takes Cap1 even when it is zero, and Cap2 and Cap3 are ignored; the
            ' exempt and taxable splits are always reset to zero.
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR LAS PERCEPCIONES GRAVADAS DE RLISR_ART_1_48_142 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same pattern on 51C; d_51C_AJUSTE_CREDITO_ and d_51xx_REGLAMENTO_79_ also write
            ' 51C's total, so whichever runs last decides it.
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR LAS D_51D_ISR_AJUSTE_ANUAL_ 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same pattern on 51D; once d_51D_AjusteAnualIspt has cleared 51D, Capturado is False
            ' and this method only zeroes the splits.
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR LAS D_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same pattern on 51E: Cap1 when captured, exempt and taxable splits always zeroed.
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR LAS D_51G_ISR_HONORARIOS_ 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 51G is always 10 % of 01A's total with no capture override: 01A 10000 gives
                ' 1000.
                Dim mImporte As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR LAS D_51H_ISR_RET_HON_ASIMILABL_ 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern on 51H: Cap1 when captured, exempt and taxable splits always
                ' zeroed.
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR LAS D_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern on 51I: Cap1 when captured, exempt and taxable splits always
                ' zeroed.
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR IVA HONORARIOS 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Without a capture, 51J is minus 16 % of 01A: 01A 10000 gives −1600.
                    ' d_51F_IVA_RETENIDO_ reads this value, so it sees the new figure only if this
                    ' method ran first.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    '--: FUNCIONALIDAD PARA CALCULAR IVA RETENIDO 
    '--: EN BASE DE LOS DATOS ENVIADOS POR CADA PROGRAMA.  LEGADO: EFACTORY
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped: 51J −1600 gives 1066.67. When 51J
                    ' was captured, its Cap1 feeds this formula instead.
                    .Item("51F").Total = ((.Item("51J").Total / 3) * 2) * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region
#End Region
End Class
#End Region
