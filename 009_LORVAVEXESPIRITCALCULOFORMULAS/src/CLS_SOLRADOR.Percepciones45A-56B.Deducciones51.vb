' Payroll formulas for one worker that read and write entries of a shared concept collection keyed
' by codes such as "45A", "51", "PGR1", "IMP1" and "CRED". The perception formulas 45A, 50 and 56B
' add their totals into "PGR1", and the formula 51 variants read "PGR1" as their taxable base, so
' the perceptions must run first in a pass for the sum to reach the tax. Each formula 51 variant
' fills "IMP1" (tax) and "CRED" (credit), then nets them: a positive net goes to "51", a negative
' net goes to "51A" as a negative number. Captured amounts ("Capturado" and "Cap1".."Cap3")
' override computed ones at several steps. Every method catches its own exceptions and shows them
' in a message box without rethrowing, so totals already written before the failure remain.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Formula 45A
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                ' The total is reset before the capture check, so when nothing is captured the
                ' concept contributes exactly zero to PGR1, never a leftover value from an earlier
                ' run. The running sum into PGR1 uses +=, so calling this twice for the same
                ' worker counts the amount twice.
                .Item("45A").Total = 0

                ' Only Cap1 is read here; Cap2 and Cap3 are ignored for this concept.
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1


                End If

                'acumula percep - ded
                .Item("PGR1").Total += .Item("45A").Total

                ' The whole amount is treated as taxable: Exento is fixed at 0 and Gravado equals
                ' Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch mErr As Exception
            ' The error is shown but not rethrown, so a failure after the PGR1 addition leaves
            ' PGR1 already increased.
            MessageBox.Show("p_45A_ComplementoVales : " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 46
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                ' A parameter value of 0 turns the formula off entirely and leaves every field of
                ' concept 46 untouched; this concept is not added into PGR1 here.
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    ' The first nonzero capture wins. Cap1 is taken as days paid at 40% of the
                    ' daily salary, Cap2 as days at the full daily salary and Cap3 as a fixed
                    ' amount; for example, a daily salary of 500 with Cap1 = 3 gives 500 × 0.4 × 3
                    ' = 600. With all three at zero, Total keeps its prior value.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Mode 1 makes the whole total taxable and mode 2 makes it wholly exempt; any
                    ' other nonzero mode computes Total but leaves Exento and Gravado as they
                    ' were.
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

        Catch mErr As Exception
            ' The error is reported without rethrowing, so a partial update of concept 46 can
            ' remain.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 50
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                ' Unlike 45A, Total is not reset first, so when nothing is captured the existing
                ' Total of concept 50 is what gets added into PGR1, again with += on every call.
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                'acumula percep - ded
                .Item("PGR1").Total += .Item("50").Total

                ' As with 45A, the full total is taxable.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch mErr As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 56B
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; with all three at
                ' zero, Total is not reset and its prior value is added into PGR1 by the += below.
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1

                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2

                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3

                End If

                'acumula percep - ded
                .Item("PGR1").Total += .Item("56B").Total

                ' Exento is forced to 0, so Gravado always equals Total.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch mErr As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 51B, retencion de PTU por reglamento 86
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSueldoMensual As Double
        Dim mGravadoPTU As Double
        Dim mPTUMensual As Double
        Dim mBaseTotal As Double
        Dim mDiferencia As Double
        Dim mTasa As Double
        Dim mRetencion As Double
        ' Two tax objects are used: one for the salary alone and one for salary plus the monthly
        ' share of profit sharing; the marginal tax between them sets the withholding rate.
        Dim mImpuestoSueldo As New CLS_IMPUESTOS
        Dim mImpuestoTotal As New CLS_IMPUESTOS
        Dim mImpuestoAux As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The monthly salary uses a flat 30 days, while the monthly profit-sharing share
                ' below uses 30.4 days.
                mSueldoMensual = mTRABAJADOR.SueldoDiario * 30
                mRetencion = 0

                ' The tax on salary alone is computed once and reused as the subtraction term for
                ' both concept 31 and concept 31A.
                mImpuestoSueldo.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

                ' Only concepts flagged with Reglamento 86 contribute; otherwise the retention for
                ' that concept is zero.
                If .Item("31").Reglamento = 86 Then
                    ' For concept 31, the taxable part is its total minus its exempt companion
                    ' EX31.
                    mGravadoPTU = .Item("31").Total - .Item("EX31").Total
                    ' The taxable amount is turned into a monthly equivalent: 36500 / 365 × 30.4 =
                    ' 3040.
                    mPTUMensual = mGravadoPTU / 365 * 30.4
                    mBaseTotal = mSueldoMensual + mPTUMensual
                    mImpuestoTotal.CalculoReglamento113SinSubsEmp_(mBaseTotal)
                    ' Marginal tax caused by the monthly share. With a daily salary of 300 the
                    ' salary base is 9000 and the combined base 12040; if the two taxes differ by
                    ' 608, the rate is 608 / 3040 = 0.2 and the retention is 36500 × 0.2 = 7300.
                    mDiferencia = mImpuestoTotal.ISPT - mImpuestoSueldo.ISPT
                    ' A zero monthly share would make the rate a 0/0 division, so the concept adds
                    ' nothing instead.
                    If mPTUMensual <> 0 Then
                        mTasa = mDiferencia / mPTUMensual
                        mRetencion += mGravadoPTU * mTasa
                    Else
                        mRetencion += 0
                    End If
                Else
                    mRetencion += 0
                End If

                ' Concept 31A is handled the same way but without subtracting an exempt part, and
                ' its retention is added to that of 31, reusing the same combined-tax object with
                ' a new base.
                If .Item("31A").Reglamento = 86 Then
                    mGravadoPTU = .Item("31A").Total
                    mPTUMensual = mGravadoPTU / 365 * 30.4
                    mBaseTotal = mSueldoMensual + mPTUMensual
                    mImpuestoTotal.CalculoReglamento113SinSubsEmp_(mBaseTotal)
                    mDiferencia = mImpuestoTotal.ISPT - mImpuestoSueldo.ISPT
                    If mPTUMensual <> 0 Then
                        mTasa = mDiferencia / mPTUMensual
                        mRetencion += mGravadoPTU * mTasa
                    Else
                        mRetencion += 0
                    End If
                Else
                    mRetencion += 0
                End If

                ' Only 51B is written; the intermediate taxes are not stored in the collection.
                .Item("51B").Total = mRetencion

            End With

        Catch mErr As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 51, ISPT segun tabla del periodo
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mEmpleado As CLS_TRABAJADORc = Nothing

        Try
            ' The worker is copied to a variable declared outside Try so the Catch block can
            ' include the worker key in its message.
            mEmpleado = mTRABAJADOR

            With mCONCEPTOS
                Dim mImpuesto, mSubsidio, mNeto As Double
                ' The base is the current PGR1 total with no accumulation or projection; the tax
                ' and subsidy come straight from the period's named table.
                Dim mBase As Double = .Item("PGR1").Total

                mImpuesto = 0
                mSubsidio = 0

                ' A zero or negative base skips the lookup, so both IMP1 and CRED become 0.
                If mBase > 0 Then
                    mImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), mBase)
                    mSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), mBase)
                End If

                .Item("IMP1").Total = mImpuesto
                .Item("CRED").Total = mSubsidio

                ' The sign of the net decides where it goes: for example, tax 120 and credit 200
                ' give -80 in 51A and 0 in 51. A net of exactly zero writes neither, so 51 and 51A
                ' keep their previous totals.
                mNeto = .Item("IMP1").Total - .Item("CRED").Total

                If mNeto > 0 Then
                    .Item("51").Total = mNeto
                    .Item("51A").Total = 0
                ElseIf mNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mNeto
                End If

                ' A captured 51 clears 51A and takes the first nonzero capture; if all captures
                ' are zero, 51 keeps the computed value.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' This runs after the 51 override, so when both are captured 51A wins and 51 ends
                ' at zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With

        Catch mErr As Exception
            ' The error is shown with the worker key and not rethrown.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mEmpleado.Clave.Trim() & "): " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 51, ISR mensual
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mEmpleado As CLS_TRABAJADORc = Nothing

        Try
            ' The worker is kept outside Try so the Catch message can show its key.
            mEmpleado = mTRABAJADOR

            With mCONCEPTOS
                Dim mLimInf, mCuotaFija, mPorcExced, mImpuesto, mCredito, mNeto, mBaseMensual, mDiasActual, mDiasAcum, mDiasTotal As Double
                Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta

                ' Days in the current run include DIASC and SEPD, while the accumulated days from
                ' earlier runs in the month count only DVIG, DPEND and DVAC.
                mDiasActual = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total
                mDiasAcum = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                mDiasTotal = mDiasActual + mDiasAcum

                ' With no positive current income, IMP1, SUBS and CRED are all zeroed, and the
                ' capture overrides for PGR1, IMP1 and CRED are never reached.
                If .Item("PGR1").Total > 0 Then

                    ' At month end the base is the real month's income (accumulated plus current).
                    ' Otherwise the income is projected to a month: accumulated 0, current 5000,
                    ' 15 days and 30.4 projected days give 5000 / 15 × 30.4 ≈ 10133.33. IIf
                    ' evaluates both branches, but Double division by zero days does not throw,
                    ' and zero days selects 0.
                    If mPERIODO.IsMesFin Then
                        mBaseMensual = CDbl(IIf(mDiasActual > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0))
                    Else
                        mBaseMensual = CDbl(IIf(mDiasActual > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) / mDiasActual * mDiasProyecta, 0))
                    End If

                    ' A nonzero capture on PGR1 replaces both the current total and the monthly
                    ' base; it is taken as a monthly amount and not projected.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBaseMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mBaseMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mBaseMensual = .Item("PGR1").Total
                    End If

                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseMensual)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseMensual)
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseMensual)

                    mLimInf = mTabla113.LimiteInferior
                    mCuotaFija = mTabla113.CuotaFija
                    mPorcExced = mTabla113.Excedente / 100
                    ' Tax by bracket: (base − lower limit) × marginal rate + fixed fee; for
                    ' example, a base 10133.33, limit 10000, rate 20% and fee 1000 give 1026.67.
                    mImpuesto = (mBaseMensual - mLimInf) * mPorcExced + mCuotaFija

                    ' At month end the tax already withheld earlier in the month is subtracted, so
                    ' this run settles the difference. Otherwise the monthly tax is cut down to
                    ' the current days: 1026.67 / 30.4 × 15 ≈ 506.58.
                    If mPERIODO.IsMesFin Then
                        mImpuesto -= mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        mImpuesto = mImpuesto / mDiasProyecta * mDiasActual
                    End If

                    ' The tax is written before the capture check, so a captured IMP1 with all
                    ' captures at zero keeps this computed value.
                    .Item("IMP1").Total = mImpuesto

                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    ' This variant grants no subsidy; SUBS is zeroed so it drops out of the net
                    ' below.
                    .Item("SUBS").Total = 0

                    ' The monthly credit comes from the fixed fee of table 115 and is settled or
                    ' prorated the same way as the tax.
                    mCredito = mTabla115.CuotaFija

                    If mPERIODO.IsMesFin Then
                        mCredito -= mANUALES.Item("CRED").AcumuladoMensual
                    Else
                        mCredito = mCredito / mDiasProyecta * mDiasActual
                    End If

                    .Item("CRED").Total = mCredito

                    ' Credit captures apply whenever nonzero, with no Capturado check, unlike
                    ' IMP1.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' SUBS is always 0 at this point, so the net is effectively IMP1 minus CRED; a net
                ' of exactly zero leaves 51 and 51A unchanged.
                mNeto = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If mNeto > 0 Then
                    .Item("51").Total = mNeto
                    .Item("51A").Total = 0
                ElseIf mNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mNeto
                End If

                ' At month end a negative balance is prorated by the days worked in the month over
                ' the projected days; for example, −60 with 15 of 30.4 days gives about −29.61.
                If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = .Item("51A").Total / mDiasProyecta * mDiasTotal
                End If

                ' A negative IMP1 means more tax was withheld earlier in the month than the
                ' month's tax. The excess goes to concept 800 as a positive amount, and both 51
                ' and 51A are cleared.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                ' Captured values are applied last, over the 800 adjustment above. A captured 51
                ' clears 51A, and a captured 51A, checked afterwards, clears 51, so 51A wins when
                ' both are captured.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With

        Catch mErr As Exception
            ' The error is shown with the worker key and not rethrown.
            MessageBox.Show("d_51_ISR_ (" & mEmpleado.Clave.Trim() & "): " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 51, ISPT proyectado al mes
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mEmpleado As CLS_TRABAJADORc = Nothing

        Try
            mEmpleado = mTRABAJADOR

            With mCONCEPTOS
                Dim mLimInf, mCuotaFija, mPorcExced, mImpuesto, mCredito, mNeto, mBaseMensual As Double
                Dim mTabla113, mTabla115 As CLS_TABLAS_IMPUESTOS
                ' Payments left in the month, counting the current one: with 4 sequences and the
                ' 2nd current, 4 − 2 + 1 = 3.
                Dim mSecuencias As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                ' A current sequence past the month's count is clamped to 1, so the divisions
                ' below never divide by zero or a negative number.
                If mSecuencias <= 0 Then
                    mSecuencias = 1
                End If

                ' A captured PGR1 takes Cap1 even when it is zero and uses it as the whole monthly
                ' base, with no projection.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBaseMensual = .Item("PGR1").Total
                Else
                    ' Otherwise the current income is assumed to repeat for every remaining
                    ' payment: 2000 × 3 + 2000 already accumulated = 8000.
                    mBaseMensual = .Item("PGR1").Total * mSecuencias + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' The test uses the current PGR1 total, not the projected base; with no positive
                ' current income all three tax concepts are zeroed.
                If .Item("PGR1").Total > 0 Then

                    mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseMensual)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseMensual)
                    mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseMensual)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimInf = mTabla113.LimiteInferior
                        mCuotaFija = mTabla113.CuotaFija
                        mPorcExced = mTabla113.Excedente / 100
                        mImpuesto = (mBaseMensual - mLimInf) * mPorcExced + mCuotaFija
                        ' The tax for the month minus tax already withheld is what is still owed
                        ' for the rest of the month.
                        .Item("IMP1").Total = mImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        ' A captured credit takes Cap1 directly in place of the table credit minus
                        ' accumulated credit.
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCredito = mTabla115.CuotaFija
                        .Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' The remaining tax and credit are spread evenly over the remaining payments;
                    ' this division also applies to captured IMP1 and CRED values.
                    .Item("IMP1").Total = .Item("IMP1").Total / mSecuencias
                    .Item("CRED").Total = .Item("CRED").Total / mSecuencias

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' A net of exactly zero writes neither 51 nor 51A, so both keep their prior
                ' totals.
                mNeto = .Item("IMP1").Total - .Item("CRED").Total

                If mNeto > 0 Then
                    .Item("51").Total = mNeto
                    .Item("51A").Total = 0
                ElseIf mNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mNeto
                End If

                ' When 51 is captured, 51A is cleared even if every capture is zero; a captured
                ' 51A, checked next, clears 51, so 51A wins if both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With

        Catch mErr As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mEmpleado.Clave.Trim() & "): " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 51, ISPT proyectado con subsidio mensual
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mLimInf, mCuotaFija, mPorcExced, mImpuesto, mCredito, mNeto, mBaseMensual As Double
                Dim mTabla113, mTabla115 As CLS_TABLAS_IMPUESTOS
                ' Same count of remaining payments as in the projected variant, held as Double
                ' here for the day arithmetic below.
                Dim mSecuencias As Double = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                If mSecuencias <= 0 Then
                    mSecuencias = 1
                End If

                Dim mDiasRestantes, mDiasProyectados, mDiasActual As Double
                Dim mDiasMes, mDiasAcum As Integer
                ' Any category other than "SEMANAL" is paid as 15 days.
                Dim mDiasPago As Integer = CInt(IIf(mPERIODO.Categoria = "SEMANAL", 7, 15))

                ' The days still to come exclude the current payment: with 3 weekly payments left,
                ' 3 × 7 − 7 = 14. At month end nothing remains.
                mDiasRestantes = CDbl(IIf(mPERIODO.IsMesFin, 0, mSecuencias * mDiasPago))
                If mDiasRestantes > 0 Then
                    mDiasRestantes -= mDiasPago
                End If

                ' Days projected include the current payment (21 in the same example) and divide
                ' the tax outside month end; at month end this is 0 but is then never used as a
                ' divisor.
                mDiasProyectados = CDbl(IIf(mPERIODO.IsMesFin, 0, mSecuencias * mDiasPago))
                ' Nominal days in the month, for example 4 × 7 = 28; it scales a negative balance
                ' at month end.
                mDiasMes = mPERIODO.SecuenciasMes * mDiasPago

                mDiasActual = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                ' This total already includes the current days plus the accumulated DVIG, SEPD and
                ' DVAC, rounded to an integer by CInt. It is only tested for zero below.
                mDiasAcum = CInt(mDiasActual + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual)

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBaseMensual = .Item("PGR1").Total
                Else
                    ' The base adds the salary expected for the remaining days: 2000 current +
                    ' 2000 accumulated + 300 × 14 = 8200.
                    mBaseMensual = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * mDiasRestantes
                End If

                If .Item("PGR1").Total > 0 Then

                    mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseMensual)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseMensual)
                    mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseMensual)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimInf = mTabla113.LimiteInferior
                        mCuotaFija = mTabla113.CuotaFija
                        mPorcExced = mTabla113.Excedente / 100
                        mImpuesto = (mBaseMensual - mLimInf) * mPorcExced + mCuotaFija

                        ' Tax is filled only for "SEMANAL" and "QUINCENAL" periods; any other
                        ' category leaves IMP1 with its previous total.
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin Then
                                If mDiasAcum + mDiasActual = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            ElseIf mDiasAcum + mDiasActual = 0 Then
                                .Item("IMP1").Total = 0
                            Else
                                ' For weekly periods outside month end, the remaining tax after
                                ' earlier withholding is prorated by the current days over the
                                ' projected days, for example (tax − withheld) / 21 × 7.
                                .Item("IMP1").Total = (mImpuesto - mANUALES.Item("IMP1").AcumuladoMensual) / mDiasProyectados * mDiasActual
                            End If
                        End If

                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin Then
                                If mDiasAcum + mDiasActual = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            ElseIf mDiasAcum + mDiasActual = 0 Then
                                .Item("IMP1").Total = 0
                            Else
                                ' The biweekly case outside month end prorates the full monthly
                                ' tax without subtracting tax already withheld, unlike the weekly
                                ' case.
                                .Item("IMP1").Total = mImpuesto / mDiasProyectados * mDiasActual
                            End If
                        End If
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCredito = mTabla115.CuotaFija

                        ' A positive table credit is settled or prorated with the same weekly and
                        ' biweekly rules as the tax, including the biweekly case not subtracting
                        ' accumulated credit.
                        If mCredito > 0 Then

                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mDiasAcum + mDiasActual = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                ElseIf mDiasAcum + mDiasActual = 0 Then
                                    .Item("CRED").Total = 0
                                Else
                                    .Item("CRED").Total = (mCredito - mANUALES.Item("CRED").AcumuladoMensual) / mDiasProyectados * mDiasActual
                                End If
                            End If

                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mDiasAcum + mDiasActual = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                ElseIf mDiasAcum + mDiasActual = 0 Then
                                    .Item("CRED").Total = 0
                                Else
                                    .Item("CRED").Total = mCredito / mDiasProyectados * mDiasActual
                                End If
                            End If

                        Else
                            ' With no credit in the table for this base, any credit already
                            ' granted earlier in the month is reversed as a negative CRED.
                            .Item("CRED").Total = 0
                            If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A net of exactly zero leaves 51 and 51A as they were.
                mNeto = .Item("IMP1").Total - .Item("CRED").Total

                If mNeto > 0 Then
                    .Item("51").Total = mNeto
                    .Item("51A").Total = 0
                ElseIf mNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mNeto
                End If

                ' Outside month end a nonzero 51A is not paid out. Both results are cleared and
                ' CRED is set equal to IMP1, so the stored net for this run is zero.
                If Not mPERIODO.IsMesFin And .Item("51A").Total <> 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                ' At month end a negative balance is scaled by the accumulated DVIG and SEPD days
                ' plus the current days, over the nominal month days; for example, −50 × 14 / 28 =
                ' −25.
                If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = .Item("51A").Total / mDiasMes * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mDiasActual)
                End If

                ' Captures are applied last. A captured 51 always clears 51A, and a captured 51A,
                ' checked afterwards, clears 51.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With

        Catch mErr As Exception
            ' Unlike the other variants, this message does not include the worker key.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen : " & mErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Formula 51, ISPT con subsidio acreditable
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mEmpleado As CLS_TRABAJADORc = Nothing

        Try
            ' The worker is kept outside Try so the Catch message can name its key.
            mEmpleado = mTRABAJADOR

            With mCONCEPTOS
                Dim mLimInf, mCuotaFija, mPorcExced, mImpuesto, mLimInfSub, mCuotaFijaSub, mPorcSub, mSubsidio, mCredito, mNeto, mBaseMensual, mDiasActual As Double
                Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta

                ' The parameter value read just above is replaced by a fixed 30.4166 days for
                ' projecting to a month.
                mDiasProyecta = 30.4166

                ' Only DNOM and DPEND count as days in the current run; the base projects PGR1 to
                ' a month by dividing by these days.
                mDiasActual = .Item("DNOM").Total + .Item("DPEND").Total
                ' If DNOM plus DPEND is zero, this Double division gives Infinity or NaN rather
                ' than an exception, so the base is taken as zero below in that case.
                mBaseMensual = .Item("PGR1").Total / mDiasActual * mDiasProyecta

                ' Any nonzero PGR1 capture replaces the total and is projected by days like a
                ' computed total, with no Capturado check.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBaseMensual = .Item("PGR1").Total / mDiasActual * mDiasProyecta
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    mBaseMensual = .Item("PGR1").Total / mDiasActual * mDiasProyecta
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    mBaseMensual = .Item("PGR1").Total / mDiasActual * mDiasProyecta
                End If

                If mDiasActual = 0 Then
                    mBaseMensual = 0
                End If

                ' All three tables are looked up from the same monthly base: 113 gives the tax
                ' bracket, 114 the subsidy bracket and 115 the credit.
                Dim mTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseMensual)
                Dim mTabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseMensual)
                Dim mTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseMensual)

                mLimInf = mTabla113.LimiteInferior
                mCuotaFija = mTabla113.CuotaFija
                mPorcExced = mTabla113.Excedente / 100
                mImpuesto = (mBaseMensual - mLimInf) * mPorcExced + mCuotaFija

                ' The monthly tax is brought back to the current days; with zero days the base is
                ' 0 and this product is 0 as well.
                .Item("IMP1").Total = mImpuesto / mDiasProyecta * mDiasActual

                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                mLimInfSub = mTabla114.LimiteInferior
                mCuotaFijaSub = mTabla114.CuotaFija
                mPorcSub = mTabla114.Excedente / 100
                ' The subsidy applies the marginal rate from table 113 and the percentage from
                ' table 114 to the excess over the subsidy lower limit, adds the subsidy fixed
                ' fee, and scales by the factor parameter.
                mSubsidio = ((mBaseMensual - mLimInfSub) * mPorcExced * mPorcSub + mCuotaFijaSub) * gPARAMS02.FactorSubcidio

                .Item("SUBS").Total = mSubsidio / mDiasProyecta * mDiasActual
                ' SUBN is the part of the full subsidy not covered by the factor; for example, a
                ' full amount of 100 with factor 0.8 gives SUBS 80 and SUBN 20 before prorating by
                ' days.
                .Item("SUBN").Total = ((mBaseMensual - mLimInfSub) * mPorcExced * mPorcSub + mCuotaFijaSub - mSubsidio) / mDiasProyecta * mDiasActual

                mCredito = mTabla115.CuotaFija
                .Item("CRED").Total = mCredito / mDiasProyecta * mDiasActual

                ' Credit captures override whenever nonzero, with no Capturado check.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                mNeto = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Here a zero net goes to the Else branch, so both 51 and 51A become 0 instead of
                ' keeping their prior values.
                If mNeto > 0 Then
                    .Item("51").Total = mNeto
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mNeto
                End If

                ' A captured 51 overrides the computed value but, unlike the other variants, does
                ' not clear 51A.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' Any nonzero 51A capture overrides, with no Capturado check, and 51 is not
                ' cleared.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch mErr As Exception
            ' The error is shown with the worker key and not rethrown, so the totals written
            ' before the failure remain.
            MessageBox.Show("d_51_ISPT_SA_ (" & mEmpleado.Clave.Trim() & "): " & mErr.Message)
        End Try

    End Function
End Class
