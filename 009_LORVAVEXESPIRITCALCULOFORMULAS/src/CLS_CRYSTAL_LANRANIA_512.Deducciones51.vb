' Computes the deduction concepts in the 51 family for one worker and period. Every result is
' written into fields of items in the passed CLS_COLLECTION_CONCEPTOS (mostly Total, sometimes
' Exento, Gravado or Saldo), and nothing is returned. Most methods share one override rule: the
' computed amount is replaced by the first nonzero of Cap1, Cap2 and Cap3, or by Cap1 alone when
' the item is marked Capturado. The table-based methods project a period amount to a month, look
' up rows through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, and scale the result back to the period.
' Several methods read or overwrite totals that other methods set, so the caller's order decides
' the final values; each method shows any exception in a MessageBox instead of rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects PGR1 to a monthly amount, takes tax, subsidy and credit from three table rows, and
    ''' scales each back to the period's days in DNOM + DPEND. It then nets IMP1 against SUBS and
    ''' CRED into 51 when positive, or into 51A otherwise, and applies capture overrides at each
    ''' stage.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'IMPUESTO SOBRE LA RENTA
        Dim tempTrab As CLS_TRABAJADORc
        Try
            ' Assigned first so the Catch block can put the worker's Clave in its message.
            tempTrab = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'ISPT---------------------------------------------------------------------
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim LimiteInferiorSubsidio As Double
            Dim CuotaFijaSubsidio As Double
            Dim ExcedenteSubsidio As Double
            Dim paso1 As Double
            Dim paso2 As Double
            Dim paso5 As Double
            Dim paso6 As Double
            Dim mSubtotal1 As Double
            Dim mSueldoBruto As Double
            Dim mDias As Double

            mDias = MOD_GLOBAL.gPARAMS02.DiasProyecta
            ' The value actually used is 30.4166. It is the multiplier that projects the period
            ' amount up (× mDias / mSubtotal1) and the divisor that brings monthly results back
            ' down (/ mDias × mSubtotal1).
            mDias = 30.4166

            'CALCULO DE MES ----------------------------------------
            mSubtotal1 = c.Item("DNOM").Total + c.Item("DPEND").Total
            ' The period amount is projected to a month. For example, PGR1 = 3000 over 15 days
            ' gives 3000 / 15 * 30.4166 = 6083.32 monthly, which picks the table rows. If DNOM +
            ' DPEND is 0, the projection is set to 0 below, so the period totals come out as 0.
            mSueldoBruto = c.Item("PGR1").Total / mSubtotal1 * mDias
            ' A nonzero capture replaces PGR1's total before the projection is recomputed. Cap1
            ' wins over Cap2 and Cap2 over Cap3, so Cap1 = 0 with Cap2 = 2500 projects 2500. This
            ' override does not depend on Capturado.
            If c.Item("PGR1").Cap1 <> 0 Then
                c.Item("PGR1").Total = c.Item("PGR1").Cap1
                mSueldoBruto = c.Item("PGR1").Total / mSubtotal1 * mDias
            ElseIf c.Item("PGR1").Cap2 <> 0 Then
                c.Item("PGR1").Total = c.Item("PGR1").Cap2
                mSueldoBruto = c.Item("PGR1").Total / mSubtotal1 * mDias
            ElseIf c.Item("PGR1").Cap3 <> 0 Then
                c.Item("PGR1").Total = c.Item("PGR1").Cap3
                mSueldoBruto = c.Item("PGR1").Total / mSubtotal1 * mDias
            End If
            ' Double division by a zero day count does not throw, so the projection is forced to 0
            ' here, after all the override branches have run.
            If mSubtotal1 = 0 Then
                mSueldoBruto = 0
            End If


            Dim tabla113 As CLS_TABLAS_IMPUESTOS
            Dim tabla114 As CLS_TABLAS_IMPUESTOS
            Dim tabla115 As CLS_TABLAS_IMPUESTOS

            ' All three rows are chosen by the same monthly amount: 113 supplies the tax row, 114
            ' the subsidy row and 115 the credit row.
            tabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoBruto)
            tabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoBruto)
            tabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoBruto)

            LimiteInferior = tabla113.LimiteInferior
            CuotaFija = tabla113.CuotaFija
            ' The table stores a percentage, so 10 becomes the fraction 0.10.
            Excedente = tabla113.Excedente / 100

            ' Example row: LimiteInferior 5000, CuotaFija 300, rate 0.10. A monthly amount of
            ' 6083.32 gives 1083.32 × 0.10 + 300 = 408.33.
            paso1 = (mSueldoBruto - LimiteInferior) * Excedente + CuotaFija

            ' The monthly tax is converted back to the period. For example, 408.33 / 30.4166 × 15
            ' = 201.37.
            c.Item("IMP1").Total = paso1 / mDias * mSubtotal1
            ' The computed IMP1 can be replaced only when the item is marked Capturado. CRED and
            ' 51A, by contrast, are overridden by any nonzero capture.
            If c.Item("IMP1").Capturado Then
                If c.Item("IMP1").Cap1 <> 0 Then
                    c.Item("IMP1").Total = c.Item("IMP1").Cap1
                ElseIf c.Item("IMP1").Cap2 <> 0 Then
                    c.Item("IMP1").Total = c.Item("IMP1").Cap2
                ElseIf c.Item("IMP1").Cap3 <> 0 Then
                    c.Item("IMP1").Total = c.Item("IMP1").Cap3
                End If
            End If
            LimiteInferiorSubsidio = tabla114.LimiteInferior
            CuotaFijaSubsidio = tabla114.CuotaFija
            ExcedenteSubsidio = tabla114.Excedente / 100
            ' The excess over the subsidy row's lower limit is multiplied by both the tax rate
            ' from table 113 and the rate from table 114. The fixed part is added, and the sum is
            ' scaled by gPARAMS02.FactorSubcidio.
            paso2 = ((mSueldoBruto - LimiteInferiorSubsidio) * Excedente * ExcedenteSubsidio + CuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            c.Item("SUBS").Total = (paso2) / mDias * mSubtotal1
            ' SUBN receives the unscaled subsidy amount minus the scaled one, both converted to
            ' the period. With a factor of 1 SUBN is 0; with 0.6 it gets 40% of the amount and
            ' SUBS gets 60%.
            c.Item("SUBN").Total = ((mSueldoBruto - LimiteInferiorSubsidio) * Excedente * ExcedenteSubsidio + CuotaFijaSubsidio - paso2) / mDias * mSubtotal1

            ' Only CuotaFija of the credit row is used; the lower limit and rate of table 115 play
            ' no part.
            paso5 = tabla115.CuotaFija
            c.Item("CRED").Total = paso5 / mDias * mSubtotal1
            If c.Item("CRED").Cap1 <> 0 Then
                c.Item("CRED").Total = c.Item("CRED").Cap1
            ElseIf c.Item("CRED").Cap2 <> 0 Then
                c.Item("CRED").Total = c.Item("CRED").Cap2
            ElseIf c.Item("CRED").Cap3 <> 0 Then
                c.Item("CRED").Total = c.Item("CRED").Cap3
            End If

            ' The net uses IMP1 and CRED after their overrides. For example, IMP1 500, SUBS 0,
            ' CRED 200 gives 300, which goes to 51. IMP1 100 with CRED 250 gives -150, which goes
            ' to 51A as a negative amount.
            paso6 = c.Item("IMP1").Total - (c.Item("SUBS").Total + c.Item("CRED").Total)
            If paso6 > 0 Then
                c.Item("51").Total = paso6
                c.Item("51A").Total = 0
            Else
                c.Item("51").Total = 0
                c.Item("51A").Total = paso6
            End If

            ' A capture on 51 replaces the net even when the net went to 51A. In that case both
            ' concepts end up nonzero.
            If c.Item("51").Capturado Then
                If c.Item("51").Cap1 <> 0 Then
                    c.Item("51").Total = c.Item("51").Cap1
                ElseIf c.Item("51").Cap2 <> 0 Then
                    c.Item("51").Total = c.Item("51").Cap2
                ElseIf c.Item("51").Cap3 <> 0 Then
                    c.Item("51").Total = c.Item("51").Cap3
                End If
            End If

            If c.Item("51A").Cap1 <> 0 Then
                c.Item("51A").Total = c.Item("51A").Cap1
            ElseIf c.Item("51A").Cap2 <> 0 Then
                c.Item("51A").Total = c.Item("51A").Cap2
            ElseIf c.Item("51A").Cap3 <> 0 Then
                c.Item("51A").Total = c.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & tempTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 51B amount from annual concepts 30, 21, 29 and 08A whose Reglamento is 86. Each
    ''' annual amount is prorated to 30 days and taxed at the marginal rate that a 30-day wage plus
    ''' that prorated slice would face. For a special period, it also clears the totals that
    ''' d_51_ISPT_SA_ sets.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim imp1 As New CLS_IMPUESTOS
        Dim imp2 As New CLS_IMPUESTOS
        Dim imp3 As New CLS_IMPUESTOS
        Try
            'ISPT---------------------------------------------------------------------
            Dim mSueldoBruto As Double
            Dim mSueldoDiasPago As Double
            Dim mAguinaldoBruto As Double
            Dim mOtrasPrestacionesBrusto As Double
            Dim mEFIFeFact As Double
            Dim mEFIPrfClnt As Double
            Dim mEFIPrfPrvd As Double
            Dim mEFIPrfLRWC As Double

            Dim mCalculo As Double
            Dim mInvertido As Double
            Dim mTotalDias As Integer

            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mEFIPrfClnt = 0
            mEFIPrfPrvd = 0
            mEFIPrfLRWC = 0
            mTotalDias = 30
            'MES PAGADO
            mSueldoBruto = mTRABAJADOR.SueldoDiario * mTotalDias
            ' imp1 holds the tax on the bare 30-day wage. Every branch below subtracts it to
            ' isolate the extra tax caused by one annual concept.
            imp1.CalculoReglamento113SinSubsEmp_(mSueldoBruto)
            If c.Item("30").Reglamento = 86 Then
                If c.Item("51B").Capturado Then
                    mEFIPrfClnt = c.Item("51B").Cap1
                Else
                    ' For concept 30 only the amount above its exempt counterpart EX30 is taxed.
                    ' Concept 21 does the same with EX21, while 29 and 08A use their full totals.
                    mEFIFeFact = c.Item("30").Total - c.Item("EX30").Total
                    mAguinaldoBruto = mEFIFeFact / 365 * mTotalDias
                    mSueldoDiasPago = mSueldoBruto + mAguinaldoBruto
                    imp2.CalculoReglamento113SinSubsEmp_(mSueldoDiasPago)
                    mCalculo = imp2.ISPT - imp1.ISPT
                    If mAguinaldoBruto <> 0 Then
                        ' The marginal rate is the extra tax divided by the prorated slice, then
                        ' applied to the whole annual amount. For example, 3000 / 365 × 30 =
                        ' 246.58; if the tax rises by 24.66 the rate is 0.10, which gives 300.
                        mInvertido = mCalculo / mAguinaldoBruto
                        mEFIPrfClnt = mEFIFeFact * mInvertido
                    Else
                        mEFIPrfClnt = 0
                    End If
                    'Cuando tenga información el C0890Z o C0590Z por haberse originado por un movimiento de ajuste 
                    'atraso de pago o adelanto de pago se debe calcular el aguinado de proyección en cero
                    If (c.Item("890Z").Capturado Or c.Item("590Z").Capturado) And (c.Item("890Z").Cap1 <> 0 Or c.Item("590Z").Cap1 <> 0) Then
                        mEFIPrfClnt = 0
                    End If
                End If
            Else
                mEFIPrfClnt = 0
            End If

            If c.Item("21").Reglamento = 86 Then
                mEFIFeFact = c.Item("21").Total - c.Item("EX21").Total
                mAguinaldoBruto = mEFIFeFact / 365 * mTotalDias
                mSueldoDiasPago = mSueldoBruto + mAguinaldoBruto
                ' imp3 is shared by concepts 21, 29 and 08A. Each branch recalculates it before
                ' reading ISPT, so the order of these branches does not change their results.
                imp3.CalculoReglamento113SinSubsEmp_(mSueldoDiasPago)
                mCalculo = imp3.ISPT - imp1.ISPT
                If mAguinaldoBruto <> 0 Then
                    mInvertido = mCalculo / mAguinaldoBruto
                    mEFIPrfPrvd = mEFIFeFact * mInvertido
                Else
                    mEFIPrfPrvd = 0
                End If
            Else
                mEFIPrfPrvd = 0
            End If

            If c.Item("29").Reglamento = 86 Then
                mEFIFeFact = c.Item("29").Total
                mAguinaldoBruto = mEFIFeFact / 365 * mTotalDias
                mSueldoDiasPago = mSueldoBruto + mAguinaldoBruto
                imp3.CalculoReglamento113SinSubsEmp_(mSueldoDiasPago)
                mCalculo = imp3.ISPT - imp1.ISPT
                If mAguinaldoBruto <> 0 Then
                    mInvertido = mCalculo / mAguinaldoBruto
                    mEFIPrfLRWC = mEFIFeFact * mInvertido
                Else
                    mEFIPrfLRWC = 0
                End If
            Else
                mEFIPrfLRWC = 0
            End If

            If c.Item("08A").Reglamento = 86 Then
                mEFIFeFact = c.Item("08A").Total
                mAguinaldoBruto = mEFIFeFact / 365 * mTotalDias
                mSueldoDiasPago = mSueldoBruto + mAguinaldoBruto
                imp3.CalculoReglamento113SinSubsEmp_(mSueldoDiasPago)
                mCalculo = imp3.ISPT - imp1.ISPT
                If mAguinaldoBruto <> 0 Then
                    mInvertido = mCalculo / mAguinaldoBruto
                    mOtrasPrestacionesBrusto = mEFIFeFact * mInvertido
                Else
                    mOtrasPrestacionesBrusto = 0
                End If
            Else
                mOtrasPrestacionesBrusto = 0
            End If

            If c.Item("51B").Capturado Then
                c.Item("51B").Total = c.Item("51B").Cap1
            Else
                ' The four marginal parts are summed and a negative sum is clamped to 0.
                c.Item("51B").Total = mEFIPrfClnt + mEFIPrfPrvd + mEFIPrfLRWC + mOtrasPrestacionesBrusto
                If c.Item("51B").Total < 0 Then
                    c.Item("51B").Total = 0
                End If
            End If


            ' This zeroes 51A, 51, IMP1 and CRED only when IsEspecial is True and IsEspecial2 is
            ' False. The zeroing holds only if this method runs after d_51_ISPT_SA_, which sets
            ' those totals.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                c.Item("51A").Total = 0
                c.Item("51").Total = 0
                c.Item("IMP1").Total = 0
                c.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_LANRANIA_512.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C either from its captures or by applying an effective rate to PGR3. The rate is tax
    ''' divided by the daily wage times the number of days in the period's starting month.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mTotalDias As Integer
        Dim mSueldoBruto As Double
        Dim mTasaEfectiva As Double = 0
        Dim imp1 As New CLS_IMPUESTOS
        Dim mISR As Double
        Try
            With mCONCEPTOS("51C")
                If .Capturado Then
                    ' Unlike the other override blocks, a captured item with all three captures at
                    ' 0 ends with Total 0, not the previous value.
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
                    ' The day count follows the calendar month of FechaInicial, so a period
                    ' starting in a 31-day month uses 31.
                    mTotalDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mSueldoBruto = mTRABAJADOR.SueldoDiario * mTotalDias
                    imp1.CalculoReglamento113SinSubsEmp_(mSueldoBruto)
                    ' Effective rate example: tax of 600 on a monthly wage of 6000 gives 0.10, so
                    ' a PGR3 total of 2000 yields 200.
                    mTasaEfectiva = imp1.ISPT / mSueldoBruto
                    mISR = mCONCEPTOS.Item("PGR3").Total * mTasaEfectiva
                    ' A negative result is moved, made positive, into concept 800, and 51C is set
                    ' to 0, so 51C never goes below 0 on this path.
                    If mISR < 0 Then
                        mCONCEPTOS("800").Total = mISR * -1
                        .Total = 0
                    Else
                        .Total = mISR
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#Region "LEY_INFONAVIT"

    ''' <summary>
    ''' When 51D is captured, its Cap1 is routed by sign, and the 51D item is then reset to an
    ''' uncaptured item with zero amounts.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'IMPUESTO SOBRE LA RENTA
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A negative Cap1 is stored positive in 890Z, and a positive one goes to
                        ' 590Z. For example, -450 gives 890Z = 450.
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = (.Cap1 * -1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If
                    ' Clearing every field and Capturado means a second pass over 51D, here or in
                    ' d_51D_ISR_AJUSTE_ANUAL_, finds nothing captured and does not route the
                    ' amount again.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Applies the Cap1 &gt; Cap2 &gt; Cap3 override to 51B without checking Capturado; with all
    ''' three at 0 the existing total is left as it was.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If c.Item("51B").Cap1 <> 0 Then
                c.Item("51B").Total = c.Item("51B").Cap1
            ElseIf c.Item("51B").Cap2 <> 0 Then
                c.Item("51B").Total = c.Item("51B").Cap2
            ElseIf c.Item("51B").Cap3 <> 0 Then
                c.Item("51B").Total = c.Item("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from Cap1 when it is captured. Otherwise it draws the period's installment from
    ''' each saldo record whose ClaveConcepto is 51C.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' Each matching record adds to 51C's existing Total, because += is used. Saldo
                ' takes the remainder of the last matching record.
                If Not mSALDOS Is Nothing Then
                    Dim mSALDO As CLS_SALDOS
                    Dim mSaldoAnterior2 As Double
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' With Saldo 1000 and Descuento 300, the remainder is 700, so 300 is
                            ' added and Saldo becomes 700. With Saldo 200 and Descuento 300, only
                            ' the 200 left is added and Saldo becomes 0.
                            mSaldoAnterior2 = mSALDO.Saldo - mSALDO.Descuento
                            mCONCEPTOS("51C").Total += IIf(mSaldoAnterior2 > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSaldoAnterior2 > 0, mSaldoAnterior2, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-override rule as 51B above, applied to 51E.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If c.Item("51E").Cap1 <> 0 Then
                c.Item("51E").Total = c.Item("51E").Cap1
            ElseIf c.Item("51E").Cap2 <> 0 Then
                c.Item("51E").Total = c.Item("51E").Cap2
            ElseIf c.Item("51E").Cap3 <> 0 Then
                c.Item("51E").Total = c.Item("51E").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Uses Cap1 as the total only when 51B is captured, and always zeroes the exempt and taxed
    ''' splits. The same shape repeats below for 51C, 51D, 51E, 51H and 51I.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51B").Capturado Then
                c.Item("51B").Total = c.Item("51B").Cap1
            End If
            c.Item("51B").Exento = 0
            c.Item("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51C").Capturado Then
                c.Item("51C").Total = c.Item("51C").Cap1
            End If
            c.Item("51C").Exento = 0
            c.Item("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51D").Capturado Then
                c.Item("51D").Total = c.Item("51D").Cap1
            End If
            c.Item("51D").Exento = 0
            c.Item("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51E").Capturado Then
                c.Item("51E").Total = c.Item("51E").Cap1
            End If
            c.Item("51E").Exento = 0
            c.Item("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Ten percent of 01A, with no capture override: 10000 gives 1000.
            Dim mISR As Double = c.Item("01A").Total * 0.1
            c.Item("51G").Total = mISR
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51H").Capturado Then
                c.Item("51H").Total = c.Item("51H").Cap1
            End If
            c.Item("51H").Exento = 0
            c.Item("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51I").Capturado Then
                c.Item("51I").Total = c.Item("51I").Cap1
            End If
            c.Item("51I").Exento = 0
            c.Item("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51J").Capturado Then
                c.Item("51J").Total = c.Item("51J").Cap1
            Else
                ' The uncaptured amount is 16% of 01A stored as a negative. For example, 10000
                ' gives -1600.
                c.Item("51J").Total = c.Item("01A").Total * 0.16 * -1
            End If
            c.Item("51J").Exento = 0
            c.Item("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If c.Item("51F").Capturado Then
                c.Item("51F").Total = c.Item("51F").Cap1
            Else
                ' Two thirds of 51J with the sign flipped, so 51J = -1600 gives 1066.67. 51J must
                ' already hold its final value, captured or computed, when this runs.
                c.Item("51F").Total = c.Item("51J").Total / 3 * 2 * -1
            End If
            c.Item("51F").Exento = 0
            c.Item("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
