' Computes the payroll withholding concepts in the 51 family for one employee. These cover ISR on
' projected income, ISR on annual-type payments, ISR on indemnities, annual-adjustment routing,
' credit taken from balances, and fee-based ISR and VAT. Every method reads and writes concepts
' fetched by key from the collection it is given, so results pass between methods only through
' that shared collection. Call order matters. d_51F_IVA_RETENIDO_ reads the 51J total,
' d_51D_AjusteAnualIspt clears the 51D capture flag, and d_51x_REGLAMENTO_86_ can zero the results
' of d_51_ISPT_SA_. Each method catches its own exceptions and shows them in a message box, so a
' failure leaves the collection partly updated and processing continues.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Hands the whole projected ISR calculation to CalculaISRNominaIncisoCMixto with the same
    ''' arguments; this method only adds the message box that names it on error.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            'Calculo del ISPT con el metodo de Proyectado
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The employee is kept outside the Try so the error message can still include the employee
        ' key.
        Dim cpt As CLS_TRABAJADORc = mTRABAJADOR
        Try

            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim IsptSemanalLimiteInferior As Double
            Dim IsptSemanalCuotaFija As Double
            Dim IsptSemanalPorcentajeExcedente As Double
            Dim IsptSemanalISPTDet As Double
            Dim SubsiSemanalLimiteInf As Double
            Dim SubsiSemanalCuotaFija As Double
            Dim SubsiSemanalProcientoExcedente As Double
            Dim SubsidioSemanalMult As Double
            Dim IsptSemanalCred As Double
            Dim ipagoEx As Double
            ' The projection factor used below is always 30.4166, because the value read from
            ' gPARAMS02.DiasProyecta is replaced on the next line.
            Dim _DIAS_PROYECTADOS As Double = gPARAMS02.DiasProyecta
            _DIAS_PROYECTADOS = 30.4166
            Dim ibase_semanal_total As Double
            Dim pgr1sem As Double
            ' The de-projection base is the sum of the DNOM and DPEND totals; every monthly figure
            ' below is divided by the projection factor and multiplied by this base.
            ibase_semanal_total = col("DNOM").Total + col("DPEND").Total
            ' Projects the period's taxable income to a monthly amount. Example: PGR1 1000 over 7
            ' paid days gives 1000 / 7 * 30.4166 ≈ 4345.23. With zero days the projection is set
            ' to 0 once the captured amounts below have been applied.
            pgr1sem = col("PGR1").Total / ibase_semanal_total * _DIAS_PROYECTADOS

            ' A captured amount replaces the PGR1 total in the order Cap1, Cap2, Cap3, and the
            ' first nonzero one wins. The replacement is written back into the collection, and the
            ' projection is recomputed from it.
            If col("PGR1").Cap1 <> 0 Then
                col("PGR1").Total = col("PGR1").Cap1
                pgr1sem = col("PGR1").Total / ibase_semanal_total * _DIAS_PROYECTADOS
            ElseIf col("PGR1").Cap2 <> 0 Then
                col("PGR1").Total = col("PGR1").Cap2
                pgr1sem = col("PGR1").Total / ibase_semanal_total * _DIAS_PROYECTADOS
            ElseIf col("PGR1").Cap3 <> 0 Then
                col("PGR1").Total = col("PGR1").Cap3
                pgr1sem = col("PGR1").Total / ibase_semanal_total * _DIAS_PROYECTADOS
            End If
            ' Dividing a Double by zero yields Infinity or NaN rather than an exception, so the
            ' projection is reset here before any table lookup.
            If ibase_semanal_total = 0 Then pgr1sem = 0

            'CALCULO ISPT CON ART 113 DEL RLISR
            Dim mImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1sem)
            'CALCULO ISPT CON ART 114 DEL RLISR
            Dim mSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1sem)
            'CALCULO ISPT CON ART 115 DEL RLISR
            Dim mCreditoAlSalario As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1sem)
            IsptSemanalLimiteInferior = mImpuestos.LimiteInferior
            IsptSemanalCuotaFija = mImpuestos.CuotaFija
            IsptSemanalPorcentajeExcedente = mImpuestos.Excedente / 100
            ' Monthly ISR is (income - lower limit) * marginal rate + fixed fee. For example, with
            ' income 4345.23 and a row of lower limit 4000, rate 10% and fee 100, the result is
            ' 345.23 * 0.10 + 100 = 134.52.
            IsptSemanalISPTDet = ((pgr1sem - IsptSemanalLimiteInferior) * IsptSemanalPorcentajeExcedente) + IsptSemanalCuotaFija
            ' Converts the monthly tax back to the period. Using the example, 134.52 / 30.4166 * 7
            ' ≈ 30.96.
            col("IMP1").Total = IsptSemanalISPTDet / _DIAS_PROYECTADOS * ibase_semanal_total
            ' For IMP1 the captured amounts apply only when the concept is flagged Capturado,
            ' unlike PGR1 and CRED, which take any nonzero Cap.
            If col("IMP1").Capturado Then
                If col("IMP1").Cap1 <> 0 Then
                    col("IMP1").Total = col("IMP1").Cap1
                ElseIf col("IMP1").Cap2 <> 0 Then
                    col("IMP1").Total = col("IMP1").Cap2
                ElseIf col("IMP1").Cap3 <> 0 Then
                    col("IMP1").Total = col("IMP1").Cap3
                End If
            End If
            SubsiSemanalLimiteInf = mSubsidio.LimiteInferior
            SubsiSemanalCuotaFija = mSubsidio.CuotaFija
            SubsiSemanalProcientoExcedente = mSubsidio.Excedente / 100
            ' The subsidy multiplies the excess over its own lower limit by both the ISR marginal
            ' rate and the subsidy percentage, adds the subsidy fixed fee, and then scales by
            ' gPARAMS02.FactorSubcidio.
            SubsidioSemanalMult = (((pgr1sem - SubsiSemanalLimiteInf) * IsptSemanalPorcentajeExcedente * SubsiSemanalProcientoExcedente) + SubsiSemanalCuotaFija) * gPARAMS02.FactorSubcidio
            col("SUBS").Total = SubsidioSemanalMult / _DIAS_PROYECTADOS * ibase_semanal_total
            ' SUBN receives the share left out by FactorSubcidio. For example, with an unscaled
            ' subsidy of 100 and a factor of 0.8, SUBS gets 80 and SUBN gets 20, both before
            ' de-projection.
            col("SUBN").Total = (((pgr1sem - SubsiSemanalLimiteInf) * IsptSemanalPorcentajeExcedente * SubsiSemanalProcientoExcedente) + SubsiSemanalCuotaFija - SubsidioSemanalMult) / _DIAS_PROYECTADOS * ibase_semanal_total
            ' The employment credit takes only the fixed fee of the matching row; no excess or
            ' rate is applied.
            IsptSemanalCred = mCreditoAlSalario.CuotaFija
            col("CRED").Total = IsptSemanalCred / _DIAS_PROYECTADOS * ibase_semanal_total
            If col("CRED").Cap1 <> 0 Then
                col("CRED").Total = col("CRED").Cap1
            ElseIf col("CRED").Cap2 <> 0 Then
                col("CRED").Total = col("CRED").Cap2
            ElseIf col("CRED").Cap3 <> 0 Then
                col("CRED").Total = col("CRED").Cap3
            End If
            ' Net withholding is ISR minus subsidy minus credit. A positive result goes to 51, and
            ' a zero or negative result is stored as a negative amount in 51A. For example, 30.96
            ' - (10 + 25) = -4.04 goes to 51A, and 51 becomes 0.
            ipagoEx = col("IMP1").Total - (col("SUBS").Total + col("CRED").Total)
            If ipagoEx > 0 Then
                col("51").Total = ipagoEx
                col("51A").Total = 0
            Else
                col("51").Total = 0
                col("51A").Total = ipagoEx
            End If
            ' Overriding 51 or 51A with a captured value does not recompute the other one, so
            ' after an override the two are no longer tied to ipagoEx.
            If col("51").Capturado Then
                If col("51").Cap1 <> 0 Then
                    col("51").Total = col("51").Cap1
                ElseIf col("51").Cap2 <> 0 Then
                    col("51").Total = col("51").Cap2
                ElseIf col("51").Cap3 <> 0 Then
                    col("51").Total = col("51").Cap3
                End If
            End If
            If col("51A").Cap1 <> 0 Then
                col("51A").Total = col("51A").Cap1
            ElseIf col("51A").Cap2 <> 0 Then
                col("51A").Total = col("51A").Cap2
            ElseIf col("51A").Cap3 <> 0 Then
                col("51A").Total = col("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & cpt.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR on annual-type payments with the average-rate method. Each of concepts 30, 21
    ''' and 29 under regulation 86 has its taxable amount spread over 365 days into a 30-day month
    ''' and added to the monthly salary. The extra ISR divided by that monthly slice gives a rate,
    ''' which is applied to the full amount. For example, 3650 gives a slice of 300; if the extra
    ''' ISR is 30, the rate is 0.10 and the tax is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _col As CLS_COLLECTION_CONCEPTOS
        Dim _ss_tot As Double
        Dim _pind As Double
        Dim _saldo As Double
        Dim _base_isr As Double
        Dim _diff_isr As Double
        Dim _tas_prom_mens As Double
        Dim _pmens_mon As Double
        Dim _pvaca_mon As Double
        Dim _prima_vaca As Double
        Dim _dias_mes As Integer
        Dim cptMensual As New CLS_IMPUESTOS
        Dim cptBaseMes As New CLS_IMPUESTOS
        Dim cptBaseMesMasPrima As New CLS_IMPUESTOS
        Try
            _col = mCONCEPTOS
            _pind = 0
            _pvaca_mon = 0
            _prima_vaca = 0
            _dias_mes = 30
            _ss_tot = mTRABAJADOR.SueldoDiario * _dias_mes
            ' The ISR on salary alone is the baseline that all three branches subtract, so it must
            ' be computed before them.
            cptMensual.CalculoReglamento113SinSubsEmp_(_ss_tot)

            If _col.Item("30").Reglamento = 86 Then
                ' When 51B is captured, Cap1 is used and the concept 30 calculation is skipped;
                ' the final assignment to 51B below also uses Cap1 directly.
                If (_col.Item("51B").Capturado) Then
                    _pind = _col.Item("51B").Cap1
                Else
                    ' Only the taxable part is used: the concept 30 total minus its exempt
                    ' counterpart EX30.
                    _saldo = _col.Item("30").Total - _col.Item("EX30").Total
                    _tas_prom_mens = _saldo / 365 * _dias_mes
                    _base_isr = _ss_tot + _tas_prom_mens
                    cptBaseMes.CalculoReglamento113SinSubsEmp_(_base_isr)
                    _diff_isr = cptBaseMes.ISPT - cptMensual.ISPT
                    ' A zero slice would make the rate a division by zero, so the portion is set
                    ' to 0 instead.
                    If _tas_prom_mens <> 0 Then
                        _pmens_mon = _diff_isr / _tas_prom_mens
                        _pind = _saldo * _pmens_mon
                    Else
                        _pind = 0
                    End If
                    ' A captured, nonzero annual adjustment in 890Z or 590Z cancels only the
                    ' concept 30 portion; the 21 and 29 portions still add up below.
                    If (_col.Item("890Z").Capturado Or _col.Item("590Z").Capturado) Then
                        If (_col.Item("890Z").Cap1 <> 0 Or _col.Item("590Z").Cap1 <> 0) Then
                            _pind = 0
                        End If
                    End If
                End If
            Else
                _pind = 0
            End If

            If _col.Item("21").Reglamento = 86 Then
                _saldo = _col.Item("21").Total - _col.Item("EX21").Total
                _tas_prom_mens = _saldo / 365 * _dias_mes
                _base_isr = _ss_tot + _tas_prom_mens
                ' cptBaseMesMasPrima is reused for concepts 21 and 29; each call recalculates from
                ' the new base, and ISPT is read immediately after, before the next call.
                cptBaseMesMasPrima.CalculoReglamento113SinSubsEmp_(_base_isr)
                _diff_isr = cptBaseMesMasPrima.ISPT - cptMensual.ISPT
                If _tas_prom_mens <> 0 Then
                    _pmens_mon = _diff_isr / _tas_prom_mens
                    _pvaca_mon = _saldo * _pmens_mon
                Else
                    _pvaca_mon = 0
                End If
            Else
                _pvaca_mon = 0
            End If

            If _col.Item("29").Reglamento = 86 Then
                ' Unlike concepts 30 and 21, the full total of concept 29 is used, with no exempt
                ' amount subtracted.
                _saldo = _col.Item("29").Total
                _tas_prom_mens = _saldo / 365 * _dias_mes
                _base_isr = _ss_tot + _tas_prom_mens
                cptBaseMesMasPrima.CalculoReglamento113SinSubsEmp_(_base_isr)
                _diff_isr = cptBaseMesMasPrima.ISPT - cptMensual.ISPT
                If _tas_prom_mens <> 0 Then
                    _pmens_mon = _diff_isr / _tas_prom_mens
                    _prima_vaca = _saldo * _pmens_mon
                Else
                    _prima_vaca = 0
                End If
            Else
                _prima_vaca = 0
            End If

            If _col.Item("51B").Capturado Then
                _col.Item("51B").Total = _col.Item("51B").Cap1
            Else
                ' The three portions are summed, and a negative sum is floored at 0. A captured
                ' 51B takes Cap1 as is, even when it is zero.
                _col.Item("51B").Total = _pind + _pvaca_mon + _prima_vaca

                If _col.Item("51B").Total < 0 Then _col.Item("51B").Total = 0
            End If


            ' In a period flagged IsEspecial but not IsEspecial2, the regular ISR concepts 51A,
            ' 51, IMP1 and CRED are zeroed. Any values d_51_ISPT_SA_ wrote earlier in the same
            ' pass are lost.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                _col.Item("51A").Total = 0
                _col.Item("51").Total = 0
                _col.Item("IMP1").Total = 0
                _col.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_INS.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C to tax on PGR3 at the employee's effective monthly rate, unless a captured amount
    ''' is present.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim _diasMes As Integer
        Dim _baseMes As Double
        Dim _baseMesMasPrima As Double = 0
        Dim cptBaseMes As New CLS_IMPUESTOS
        Dim _ImpuestoTotal As Double

        Try


            Dim cptConcept As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            ' When captured, the first nonzero Cap wins, and if all three are zero the total is
            ' forced to 0 rather than left unchanged.
            If cptConcept.Capturado Then
                If cptConcept.Cap1 <> 0 Then
                    cptConcept.Total = cptConcept.Cap1
                ElseIf cptConcept.Cap2 <> 0 Then
                    cptConcept.Total = cptConcept.Cap2
                ElseIf cptConcept.Cap3 <> 0 Then
                    cptConcept.Total = cptConcept.Cap3
                Else
                    cptConcept.Total = 0
                End If
            Else
                ' The month length comes from the period start date, so a February start uses 28
                ' or 29 days and a July start uses 31.
                _diasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                _baseMes = mTRABAJADOR.SueldoDiario * _diasMes
                cptBaseMes.CalculoReglamento113SinSubsEmp_(_baseMes)
                ' The effective rate is ISR on the monthly salary divided by that salary. For
                ' example, with a daily wage of 300 over 31 days the salary is 9300; an ISR of 930
                ' gives a rate of 0.10, so a PGR3 of 50000 yields 5000.
                _baseMesMasPrima = cptBaseMes.ISPT / _baseMes
                'no se calcula ISPT adicional, mas bien se toma del calculo de indemnizaciones
                _ImpuestoTotal = mCONCEPTOS.Item("PGR3").Total * _baseMesMasPrima
                ' A negative tax is not kept in 51C; its magnitude goes to concept 800, and 51C is
                ' set to 0.
                If _ImpuestoTotal < 0 Then
                    mCONCEPTOS.Item("800").Total = _ImpuestoTotal * -1
                    cptConcept.Total = 0
                Else
                    cptConcept.Total = _ImpuestoTotal
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D by its sign. A negative Cap1 is written to
    ''' 890Z as a positive amount, and a positive one is written to 590Z. Then 51D is fully cleared
    ''' and uncaptured, so a second call, or a later d_51D_ISR_AJUSTE_ANUAL_, finds nothing to copy.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cptConcept As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If cptConcept.Capturado Then
                If cptConcept.Cap1 <> 0 Then
                    If cptConcept.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = cptConcept.Cap1 * -1
                    ElseIf cptConcept.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = cptConcept.Cap1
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

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Uses the first nonzero Cap without checking Capturado; if all are zero, the existing
            ' 51B total is left untouched.
            If col.Item("51B").Cap1 <> 0 Then
                col.Item("51B").Total = col.Item("51B").Cap1
            ElseIf col.Item("51B").Cap2 <> 0 Then
                col.Item("51B").Total = col.Item("51B").Cap2
            ElseIf col.Item("51B").Cap3 <> 0 Then
                col.Item("51B").Total = col.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds 51C either from the captured Cap1 or, when not captured, from the employee's 51C
    ''' balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim _Saldo As CLS_SALDOS
        Dim _remanente As Double
        Try

            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    ' Each 51C balance contributes its installment while something remains
                    ' afterwards; otherwise it contributes the whole remaining balance. For
                    ' example, a balance of 500 with an installment of 200 adds 200 and leaves
                    ' 300, while 150 with 200 adds 150 and leaves 0. The amounts add onto whatever
                    ' 51C already holds, and the Saldo field keeps only the last matching balance.
                    For Each _Saldo In mSALDOS
                        If _Saldo.ClaveConcepto = "51C" Then
                            _remanente = _Saldo.Saldo - _Saldo.Descuento
                            With mCONCEPTOS.Item("51C")
                                .Total += IIf(_remanente > 0, _Saldo.Descuento, _Saldo.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(_remanente > 0, _remanente, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same priority rule as for 51B: the first nonzero Cap sets 51E, and if none is set
            ' the total is kept.
            If col.Item("51E").Cap1 <> 0 Then
                col.Item("51E").Total = col.Item("51E").Cap1
            ElseIf col.Item("51E").Cap2 <> 0 Then
                col.Item("51E").Total = col.Item("51E").Cap2
            ElseIf col.Item("51E").Cap3 <> 0 Then
                col.Item("51E").Total = col.Item("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the captured Cap1 into 51B, even when it is zero. Exento and Gravado are reset to 0
    ''' in every case, so 51B never carries an exempt or taxable split.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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

    ''' <summary>
    ''' Same capture copy for 51C. When not captured, the total written by d_51xx_REGLAMENTO_79_ or
    ''' d_51C_AJUSTE_CREDITO_ is left as is, and only Exento and Gravado are cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' If d_51D_AjusteAnualIspt ran first, Capturado is already False and Cap1 is 0, so
                ' this copy does not happen.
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

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture copy and reset of the exempt and taxable split for 51E.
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

    ''' <summary>
    ''' ISR on fees is a flat 10% of the 01A total with no captured override. For example, 10000
    ''' gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim _isrH As Double
                _isrH = .Item("01A").Total * 0.1
                .Item("51G").Total = _isrH

            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture copy and reset of the exempt and taxable split for 51H.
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

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture copy and reset of the exempt and taxable split for 51I.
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

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' VAT on fees is 16% of 01A stored as a negative amount. For example, 10000
                    ' gives -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Retained VAT is two thirds of the 51J VAT with the sign reversed, so 51J
                    ' must be computed first in the same pass. For example, -1600 gives 1066.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
