' Works out individual payroll concepts for one worker and one period: savings-fund interest and
' refunds, pantry vouchers, incapacity subsidy, travel expenses, net-salary adjustments, manual
' adjustments and several income-tax variants. Each method looks up concepts in the shared
' mCONCEPTOS collection by key and sets Total from captured values (Cap1, Cap2, Cap3), from
' balances in mSALDOS, or from a formula. It then splits the result into Exento and Gravado and
' writes it into companion accumulator concepts such as EX42A, EX44, EX49, PSGR, PGR1 and 51B. The
' tax methods read those accumulators plus the month-to-date figures in mANUALES, so p_50 and p_45
' must run before d_51_ISPT_, p_44 before p_44A, and p_48 before d_51_ISPTSINSUBS_. Exceptions are
' shown in a message box and not rethrown, so the caller carries on with whatever the concepts
' already hold.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULARIOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_ASIMILADOS
Imports MinetraModComunes

Partial Public Class CLS_WELDETEC_CV : Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the total from Cap1 only when the concept is captured; otherwise it keeps the Total
    ''' already on the item. The whole amount is treated as exempt, e.g. Cap1 = 250 gives Total 250,
    ''' Exento 250, Gravado 0 and EX42A 250.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim C42A As CLS_CONCEPTO = .Item("42A")

                If C42A.Capturado = True Then
                    C42A.Total = C42A.Cap1
                End If

                C42A.Exento = C42A.Total
                C42A.Gravado = 0
                ' EX42A is assigned rather than added to, so running this method twice gives the
                ' same result.
                mCONCEPTOS.Item("EX42A").Total = C42A.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the captures in priority order Cap1, Cap2, Cap3, and the first non-zero one wins. For
    ''' example, Cap1 = 0 and Cap2 = 80 gives Total 80, and all three at zero gives 0.
    ''' </summary>
    Public Function p_42B_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim C42B As CLS_CONCEPTO = .Item("42B")

                If C42B.Capturado = True Then
                    If C42B.Cap1 <> 0 Then
                        C42B.Total = C42B.Cap1
                    ElseIf C42B.Cap2 <> 0 Then
                        C42B.Total = C42B.Cap2
                    ElseIf C42B.Cap3 <> 0 Then
                        C42B.Total = C42B.Cap3
                    Else
                        C42B.Total = 0
                    End If
                End If

                ' Both parts are forced to zero, so this concept adds to neither the
                ' exempt/taxable split nor any EX accumulator.
                C42B.Exento = 0
                C42B.Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_42B_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 takes priority; otherwise the total comes from the balance stored under key
    ''' "54". The whole amount is exempt, so Gravado always works out to zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS

                Dim C44 As CLS_CONCEPTO = .Item("44")

                If C44.Capturado = True Then
                    C44.Total = C44.Cap1
                Else
                    ' The balance is checked for Nothing before Saldo is read, so a worker with no
                    ' "54" balance keeps the Total already on the concept.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        C44.Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                C44.Exento = C44.Total
                C44.Gravado = C44.Total - C44.Exento
                ' EX44 is overwritten here, while p_44A adds to it. This method must therefore run
                ' first, or it would wipe out the 44A part. For example, balance 54 = 1200 gives
                ' EX44 1200, then balance 54A = 900 brings it to 2100.
                mCONCEPTOS.Item("EX44").Total = C44.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim C44A As CLS_CONCEPTO = .Item("44A")

                If C44A.Capturado = True Then
                    C44A.Total = C44A.Cap1
                Else
                    ' As in p_44, a missing "54A" balance leaves Total unchanged rather than
                    ' zeroing it.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        C44A.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                C44A.Exento = C44A.Total
                C44A.Gravado = C44A.Total - C44A.Exento
                ' Accumulates onto EX44 instead of a separate EX44A key, so the combined exempt
                ' refund ends up in one concept.
                mCONCEPTOS.Item("EX44").Total += C44A.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the monthly pantry-voucher amount (45), caps its exempt part, and mirrors the
    ''' exempt part into concepts 49 and EX49. Any excess over the exempt part is pushed into the
    ''' PSGR taxable accumulator.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR

                    Dim nCLS_CONCEPTOs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim NOMINA_TRABAJADOR = mTRABAJADOR


                    ' AplicaUma = "SI" picks the daily UMA and anything else picks the daily
                    ' minimum wage; the Exento_UMA flag makes the same choice for the exempt
                    ' limit. IIf evaluates both sides, so both parameters are always read.
                    Dim mBASICO_UMA As Double = IIf(nCLS_CONCEPTOs.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mEXENTO_UMA As Double = IIf((mCONCEPTOS.Item("45").Exento_UMA = True), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim mBASICO As Double = mBASICO_UMA * 30
                    mBASICO = Redondea(mBASICO)
                    Dim mEXENTO As Double = mEXENTO_UMA * 30
                    ' The monthly exempt limit is the chosen daily value times 30, less what EX49
                    ' has already used this month, with a floor of zero. For example, daily 100
                    ' gives 3000, and with 1000 already accumulated 2000 remains.
                    mEXENTO = mEXENTO - mAnuales("EX49").AcumuladoMensual
                    mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
                    mEXENTO = Redondea(mEXENTO)

                    Dim mEstimado As Double = 0
                    Dim mGravadoAux As Double = 0

                    ' A captured Cap1 becomes both the gross amount and the exempt estimate, which
                    ' bypasses the caps below. If the concept is not captured and the period is
                    ' not a month-end, mGravadoAux stays 0 and nothing is written.
                    If nCLS_CONCEPTOs.Item("45").Capturado = True Then
                        mGravadoAux = nCLS_CONCEPTOs.Item("45").Cap1
                        mEstimado = mGravadoAux
                    ElseIf mPERIODO.IsMesFin Then
                        'Factor a Dias A Pagar
                        Dim mNumDias As Double
                        ' A hire or re-entry ("A" or "R") dated inside the period counts the days
                        ' from that date to period end, inclusive. For example, a movement on the
                        ' 10th with a period end on the 30th gives 21 days.
                        If (NOMINA_TRABAJADOR.UltimoMovimiento = "A" Or NOMINA_TRABAJADOR.UltimoMovimiento = "R") _
                            And (NOMINA_TRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And _
                            NOMINA_TRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then

                            mNumDias = DateDiff(DateInterval.DayOfYear, NOMINA_TRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                        Else
                            ' Otherwise the days are the current and month-to-date DVIG and DVAC,
                            ' plus the current DPEND and DPXP.
                            mNumDias = nCLS_CONCEPTOs.Item("DVIG").Total + nCLS_CONCEPTOs.Item("DVAC").Total + mAnuales.Item("DVIG").AcumuladoMensual + mAnuales.Item("DVAC").AcumuladoMensual + nCLS_CONCEPTOs.Item("DPEND").Total + nCLS_CONCEPTOs.Item("DPXP").Total
                        End If
                        ' Incapacity days (current plus month-to-date) are taken off only when
                        ' there are days to pay, and the result is then floored at zero. IIf
                        ' evaluates both sides, so the DINCAP items are read even when the day
                        ' count is 0.
                        mNumDias = mNumDias - IIf(mNumDias > 0, (nCLS_CONCEPTOs.Item("DINCAP").Total + mAnuales.Item("DINCAP").AcumuladoMensual), 0)
                        mNumDias = IIf(mNumDias < 0, 0, mNumDias)


                        Dim mDiasMesActual As Double
                        ' The first character of the trimmed worker type chooses the formula.
                        ' Types other than "S" or "C" leave mGravadoAux at 0, so no voucher is
                        ' written.
                        If Mid(NOMINA_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            mBASICO = 501
                            mGravadoAux = gPARAMS02.ValesDespensaSc

                            mDiasMesActual = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            ' Prorates the fixed ValesDespensaSc amount by the days paid over the
                            ' days in the month of FechaInicial, then adds 1. For example, 600 /
                            ' 30 × 21 + 1 = 421.
                            mGravadoAux = (mGravadoAux / mDiasMesActual) * mNumDias + 1

                        ElseIf Mid(NOMINA_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                            mBASICO = 701
                            mDiasMesActual = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            If (NOMINA_TRABAJADOR.UltimoMovimiento = "A" Or NOMINA_TRABAJADOR.UltimoMovimiento = "R") Then
                                mGravadoAux = NOMINA_TRABAJADOR.SueldoDiario * mNumDias * gPARAMS02.ValesDespensaCp + 1
                            Else
                                mGravadoAux = NOMINA_TRABAJADOR.SueldoDiario * mNumDias * gPARAMS02.ValesDespensaCp + 1
                            End If
                        End If

                        mGravadoAux = Redondea(mGravadoAux)

                        ' Caps the gross at the branch limit (501 or 701), and the exempt estimate
                        ' is then the lower of the gross and the remaining monthly exempt limit.
                        ' For example, a gross of 421 against a remaining limit of 300 gives 300.
                        If mGravadoAux > mBASICO Then mGravadoAux = mBASICO

                        If mGravadoAux > mEXENTO Then
                            mEstimado = mEXENTO
                        Else
                            mEstimado = mGravadoAux
                        End If
                    End If

                    ' Results are written only for a positive gross. The part of 45 above its
                    ' exempt estimate is added to PSGR; with 421 and 300 that adds 121. Because it
                    ' adds with +=, a second run in the same calculation would count it twice.
                    If mGravadoAux > 0 Then
                        mCONCEPTOS.Item("45").Total = mGravadoAux
                        mCONCEPTOS.Item("45").Exento = mEstimado
                        mCONCEPTOS.Item("49").Total = mEstimado
                        mCONCEPTOS.Item("49").Exento = mEstimado
                        mCONCEPTOS.Item("EX49").Total = mEstimado

                        mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                    End If

                End With
            End With
            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter differs from its default. The first non-zero
    ''' capture chooses the formula: Cap1 days at 0.4 times SueldoDiario, Cap2 days at the full
    ''' daily wage, or Cap3 as a direct amount. For example, a daily wage of 500 with Cap1 = 3 gives
    ''' 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim NOMINA_TRABAJADOR = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> Nothing Then
                    ' If all three captures are zero, Total keeps its earlier value.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = (NOMINA_TRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = (NOMINA_TRABAJADOR.SueldoDiario) * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = (.Item("46").Cap3)
                    End If

                    ' Mode 1 makes the whole subsidy taxable and mode 2 makes it exempt. Any other
                    ' value leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 replaces the Total, and no exempt/taxable split is made here.
    ''' d_51_ISPTSINSUBS_ taxes this Total directly, so this method must run before it.
    ''' </summary>
    Public Function p_48_VIATICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("48").Capturado = True Then
                    .Item("48").Total = .Item("48").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_48_VIATICOS_ : " & ex.Message)
        End Try
    End Function
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Comparing with Nothing here means comparing with the numeric default, so the
                ' first capture that is not zero wins.
                If .Item("50").Cap1 <> Nothing Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> Nothing Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> Nothing Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Adds Total to the PGR1 taxable base even when nothing was captured, in which
                ' case it adds whatever Total already held. d_51_ISPT_ reads PGR1, so this method
                ' must run before it; for example, Cap2 = 350 raises PGR1 by 350.
                .Item("PGR1").Total += .Item("50").Total

                ' The adjustment is fully taxable.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture overrides 890Z. d_51_ISPT_ can also write this concept, so the order of the
    ''' two calls decides which value is kept when there is a capture.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 890Z: Cap1 replaces the Total only when the concept is captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out extra withholding (51B) for concepts flagged with Reglamento 86 by a marginal-rate
    ''' method. The base is SueldoDiario times the days in the month; each flagged amount is spread
    ''' as amount / 365 × 30.4, the tax is recalculated on base plus share, and the tax difference
    ''' divided by the share gives a rate applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' IMPUESTOSS keeps the baseline tax. IMPUESTOSU is reused for each raised base, so its
        ' ISPT must be read straight after each call, before the next one overwrites it.
        Dim IMPUESTOSS As New CLS_IMPUESTOS
        Dim IMPUESTOSU As New CLS_IMPUESTOS
        Dim IMPPTU As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim mDiasMesActual As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSDI As Double = mTRABAJADOR.SueldoDiario * mDiasMesActual
                IMPUESTOSS.CalculoReglamento113SinSubsEmp_(mSDI)

                Dim monto_proporcional, monto_mensual As Double
                Dim monto_proporcional86, monto_proporcional31C, monto_proporcional88A, impuesto86, impuesto88A, sdinuevo As Double
                Dim impuesto86I As Double
                monto_proporcional86 = 0
                monto_proporcional31C = 0
                monto_proporcional88A = 0
                impuesto86 = 0
                impuesto88A = 0
                Dim monto_proporcional28 As Double
                Dim impuesto28 As Double
                monto_proporcional28 = 0
                impuesto28 = 0
                ' For 31 only the taxable part (Total minus EX31) is used, and a zero amount skips
                ' the work. Worked example: 3650 gives a monthly share of 304; if the tax rises by
                ' 60.8, the rate is 0.2 and the result is 730.
                If .Item("31").Reglamento = 86 Then
                    monto_proporcional = .Item("31").Total - .Item("EX31").Total
                    If monto_proporcional <> 0 Then
                        monto_mensual = (monto_proporcional / 365) * 30.4
                        sdinuevo = mSDI + monto_mensual

                        IMPUESTOSU.CalculoReglamento113SinSubsEmp_(sdinuevo)
                        impuesto86 = IMPUESTOSU.ISPT - IMPUESTOSS.ISPT

                        ' Guards the division; a zero monthly share gives a zero contribution
                        ' instead of a division by zero.
                        If monto_mensual <> 0 Then
                            impuesto86I = (impuesto86 / monto_mensual)
                            monto_proporcional86 = (monto_proporcional * impuesto86I)

                        Else
                            monto_proporcional86 = 0
                        End If
                    End If
                Else
                    monto_proporcional86 = 0
                End If

                ' 31C, 04A and 28 use their full Total, and unlike 31 they do not skip a zero
                ' amount. A zero amount still gives 0 through the monthly-share guard.
                If .Item("31C").Reglamento = 86 Then
                    monto_proporcional = .Item("31C").Total
                    monto_mensual = (monto_proporcional / 365) * 30.4
                    sdinuevo = mSDI + monto_mensual

                    IMPUESTOSU.CalculoReglamento113SinSubsEmp_(sdinuevo)
                    impuesto86 = IMPUESTOSU.ISPT - IMPUESTOSS.ISPT

                    If monto_mensual <> 0 Then
                        impuesto86I = (impuesto86 / monto_mensual)
                        monto_proporcional31C = (monto_proporcional * impuesto86I)

                    Else
                        monto_proporcional31C = 0
                    End If
                Else
                    monto_proporcional31C = 0
                End If

                If .Item("04A").Reglamento = 86 Then
                    monto_proporcional = .Item("04A").Total
                    monto_mensual = (monto_proporcional / 365) * 30.4
                    sdinuevo = mSDI + monto_mensual

                    IMPUESTOSU.CalculoReglamento113SinSubsEmp_(sdinuevo)
                    impuesto88A = IMPUESTOSU.ISPT - IMPUESTOSS.ISPT

                    If monto_mensual <> 0 Then
                        impuesto86I = (impuesto88A / monto_mensual)
                        monto_proporcional88A = (monto_proporcional * impuesto86I)

                    Else
                        monto_proporcional88A = 0
                    End If
                Else
                    monto_proporcional88A = 0
                End If
                If .Item("28").Reglamento = 86 Then
                    monto_proporcional = .Item("28").Total
                    monto_mensual = (monto_proporcional / 365) * 30.4
                    sdinuevo = mSDI + monto_mensual

                    IMPUESTOSU.CalculoReglamento113SinSubsEmp_(sdinuevo)
                    impuesto28 = IMPUESTOSU.ISPT - IMPUESTOSS.ISPT

                    If monto_mensual <> 0 Then
                        impuesto86I = (impuesto28 / monto_mensual)
                        monto_proporcional28 = (monto_proporcional * impuesto86I)

                    Else
                        monto_proporcional28 = 0
                    End If
                Else
                    monto_proporcional28 = 0
                End If

                ' 51B is assigned the sum of the four contributions, so it is replaced rather than
                ' accumulated on each run.
                .Item("51B").Total = monto_proporcional86 + monto_proporcional88A + monto_proporcional31C +
                    monto_proporcional28
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole calculation to CalculaISRNominaSegunTabla with the same three arguments, and
    ''' only adds the message-box error report.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the period's income tax (IMP1), employment credit (CRED) and the resulting
    ''' withholding (51) or negative balance (51A). At month start it projects the period's pay to a
    ''' month and prorates the tax back to the days paid. Later in the month it taxes the
    ''' month-to-date total and subtracts the tax already booked in mANUALES.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Days actually paid in this period; at month start they drive both the
                    ' scaling up of pay and the scaling back of tax.
                    Dim mDiasReales As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                    Dim mDiasDVIG As Double = mANUALES.Item("DVIG").AcumuladoMensual
                    Dim mDiasDPEND As Double = mANUALES.Item("DPEND").AcumuladoMensual
                    Dim mDiasDVAC As Double = mANUALES.Item("DVAC").AcumuladoMensual
                    Dim mDiasDPXP As Double = mANUALES.Item("DPXP").AcumuladoMensual


                    Dim mSalarios As Double
                    If mPERIODO.IsMesInicio Then

                        If mDiasReales > 0 Then
                            ' For example, 7000 of taxable pay over 15 days gives 7000 / 15 ×
                            ' 30.4166 ≈ 14194.41. With zero days the base becomes 0 instead of
                            ' dividing by zero.
                            mSalarios = (.Item("PGR1").Total + .Item("PSGR").Total) / mDiasReales * 30.4166
                        Else
                            mSalarios = 0
                        End If
                    Else
                        mSalarios = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual
                    End If


                    ' A captured PGR1 replaces the Total and rebuilds the base from it alone,
                    ' leaving out PSGR. It is scaled by the days at any point in the month, not
                    ' only at month start.
                    If .Item("PGR1").Cap1 <> Nothing Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mSalarios = IIf(mDiasReales > 0, .Item("PGR1").Total / mDiasReales * 30.4166, 0)
                    ElseIf .Item("PGR1").Cap2 <> Nothing Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mSalarios = IIf(mDiasReales > 0, .Item("PGR1").Total / mDiasReales * 30.4166, 0)
                    ElseIf .Item("PGR1").Cap3 <> Nothing Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mSalarios = IIf(mDiasReales > 0, .Item("PGR1").Total / mDiasReales * 30.4166, 0)
                    End If

                    Dim InfoTablaMensual As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSalarios)
                    Dim InfoTablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSalarios)
                    Dim InfoTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSalarios)

                    Dim mLimInf, mCuotaFija, mExcedente As Double
                    mLimInf = InfoTablaMensual.LimiteInferior
                    mCuotaFija = InfoTablaMensual.CuotaFija
                    mExcedente = InfoTablaMensual.Excedente / 100
                    ' Tax is (base − lower limit) × rate% + fixed fee. For example, (14194.41 −
                    ' 10000) × 0.20 + 1000 ≈ 1838.88.
                    Dim mImpuesto As Double = (mSalarios - mLimInf) * mExcedente + mCuotaFija 'TOTAL

                    Dim mImpuestoSueldo As Double = mImpuesto
                    ' At month start that monthly tax is prorated to the days paid, e.g. 1838.88 /
                    ' 30.4166 × 15 ≈ 906.85. Otherwise the month-to-date IMP1 is subtracted so
                    ' that only the difference is charged now.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = mImpuesto / 30.4166 * mDiasReales
                    Else

                        .Item("IMP1").Total = mImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                    End If


                    ' The credit is the fixed fee of table 115 for the same base, prorated or net
                    ' of the month-to-date CRED in the same way as the tax. A captured CRED then
                    ' overrides it.
                    Dim mCredito As Double = InfoTablaCredito.CuotaFija
                    Dim mCreditoSueldo As Double = mCredito
                    If mPERIODO.IsMesInicio Then
                        .Item("CRED").Total = mCredito / 30.4166 * mDiasReales
                    Else

                        .Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                    End If


                    If .Item("CRED").Cap1 <> Nothing Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> Nothing Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> Nothing Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' The net is the tax minus the credit; a negative value means the credit
                    ' exceeds the tax.
                    Dim mAPagarAuxiliar As Double = .Item("IMP1").Total - .Item("CRED").Total
                    Dim mImpuestoUnitario As Double = 0

                    ' At month end, with withholding already booked this month and a negative
                    ' current net, the month's full tax minus credit is recalculated and compared
                    ' with what was withheld. In this branch 51 and 51A are not written.
                    If mPERIODO.IsMesFin And mANUALES.Item("51").AcumuladoMensual > 0 And mAPagarAuxiliar < 0 Then

                        mImpuestoUnitario = mImpuestoSueldo - mCreditoSueldo

                        If mImpuestoUnitario > 0 Then
                            mImpuestoUnitario = mImpuestoUnitario - mANUALES.Item("51").AcumuladoMensual

                            ' For example, 900 − 400 = 500 against 650 already withheld gives
                            ' −150, so 890Z becomes 150. It becomes 0 when the worker has
                            ' Aplica_Dev_ISR off.
                            .Item("890Z").Total = IIf(mImpuestoUnitario < 0, mImpuestoUnitario * -1, mImpuestoUnitario)
                            .Item("890Z").Total = IIf(mTRABAJADOR.Aplica_Dev_ISR = True, .Item("890Z").Total, 0)
                        Else
                            ' When the month's tax does not exceed its credit, everything withheld
                            ' this month goes to 890Z, again only when Aplica_Dev_ISR is on.
                            .Item("890Z").Total = IIf(mTRABAJADOR.Aplica_Dev_ISR = True, mANUALES.Item("51").AcumuladoMensual, 0)
                        End If
                    Else

                        ' A positive net goes to 51 with 51A at zero. Otherwise 51 becomes zero
                        ' and 51A takes the net, including an exact zero.
                        If mAPagarAuxiliar > 0 Then
                            .Item("51").Total = mAPagarAuxiliar
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = mAPagarAuxiliar
                        End If
                    End If

                    ' Captures override the calculated result in the order Cap1, Cap2, Cap3.
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 <> Nothing Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> Nothing Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> Nothing Then
                            .Item("51").Total = .Item("51").Cap3
                        ' When all three captures are zero, Total is set to Cap1, so a captured
                        ' concept with no amounts forces the withholding to zero.
                        ElseIf .Item("51").Cap1 = Nothing Then
                            .Item("51").Total = .Item("51").Cap1
                        End If
                    End If

                    ' Same override for the negative balance, with the same forcing to zero when
                    ' every capture is zero.
                    If .Item("51A").Capturado = True Then
                        If .Item("51A").Cap1 <> Nothing Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> Nothing Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> Nothing Then
                            .Item("51A").Total = .Item("51A").Cap3
                        ElseIf .Item("51A").Cap1 = Nothing Then
                            .Item("51A").Total = .Item("51A").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spreads the tax evenly over the months left. It projects the current PGR1 over the remaining
    ''' periods, taxes the projected total less the tax already booked, and divides the result by
    ''' the periods left.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' The count of remaining periods includes the current one, with a floor of 1.
                    ' For example, 4 periods with the current one being the 2nd gives 3.
                    Dim Meses_Restantes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If Meses_Restantes <= 0 Then
                        Meses_Restantes = 1
                    End If

                    Dim mSalarios As Double
                    ' A captured Cap1 is taken as the whole projected base. Otherwise the base is
                    ' PGR1 × remaining + month-to-date PGR1, e.g. 5000 × 3 + 5000 = 20000.
                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mSalarios = .Item("PGR1").Total
                    Else
                        mSalarios = .Item("PGR1").Total * Meses_Restantes + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' With no positive PGR1 the tax, credit and SUBS are zeroed and no table
                    ' lookup happens.
                    If .Item("PGR1").Total > 0 Then

                        Dim InfoTablaMensual As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSalarios)
                        Dim InfoTablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSalarios)
                        Dim InfoTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSalarios)

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            Dim mLimInf, mCuotaFija, mExcedente, mImpuesto As Double
                            mLimInf = InfoTablaMensual.LimiteInferior
                            mCuotaFija = InfoTablaMensual.CuotaFija
                            mExcedente = InfoTablaMensual.Excedente / 100
                            mImpuesto = (mSalarios - mLimInf) * mExcedente + mCuotaFija 'TOTAL
                            .Item("IMP1").Total = mImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        End If
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            Dim mCredito As Double = InfoTablaCredito.CuotaFija
                            .Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual

                        End If
                        ' The division applies to captured IMP1 and CRED values as well as
                        ' calculated ones. For example, a tax of 3000 less 500 already booked
                        ' gives 2500 / 3 ≈ 833.33 for this period.
                        .Item("IMP1").Total = .Item("IMP1").Total / Meses_Restantes
                        .Item("CRED").Total = .Item("CRED").Total / Meses_Restantes
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0

                    End If

                    Dim mAPagarAuxiliar As Double = .Item("IMP1").Total - .Item("CRED").Total

                    ' An exactly zero net writes neither 51 nor 51A, so both keep their earlier
                    ' values.
                    If mAPagarAuxiliar > 0 Then
                        .Item("51").Total = mAPagarAuxiliar
                        .Item("51A").Total = 0
                    ElseIf mAPagarAuxiliar < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mAPagarAuxiliar

                    End If

                    ' A captured 51 takes Cap1 and zeroes 51A. The 51A check runs afterwards, so
                    ' if both are captured, 51A wins and 51 ends at zero.
                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the calculation, including the Operacion text, to CalculaISRNominaIncisoCMixto, and
    ''' only adds error reporting.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)


        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Taxes the travel-expense total (48) on its own with the monthly table, applying no credit
    ''' and no month-to-date deductions.
    ''' </summary>
    Public Overridable Function d_51_ISPTSINSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim SDb As Double = .Item("48").Total
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0


                    ' For example, SDb = 5000 with a lower limit of 4000, a rate of 10% and a fee
                    ' of 200 gives 300 for IMP1 and 51.
                    Dim InfoTablaMensual As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SDb)

                    Dim mLimInf, mCuotaFija, mExcedente, mImpuesto As Double
                    mLimInf = InfoTablaMensual.LimiteInferior
                    mCuotaFija = InfoTablaMensual.CuotaFija
                    mExcedente = InfoTablaMensual.Excedente / 100
                    mImpuesto = (SDb - mLimInf) * mExcedente + mCuotaFija 'TOTAL
                    .Item("IMP1").Total = mImpuesto

                    Dim mAPagarAuxiliar As Double = .Item("IMP1").Total

                    ' All of the tax goes to 51 and 51A is always zero, matching the CRED set to
                    ' zero earlier.
                    .Item("51").Total = mAPagarAuxiliar
                    .Item("51A").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPTSINSUBS_ (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try

    End Function

End Class
