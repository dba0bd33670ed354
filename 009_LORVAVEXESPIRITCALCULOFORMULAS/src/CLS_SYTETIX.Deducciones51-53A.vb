' Computes the tax, social-security and union deduction concepts for one worker in one period. It
' reads day counts and taxable amounts from a concept collection keyed by code and writes the
' results back into that same collection. The ISR routines look up a bracket in
' CLS_TABLAS_IMPUESTOS and apply the fixed fee plus a rate on the excess. They then scale the
' result or net it against the month-to-date amounts in the second collection, and split the net
' into 51 when positive or 51A when negative. Manual captures (Cap1, then Cap2, then Cap3)
' override computed totals. Each routine catches its own exceptions and shows them in a message
' box.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


#Region "*****  datos fiscales *****"

#Region "**** PROVISIONES ****"

#Region "**** ISR PERIODICA Y ANUAL ****"

#Region "****ARTÍCULO 113 INCISO E ****"

    '51.- IMPUESTO sobre LA RENTA
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Works out a monthly taxable wage, taxes it with the 113 bracket and takes the 115
        ' credit. At month end the wage is the real month-to-date total; otherwise it is projected
        ' to DiasProyecta days. Both tax and credit are then brought back to this period. At month
        ' end that means subtracting what was already accumulated this month; otherwise it means
        ' prorating to this period's days.
        Dim mTrabj As CLS_TRABAJADORc
        Dim mConcepts As CLS_COLLECTION_CONCEPTOS
        Dim mCPTO As CLS_CONCEPTO

        Try
            Dim mCONCEPTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            Dim LimiteInfIspt As Double
            Dim CuotaFijaIspt As Double
            Dim PorExcIspt As Double
            Dim ExcedenteIspt As Double
            Dim IspTRet As Double
            Dim CreditoSalario As Double
            Dim ImpuestoRetener As Double
            Dim SueldoMensualIsr As Double

            mTrabj = mTRABAJADOR
            mConcepts = mCONCEPTOS
            mPeriodo = mPERIODO
            mCONCEPTOS_MANUALES = mANUALES

            ' Dyp is the projection length in days and divides every prorating step below; with
            ' Double arithmetic a zero value yields infinity or NaN rather than an exception.
            Dim Dyp As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
            Dim DiasIspt As Double

            ' Tax days for this period are the sum of five day concepts. IIf evaluates both
            ' branches, so a zero day count still divides by zero; in Double arithmetic that
            ' yields a non-finite value without raising, and the 0 branch is then chosen.
            DiasIspt = mConcepts("DVIG").Total + mConcepts("DPEND").Total + _
                       mConcepts("DVAC").Total + mConcepts("DIASC").Total + _
                       mConcepts("SEPD").Total 'Se declara esta variable para manejar los dias

            'Se declara esta variable para correguir los dias 
            'del acumulado que se lleva en la tabla de acumulados.
            Dim DiasIsptAcum As Double

            ' The same five day concepts summed from month-to-date accumulations; they are used
            ' only to rescale a negative 51A at month end.
            DiasIsptAcum = mCONCEPTOS_MANUALES("DVIG").AcumuladoMensual + _
                            mCONCEPTOS_MANUALES("DPEND").AcumuladoMensual + _
                             mCONCEPTOS_MANUALES("DVAC").AcumuladoMensual + _
                               mCONCEPTOS_MANUALES("DIASC").AcumuladoMensual + _
                                   mCONCEPTOS_MANUALES("SEPD").AcumuladoMensual

            'Se verifica que el concepto PGR1 sea diferente de cero.
            If mConcepts("PGR1").Total > 0 Then
                'Se calcula el ISPT.
                If mPeriodo.IsMesFin Then
                    'Cuando es mes fin se coloca en el SueldoMensualISR.
                    SueldoMensualIsr = IIf(DiasIspt > 0, mCONCEPTOS_MANUALES("PGR1").AcumuladoMensual + mConcepts("PGR1").Total + mCONCEPTOS_MANUALES("PSGR").AcumuladoMensual + mConcepts("PSGR").Total, 0)
                Else
                    ' Example: nothing accumulated, 6,000 of PGR1 this period over 15 days, Dyp
                    ' 30.4 gives 6,000 / 15 × 30.4 = 12,160 as the projected monthly wage.
                    SueldoMensualIsr = IIf(DiasIspt > 0, ((mCONCEPTOS_MANUALES("PGR1").AcumuladoMensual + mConcepts("PGR1").Total + mCONCEPTOS_MANUALES("PSGR").AcumuladoMensual + mConcepts("PSGR").Total) / (DiasIspt)) * Dyp, 0)
                End If

                ' A captured PGR1 value replaces both the period total and the taxable base, so
                ' the bracket is chosen from the captured amount with no projection; Cap1 takes
                ' priority over Cap2, and Cap2 over Cap3.
                If mConcepts("PGR1").Cap1 <> 0 Then
                    mConcepts("PGR1").Total = mConcepts("PGR1").Cap1
                    SueldoMensualIsr = mConcepts("PGR1").Total
                ElseIf mConcepts("PGR1").Cap2 <> 0 Then
                    mConcepts("PGR1").Total = mConcepts("PGR1").Cap2
                    SueldoMensualIsr = mConcepts("PGR1").Total
                ElseIf mConcepts("PGR1").Cap3 <> 0 Then
                    mConcepts("PGR1").Total = mConcepts("PGR1").Cap3
                    SueldoMensualIsr = mConcepts("PGR1").Total

                End If
                ' All three lookups are keyed by the same monthly wage; the 113 row gives the tax
                ' bracket and the 115 row's CuotaFija gives the credit amount.
                Dim mTablaISPTv113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoMensualIsr)
                Dim mTablaISPTv114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoMensualIsr)
                Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoMensualIsr)
                LimiteInfIspt = mTablaISPTv113.LimiteInferior
                CuotaFijaIspt = mTablaISPTv113.CuotaFija
                ' Excedente is a percentage, hence the division by 100. Example: wage 12,160,
                ' lower limit 10,000, fixed fee 1,000 and rate 20% give 2,160 × 0.20 + 1,000 =
                ' 1,432 monthly tax.
                PorExcIspt = mTablaISPTv113.Excedente / 100
                ExcedenteIspt = (SueldoMensualIsr - LimiteInfIspt) * PorExcIspt
                IspTRet = ExcedenteIspt + CuotaFijaIspt

                If mPeriodo.IsMesFin Then
                    ' At month end the tax on the real monthly total is netted against the IMP1
                    ' already accumulated this month, so only the remainder is charged now; the
                    ' remainder can be negative.
                    IspTRet = IspTRet - (mCONCEPTOS_MANUALES("IMP1").AcumuladoMensual)
                Else
                    ' Outside month end the projected monthly tax is cut to this period's share,
                    ' for example 1,432 / 30.4 × 15 ≈ 706.58.
                    IspTRet = (IspTRet / Dyp) * (DiasIspt)
                End If
                ' The computed tax is stored first so that a capture can overwrite it. For IMP1
                ' the Cap values count only when the concept is flagged Capturado, whereas PGR1
                ' and CRED take any nonzero Cap.
                mConcepts("IMP1").Total = IspTRet
                'modified 06Feb2007
                If mConcepts("IMP1").Capturado Then
                    If mConcepts("IMP1").Cap1 <> 0 Then
                        mConcepts("IMP1").Total = mConcepts("IMP1").Cap1
                    ElseIf mConcepts("IMP1").Cap2 <> 0 Then
                        mConcepts("IMP1").Total = mConcepts("IMP1").Cap2
                    ElseIf mConcepts("IMP1").Cap3 <> 0 Then
                        mConcepts("IMP1").Total = mConcepts("IMP1").Cap3
                    End If
                End If
                'end modified 06Feb2007

                'Calcula Subsidio
                mConcepts("SUBS").Total = 0
                ' SUBS is set to zero on both branches of this routine, so the net below depends
                ' on IMP1 and CRED only.
                CreditoSalario = mTablaSubsidio.CuotaFija

                '30.4.- Determinación del crédito al salario: (NO PREVIRTUAL)

                If mPeriodo.IsMesFin Then
                    ' The credit follows the same two paths as the tax: month end subtracts the
                    ' CRED accumulated this month, and other periods prorate by DiasIspt / Dyp.
                    CreditoSalario = CreditoSalario - (mCONCEPTOS_MANUALES("CRED").AcumuladoMensual)
                Else
                    CreditoSalario = (CreditoSalario / Dyp) * (DiasIspt)
                End If
                ' Captured CRED values overwrite the computed credit whenever a Cap is nonzero,
                ' without checking the Capturado flag.
                mConcepts("CRED").Total = CreditoSalario
                'modified 06Feb2007
                If mConcepts("CRED").Cap1 <> 0 Then
                    mConcepts("CRED").Total = mConcepts("CRED").Cap1
                ElseIf mConcepts("CRED").Cap2 <> 0 Then
                    mConcepts("CRED").Total = mConcepts("CRED").Cap2
                ElseIf mConcepts("CRED").Cap3 <> 0 Then
                    mConcepts("CRED").Total = mConcepts("CRED").Cap3
                End If
                'end modified 06Feb2007
            Else
                ' With no positive PGR1, no tax or credit is charged, so the net below is 0.
                mConcepts("IMP1").Total = 0
                mConcepts("SUBS").Total = 0
                mConcepts("CRED").Total = 0
            End If

            ' Net withholding is tax minus credits. Example: tax 706.58 and credit 200 put 506.58
            ' in 51 and clear 51A; tax 100 and credit 300 give 51 = 0 and 51A = −200. A net of
            ' exactly 0 leaves 51 and 51A as they were.
            ImpuestoRetener = mConcepts("IMP1").Total - (mConcepts("SUBS").Total + mConcepts("CRED").Total)


            If ImpuestoRetener > 0 Then
                mConcepts("51").Total = ImpuestoRetener
                mConcepts("51A").Total = 0
            ElseIf ImpuestoRetener < 0 Then
                mConcepts("51").Total = 0
                mConcepts("51A").Total = ImpuestoRetener
            End If

            If (mPeriodo.IsMesFin = True) And (mConcepts("51A").Total < 0) Then
                ' At month end a negative 51A is rescaled by the month's total tax days over Dyp,
                ' for example −200 / 30.4 × (15 + 15) ≈ −197.37.
                mConcepts("51A").Total = (mConcepts("51A").Total / Dyp) * (DiasIsptAcum + DiasIspt)
            End If

            'Deja saber si el trabajador fue finiquitado en periodo mensual. 2011
            If (mPeriodo.IsMesFin = True) And (mConcepts("PERC").Total > 0) Then
                'modificación 01Marzo2007
                Dim Dias As Integer = DateTime.DaysInMonth(Year(mPeriodo.FechaInicial), Month(mPeriodo.FechaInicial))
                ' Effective days are the sum of DVIG, SEPD, pending and vacation days minus DAUS
                ' and DINCAP, counted for both this period and the month-to-date accumulation.
                ' Example: 15 + 15 days with 2 absences gives 28.
                Dim DiasEfectivos As Double = 0.0R
                DiasEfectivos += mConcepts("DVIG").Total + mConcepts("SEPD").Total + mConcepts("DPEND").Total + mConcepts("DVAC").Total
                DiasEfectivos -= mConcepts("DAUS").Total + mConcepts("DINCAP").Total
                DiasEfectivos += mCONCEPTOS_MANUALES("DVIG").AcumuladoMensual + mCONCEPTOS_MANUALES("SEPD").AcumuladoMensual + mCONCEPTOS_MANUALES("DPEND").AcumuladoMensual + mCONCEPTOS_MANUALES("DVAC").AcumuladoMensual
                DiasEfectivos -= mCONCEPTOS_MANUALES("DAUS").AcumuladoMensual + mCONCEPTOS_MANUALES("DINCAP").AcumuladoMensual
                ' When IMP1 is negative and the worker allows ISR refunds, the excess tax moves to
                ' concept 800 as a positive amount. 51A then becomes the credit prorated over real
                ' calendar days, for example 400 / 31 × 28 × −1 ≈ −361.29.
                If (mTrabj.Aplica_Dev_ISR = True) And (mConcepts("IMP1").Total < 0) Then
                    mConcepts("800").Total = mConcepts("IMP1").Total * -1
                    mConcepts("51").Total = 0
                    mConcepts("51A").Total = ((mConcepts("CRED").Total / Dias) * (DiasEfectivos) * -1)

                    If (mConcepts("PERC").Total <= 0) Then
                        mConcepts("IMP1").Total = 0
                        mConcepts("CRED").Total = 0
                        mConcepts("800").Total = 0
                    End If
                ElseIf (mTrabj.Aplica_Dev_ISR = False) And (mConcepts("IMP1").Total < 0) Then
                    ' Workers without the refund flag get tax, credit, 51 and 51A all set to 0
                    ' when IMP1 is negative.
                    mConcepts("IMP1").Total = 0
                    mConcepts("CRED").Total = 0
                    mConcepts("51").Total = 0
                    mConcepts("51A").Total = 0
                End If
                'end modificación 01Marzo2007
            End If

            'modified 05Feb2007
            If mConcepts("51").Capturado Then
                ' Captures on 51 and 51A are applied last, so they override every computed value.
                ' Each capture clears the other concept, and 51A is checked second, so when both
                ' are captured 51 ends at 0.
                mConcepts("51A").Total = 0
                If mConcepts("51").Cap1 <> 0 Then
                    mConcepts("51").Total = mConcepts("51").Cap1
                ElseIf mConcepts("51").Cap2 <> 0 Then
                    mConcepts("51").Total = mConcepts("51").Cap2
                ElseIf mConcepts("51").Cap3 <> 0 Then
                    mConcepts("51").Total = mConcepts("51").Cap3
                End If
            End If
            If mConcepts("51A").Capturado Then
                mConcepts("51").Total = 0
                If mConcepts("51A").Cap1 <> 0 Then
                    mConcepts("51A").Total = mConcepts("51A").Cap1
                ElseIf mConcepts("51A").Cap2 <> 0 Then
                    mConcepts("51A").Total = mConcepts("51A").Cap2
                ElseIf mConcepts("51A").Cap3 <> 0 Then
                    mConcepts("51A").Total = mConcepts("51A").Cap3
                End If
            End If
            'end modified 05Feb2007

        Catch ex As Exception
            ' The exception is only displayed. Totals written before the failure keep their
            ' values, and the caller gets no failure signal.
            MessageBox.Show("d_51_ISR_ (" & mTrabj.Clave.Trim & "): " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Variant that projects by periods rather than by days. It multiplies this period's PGR1 by
    ''' the periods left in the month, counting the current one, and adds the month-to-date amount.
    ''' It taxes that monthly figure, subtracts what was already accumulated, and spreads the
    ''' remainder evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTrabj As CLS_TRABAJADORc
        Dim mConcepts As CLS_COLLECTION_CONCEPTOS
        Dim mCPTO As CLS_CONCEPTO

        Try
            Dim mCONCEPTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            Dim LimiteInfIspt As Double
            Dim CuotaFijaIspt As Double
            Dim PorExcIspt As Double
            Dim ExcedenteIspt As Double
            Dim IspTRet As Double
            Dim CreditoSalario As Double
            Dim ImpuestoRetener As Double
            Dim SueldoMensualIsr As Double

            mTrabj = mTRABAJADOR
            mConcepts = mCONCEPTOS
            mPeriodo = mPERIODO
            mCONCEPTOS_MANUALES = mANUALES

            Dim NumSecuenciasMes As Integer
            Dim SecuenciasCalculaMes As Integer

            NumSecuenciasMes = mPeriodo.SecuenciasMes
            SecuenciasCalculaMes = mPeriodo.SecuenciaActual

            'Se realiza un cálculo para obtener las secuencias faltantes para completar el mes
            Dim SecsRestantesProyeccion = (NumSecuenciasMes - SecuenciasCalculaMes + 1)

            ' Example: 4 periods in the month with the 2nd now running gives 4 − 2 + 1 = 3 left.
            ' The floor of 1 keeps the later division positive when the current sequence is past
            ' the month's count.
            If SecsRestantesProyeccion <= 0 Then SecsRestantesProyeccion = 1

            'Verificamos si el paquete fue capturado
            If mConcepts("PGR1").Capturado Then

                ' A captured PGR1 uses only Cap1, taken as the full monthly wage with nothing
                ' projected or accumulated; a Cap1 of 0 zeroes PGR1 and skips the tax below.
                mConcepts("PGR1").Total = mConcepts("PGR1").Cap1
                SueldoMensualIsr = mConcepts("PGR1").Total

            Else

                ' Example: 5,000 this period × 3 remaining periods + 4,000 accumulated = 19,000
                ' monthly wage.
                SueldoMensualIsr = ((mConcepts("PGR1").Total * SecsRestantesProyeccion) + mCONCEPTOS_MANUALES("PGR1").AcumuladoMensual)

            End If

            'Verificar el total del paquete
            If mConcepts("PGR1").Total > 0 Then

                Dim mTablaISPTv113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoMensualIsr)
                Dim mTablaISPTv114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoMensualIsr)
                Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoMensualIsr)

                'Primeramente obtenemos el impuesto qur sale de proyectar el gravable en la parte personalizada del periodo
                If mConcepts("IMP1").Capturado Then

                    ' Captured IMP1 and CRED use only Cap1, and they are still divided by the
                    ' remaining periods below.
                    mConcepts("IMP1").Total = mConcepts("IMP1").Cap1

                Else

                    'Obtenemos el impuesto de la proyeccion
                    LimiteInfIspt = mTablaISPTv113.LimiteInferior
                    CuotaFijaIspt = mTablaISPTv113.CuotaFija
                    PorExcIspt = mTablaISPTv113.Excedente / 100
                    ExcedenteIspt = (SueldoMensualIsr - LimiteInfIspt) * PorExcIspt
                    IspTRet = ExcedenteIspt + CuotaFijaIspt

                    ' Monthly tax on the projected wage minus the IMP1 already accumulated this
                    ' month gives what is still owed for the month.
                    mConcepts("IMP1").Total = (IspTRet) - (mCONCEPTOS_MANUALES("IMP1").AcumuladoMensual)

                End If

                'Obtenemos el credito al salario que sale de proyectar el gravable en la parte personalizada del periodo
                If mConcepts("CRED").Capturado Then

                    mConcepts("CRED").Total = mConcepts("CRED").Cap1

                Else

                    'Obtenemos el credito al salario
                    CreditoSalario = mTablaSubsidio.CuotaFija

                    'Determinación del crédito al salario
                    mConcepts("CRED").Total = CreditoSalario - mCONCEPTOS_MANUALES("CRED").AcumuladoMensual

                End If

                ' Example: 1,800 still owed over 3 remaining periods charges 600 in this period.
                mConcepts("IMP1").Total = mConcepts("IMP1").Total / SecsRestantesProyeccion
                mConcepts("CRED").Total = mConcepts("CRED").Total / SecsRestantesProyeccion

            Else

                mConcepts("IMP1").Total = 0
                mConcepts("CRED").Total = 0
                mConcepts("SUBS").Total = 0

            End If

            ' The net is IMP1 − CRED with no SUBS term. It is split by sign into 51 or 51A, and an
            ' exact 0 leaves both untouched.
            ImpuestoRetener = mConcepts("IMP1").Total - (mConcepts("CRED").Total)

            If ImpuestoRetener > 0 Then
                mConcepts("51").Total = ImpuestoRetener
                mConcepts("51A").Total = 0
            ElseIf ImpuestoRetener < 0 Then
                mConcepts("51").Total = 0
                mConcepts("51A").Total = ImpuestoRetener
            End If

            ' These capture overrides match d_51_ISPT_. A captured 51A is checked second, so it
            ' still wins when both are captured.
            If mConcepts("51").Capturado Then

                If mConcepts("51").Cap1 <> 0 Then
                    mConcepts("51").Total = mConcepts("51").Cap1
                ElseIf mConcepts("51").Cap2 <> 0 Then
                    mConcepts("51").Total = mConcepts("51").Cap2
                ElseIf mConcepts("51").Cap3 <> 0 Then
                    mConcepts("51").Total = mConcepts("51").Cap3
                End If

                mConcepts("51A").Total = 0

            End If

            If mConcepts("51A").Capturado Then
                If mConcepts("51A").Cap1 <> 0 Then
                    mConcepts("51A").Total = mConcepts("51A").Cap1
                ElseIf mConcepts("51A").Cap2 <> 0 Then
                    mConcepts("51A").Total = mConcepts("51A").Cap2
                ElseIf mConcepts("51A").Cap3 <> 0 Then
                    mConcepts("51A").Total = mConcepts("51A").Cap3
                End If

                mConcepts("51").Total = 0

            End If

        Catch ex As Exception
            ' This uses the same reporting as the other routines; the message names the worker's
            ' key.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTrabj.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates entirely to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the same arguments,
    ''' including Operacion; its only local work is catching and displaying an exception.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal Operacion As String)

        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try


    End Function

#End Region

#Region "****ARTÍCULO 113 7º PÁRRAFO ****"

    '51B.- IMPUESTO LIQUIDACION REGLAMENTO
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Taxes amounts marked Reglamento 86 at the effective rate of their monthly share. Each
        ' amount net of its exempt part becomes a monthly slice of amount / 365 × Dias. ISR on
        ' wage plus slice, minus ISR on the wage alone, divided by the slice gives a rate, and
        ' that rate is applied to the whole amount. The parts are summed into 51B unless 51B is
        ' captured.
        Dim mCpts As CLS_COLLECTION_CONCEPTOS
        Dim ImpuestoSinFin As Double
        Dim ImpuestoSinPensionAlim As Double
        Dim ImpuestoSinInhabilitado As Double
        Dim ImpuestoSinEmergencia As Double
        Dim Isr As Double
        Dim SueldoMensualIsr As Double

        Dim IsrSinFin As Double
        Dim IsrSinPensionAlim As Double
        Dim IsrSinInhabilitado As Double
        Dim IsrSinEmergencia As Double

        Dim IsrDifFin As Double
        Dim IsrDifPensionAlim As Double
        Dim IsrDifInhabilitado As Double
        Dim IsrDifEmergencia As Double

        Dim Dias As Integer

        Dim ImpuestoTotal As Double

        Dim ImpuestoRetiro As Double
        Dim ImpuestoAguin As Double
        Dim ImpuestoEmerg As Double
        Dim ImpuestoPensionAlim As Double

        ' AIspt holds ISR on the wage alone and is the shared baseline. ConReglamentoSinFin is
        ' reused for retiro, pension and aguinaldo, and each call recomputes its ISPT before it is
        ' read.
        Dim AIspt As New CLS_IMPUESTOS
        Dim ConReglamentoSinFin As New CLS_IMPUESTOS
        Dim ConReglamentoSinEmergencia As New CLS_IMPUESTOS

        Try

            mConceptos = mCONCEPTOS
            '----DIAS DEL MES-----
            Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Dias is set to 30 after the month-length computation, so the wage is SueldoDiario ×
            ' 30 and each slice is amount / 365 × 30.
            Dias = 30
            '----GRAVADO DIARIO RECIBIDO----
            SueldoMensualIsr = mTRABAJADOR.SueldoDiario * Dias
            '-----SE CALCULA ISR SIN REGLAMENTO-----
            AIspt.CalculoReglamento113SinSubsEmp_(SueldoMensualIsr)

            ' Each part starts at 0, so a concept that is not Reglamento 86, or that has a zero
            ' total, adds nothing to 51B.
            ImpuestoRetiro = 0 : ImpuestoPensionAlim = 0
            ImpuestoEmerg = 0 : ImpuestoAguin = 0

            '-----INDEMNIZACION POR AÑOS CON REGLAMENTO-----
            If ((mConceptos("31").Reglamento = 86) And (mConceptos("31").Total <> 0)) Then
                ' Example: 31 totals 100,000 with 20,000 exempt, giving 80,000 and a monthly slice
                ' of 80,000 / 365 × 30 ≈ 6,575.34. If ISR rises by 1,315.07 when the slice is
                ' added, the rate is 0.2 and the tax is 80,000 × 0.2 = 16,000.
                ImpuestoSinFin = mConceptos("31").Total - mConceptos("EX31").Total
                IsrSinFin = ImpuestoSinFin / 365 * Dias

                ConReglamentoSinFin.CalculoReglamento113SinSubsEmp_(SueldoMensualIsr + IsrSinFin)

                IsrDifFin = ConReglamentoSinFin.ISPT - AIspt.ISPT

                ' The guard avoids dividing by zero when the whole amount is exempt; after this
                ' line IsrSinFin holds the rate, not the slice.
                If IsrSinFin <> 0 Then
                    IsrSinFin = IsrDifFin / IsrSinFin
                    ImpuestoRetiro += ImpuestoSinFin * IsrSinFin
                Else
                    ImpuestoRetiro += 0
                End If
            Else
                ImpuestoRetiro += 0
            End If

            '-----PENSION ALIMENTICIA 34 CON REGLAMENTO----------
            If (mConceptos("30").Reglamento = 86) Then

                '----CREDITO 51B----
                If mConceptos("51B").Capturado Then
                    ' For concept 30, a captured 51B Cap1 is taken as this part's tax instead of
                    ' being computed; unlike the other parts, 30 is not required to have a nonzero
                    ' total.
                    ImpuestoPensionAlim = mConceptos("51B").Cap1
                Else
                    ImpuestoSinPensionAlim = mConceptos("30").Total - mConceptos("EX30").Total
                    IsrSinPensionAlim = ImpuestoSinPensionAlim / 365 * Dias

                    ConReglamentoSinFin.CalculoReglamento113SinSubsEmp_(SueldoMensualIsr + IsrSinPensionAlim)

                    IsrDifPensionAlim = ConReglamentoSinFin.ISPT - AIspt.ISPT

                    If IsrSinPensionAlim <> 0 Then
                        IsrSinPensionAlim = IsrDifPensionAlim / IsrSinPensionAlim
                        ImpuestoPensionAlim = ImpuestoSinPensionAlim * IsrSinPensionAlim
                    Else
                        ImpuestoPensionAlim = 0
                    End If


                    ' When 890Z or 590Z is captured and either has a nonzero Cap1, the computed
                    ' pension part is dropped to 0.
                    If mConceptos("890Z").Capturado Or mConceptos("590Z").Capturado Then
                        If Not (mConceptos("890Z").Cap1 = 0) Or Not (mConceptos("590Z").Cap1 = 0) Then
                            ImpuestoPensionAlim = 0
                        End If
                    End If
                End If
            Else
                ImpuestoPensionAlim = 0
            End If

            '-----AGUINALDO 31A CON REGLAMENTO-----
            If ((mConceptos("31A").Reglamento = 86) And (mConceptos("31A").Total <> 0)) Then

                ' Aguinaldo takes a 51B capture first, then a 51D capture. No exempt amount is
                ' subtracted, so the whole 31A total is taxed.
                If mConceptos("51B").Capturado Then
                    ImpuestoAguin = mConceptos("51B").Cap1
                ElseIf mConceptos("51D").Capturado Then
                    ImpuestoAguin = mConceptos("51D").Cap1
                Else
                    ImpuestoSinFin = mConceptos("31A").Total
                    IsrSinFin = ImpuestoSinFin / 365 * Dias

                    ConReglamentoSinFin.CalculoReglamento113SinSubsEmp_(SueldoMensualIsr + IsrSinFin)

                    IsrDifFin = ConReglamentoSinFin.ISPT - AIspt.ISPT

                    If IsrSinFin <> 0 Then
                        IsrSinFin = IsrDifFin / IsrSinFin
                        ImpuestoAguin = ImpuestoSinFin * IsrSinFin
                    Else
                        ImpuestoAguin = 0
                    End If
                End If
            Else
                ImpuestoAguin = 0
            End If

            '-----EMERGENCIA 21 CON REGLAMENTO-----
            If ((mConceptos("21").Reglamento = 86) And (mConceptos("21").Total <> 0)) Then
                ' The emergency part uses its own CLS_IMPUESTOS instance; when 21 is not
                ' Reglamento 86, ImpuestoEmerg keeps its initial 0.
                If mConceptos("51B").Capturado Then
                    ImpuestoEmerg = mConceptos("51B").Cap1
                Else
                    ImpuestoSinEmergencia = mConceptos("21").Total - mConceptos("EX21").Total
                    IsrSinEmergencia = ImpuestoSinEmergencia / 365 * Dias

                    ConReglamentoSinEmergencia.CalculoReglamento113SinSubsEmp_(SueldoMensualIsr + IsrSinEmergencia)

                    IsrDifEmergencia = ConReglamentoSinEmergencia.ISPT - AIspt.ISPT

                    If IsrSinEmergencia <> 0 Then
                        IsrSinEmergencia = IsrDifEmergencia / IsrSinEmergencia
                        ImpuestoEmerg = ImpuestoSinEmergencia * IsrSinEmergencia
                    Else
                        ImpuestoEmerg = 0
                    End If

                End If
            End If

            ' When 51B is captured, the Cap values replace the total and the computed parts are
            ' discarded; if all three Cap values are 0, 51B.Total is left unchanged.
            If mConceptos("51B").Capturado Then
                If mConceptos("51B").Cap1 <> 0 Then
                    mConceptos("51B").Total = mConceptos("51B").Cap1
                ElseIf mConceptos("51B").Cap2 <> 0 Then
                    mConceptos("51B").Total = mConceptos("51B").Cap2
                ElseIf mConceptos("51B").Cap3 <> 0 Then
                    mConceptos("51B").Total = mConceptos("51B").Cap3
                End If
            Else
                ' This sums the four parts; the aguinaldo part may already carry a 51D capture at
                ' this point.
                ImpuestoTotal = ImpuestoPensionAlim + ImpuestoEmerg + ImpuestoRetiro + ImpuestoAguin
                mConceptos("51B").Total = ImpuestoTotal
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the regular ISR concepts 51, 51A,
            ' IMP1 and CRED are zeroed, leaving 51B as the only ISR concept set here.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mConceptos("51A").Total = 0
                mConceptos("51").Total = 0
                mConceptos("IMP1").Total = 0
                mConceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Applies the effective ISR rate of a month of daily wage to PGR3, using the real number
        ' of days in the period's starting month. Example: a wage of 12,000 with ISR of 1,500
        ' gives a rate of 0.125, so a PGR3 of 4,000 yields 500 in 51C.
        Dim Dias As Integer
        Dim GravadoDiario As Double
        Dim IspT As Double
        Dim TasaIsr As Double = 0
        Dim GravImpreso As Double
        Dim ImptImpreso As Double

        Dim AIspt As New CLS_IMPUESTOS

        Try

            mConceptos = mCONCEPTOS

            '----DIAS DEL MES-----
            Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '----GRAVADO DIARIO RECIBIDO----
            GravadoDiario = mTRABAJADOR.SueldoDiario * Dias

            '-----CALCULA EL ISR CORRESPONDIENTE AL SUELDO DIARIO-----
            AIspt.CalculoReglamento113_(GravadoDiario)
            ' Division by a zero monthly wage does not raise in Double arithmetic; it gives a
            ' non-finite rate that flows into 51C.
            IspT = AIspt.ISPT
            '-----TASA DE LA BASE GRAVADA DIARIA-----
            TasaIsr = IspT / GravadoDiario
            '-----CALCULO DEL PAGO IMPRESO---
            ImptImpreso = mConceptos("PGR3").Total * TasaIsr

            mConceptos("51C").Total = ImptImpreso

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Turns a captured 51D into a movement. A negative Cap1 goes to 890Z as a positive amount, and
    ''' a positive Cap1 goes to 590Z. Example: a Cap1 of −350 sets 890Z.Total to 350. A Cap1 of 0
    ''' moves nothing, but the reset below still runs.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCpto As CLS_CONCEPTO = mCONCEPTOS("51D")

            If mCpto.Capturado Then
                If mCpto.Cap1 <> 0 Then
                    If mCpto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mCpto.Cap1 * -1
                    ElseIf mCpto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCpto.Cap1
                    End If

                End If

                ' Clearing the Cap values, Total, Exento and the flag means that if
                ' d_51B_REGLAMENTO_86_ runs afterwards, its aguinaldo part no longer sees a 51D
                ' capture.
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

#End Region

#Region "*****  ISR POR RETIRO *****"


    '52.- Cuota Imsss

    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes worker IMSS contributions: 52 from three rate lines on SueldoIntegrado and 52A
        ' from two capped lines. The percentages come from the latest dbPORCIMSS row dated on or
        ' before the period end. The base is UMA or the minimum wage, chosen by the 52 concept's
        ' AplicaUma flag.
        Try
            Dim UMA As Double
            Dim mCpto As CLS_CONCEPTO

            Dim DiguVAC As Double

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc

            mCpto = mCONCEPTOS("52")

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            ' AplicaUma = "SI" selects the daily UMA; any other value selects SalarioMinimoDf.
            UMA = IIf(mCONCEPTOS_("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            UMA = IIf(mCONCEPTOS_("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            ' The day counts are Integer, so fractional day totals are rounded on assignment, with
            ' halves going to the even number.
            Dim DiasACotizar As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total

            Dim DiasAcotizarVac As Integer = mCONCEPTOS("DVAC").Total

            Dim DiasISRIncap As Integer = mCONCEPTOS("DINCAP").Total

            Dim DiasISRAuseTodos As Integer = mCONCEPTOS("DIASM").Total

            Dim DiasISRAuseDouble As Integer = mCONCEPTOS("DIAST").Total

            ' Ausentismos is subtracted only in the two 52A lines.
            Dim Ausentismos As Integer = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total

            If mCONCEPTOS_("50").Capturado Then

                Dim DIT As Double = mTRABAJADOR_.DiasTrabajados

                Dim CDVAC As Double = mCONCEPTOS_("DVAC").Total

                Dim DprV As Double = mCONCEPTOS_("DPXP").Total

            Else
                Dim DVIG As Double = mCONCEPTOS("DVIG").Total

                Dim CDIG As Double = mCONCEPTOS("DICG").Total

                Dim DprV As Double = mCONCEPTOS("DPXP").Total

                Dim DIIN As Double = mTRABAJADOR.DiasIncapacidad

                Dim DIAU As Double = mTRABAJADOR.DiasAusentismo

            End If

            If mCONCEPTOS_("52").Capturado Then
                ' A captured 52 uses Cap1 as its total and leaves 52A untouched.
                mCpto.Total = mCONCEPTOS_("52").Cap1
            Else
                Dim DVAC As Double = mCONCEPTOS_("DVAC").Total
                Dim DefVac As Double = mCONCEPTOS_("21").Total
                Dim PVac As Double = mCONCEPTOS_("30").Total
                Dim AVac As Double = DVAC * DefVac + PVac
                Dim cpVac As Double = AVac / 365

                Dim Pgr As Double = (mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total + mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total)
                Dim cpgr = Pgr / mTRABAJADOR_.DiasTrabajados

                Dim Sdi As Double = mTRABAJADOR_.SueldoIntegrado

                Dim strSQL As String
                Dim dRow() As DataRow
                Dim IMSS As DataRow

                Dim cpt As Double
                Dim pdt As Double
                Dim crpt As Double
                Dim ivt As Double
                Dim cvt As Double
                Dim cvst As Integer
                Dim ivst As Integer

                ' The row is chosen by the period's final date. With no matching
                ' row every rate stays 0, so 52 and 52A come out 0.
                strSQL = "FECHA<='" & mPERIODO.FechaFinal & "'"

                ' Sorting by FECHA descending makes dRow(0) the most recent row not after the
                ' period end.
                dRow = dbPORCIMSS.Select(strSQL, "FECHA DESC")

                If dRow.Length > 0 Then

                    IMSS = dRow(0)

                    ' A null column counts as a rate of 0. cvst and ivst are whole multiples of
                    ' UMA that cap the base of the 52A lines.
                    cpt = IIf(Not IsDBNull(IMSS("cpt")), IMSS("cpt"), 0)
                    pdt = IIf(Not IsDBNull(IMSS("pdt")), IMSS("pdt"), 0)
                    crpt = IIf(Not IsDBNull(IMSS("crpt")), IMSS("crpt"), 0)
                    ivt = IIf(Not IsDBNull(IMSS("ivt")), IMSS("ivt"), 0)
                    cvt = IIf(Not IsDBNull(IMSS("cvt")), IMSS("cvt"), 0)
                    cvst = IIf(Not IsDBNull(IMSS("cvst")), IMSS("cvst"), 0)
                    ivst = IIf(Not IsDBNull(IMSS("ivst")), IMSS("ivst"), 0)

                End If

                ' This line applies cpt only to the part of SDI above three times UMA, over the
                ' cotized days minus disability and DIASM/DIAST absences. Example: SDI 500, UMA
                ' 100, cpt 1.1% and 15 days give (500 − 300) × 0.011 × 15 = 33. A negative excess
                ' is clamped to 0.
                Dim _1_ As Double = (Sdi - (UMA * 3)) * (cpt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble))

                If _1_ < 0 Then
                    _1_ = 0
                End If

                ' The pdt and crpt lines use the full SDI over the same day count, for example 500
                ' × 0.25% × 15 = 18.75.
                Dim _2_ As Double = Sdi * (pdt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble))

                Dim _3_ As Double = Sdi * (crpt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble))

                Dim _4_ As Double

                Dim _5_ As Double

                ' The base is capped at ivst × UMA: with ivst 25 and UMA 100, an SDI of 3,000 is
                ' charged on 2,500. With no rate row, ivst is 0, so this branch is taken and the
                ' line is 0.
                If mTRABAJADOR_.SueldoIntegrado >= ivst * UMA Then
                    _4_ = UMA * ivst * (ivt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble + Ausentismos))
                Else
                    _4_ = mTRABAJADOR_.SueldoIntegrado * (ivt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble + Ausentismos))

                End If

                ' This applies the same cap to the cvt line, using cvst.
                If mTRABAJADOR_.SueldoIntegrado >= cvst * UMA Then
                    _5_ = UMA * cvst * (cvt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble + Ausentismos))
                Else
                    _5_ = mTRABAJADOR_.SueldoIntegrado * (cvt / 100) * ((DiasACotizar + DiasAcotizarVac) - (DiasISRIncap + DiasISRAuseTodos + DiasISRAuseDouble + Ausentismos))

                End If

                If _1_ < 0 Then
                    _1_ = 0

                End If

                mCpto.Total = _1_ + _2_ + _3_

                mCONCEPTOS_("52A").Total = _4_ + _5_

                ' A daily wage at or below the minimum wage sets both 52 and 52A to 0, overriding
                ' the computed amounts.
                If mTRABAJADOR.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                    mCpto.Total = 0
                    mCONCEPTOS_("52A").Total = 0
                End If

            End If

        Catch ex As Exception

            MessageBox.Show("d_52_Imss : " & ex.Message)

        End Try

    End Function

#End Region


#Region "***** CUOTA SINDICAL *******************"

    ' 53.- Cuota Sindical
    Public Overridable Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Union dues: a captured 53 uses Cap1, or 0 when Cap1 is 0. Otherwise, workers of type SA
        ' or SB with positive PERC get the fixed CuotaSindicalMonto. Any other case leaves 53
        ' unchanged rather than zeroed.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            'Si el trabajador es sindicalizado 
            If mCONCEPTOS_("53").Capturado Then
                If mCONCEPTOS_("53").Cap1 <> 0 Then
                    mCONCEPTOS_("53").Total = mCONCEPTOS_("53").Cap1
                Else
                    mCONCEPTOS_("53").Total = 0
                End If
            ElseIf mCONCEPTOS("PERC").Total > 0 Then
                If (mTRABAJADOR.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                    mCONCEPTOS_("53").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function


    Public Function d_53A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Registration fee: a captured 53A uses Cap1. Otherwise it is charged when all of these
        ' hold: the last movement is "A" in any case, the type is SA or SB, and either that
        ' movement falls within the period or DPEND is positive.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            ' Si el trabajador es sindicalizado 
            If mCONCEPTOS("53A").Capturado Then
                If mCONCEPTOS("53A").Cap1 <> 0 Then
                    mCONCEPTOS("53A").Total = mCONCEPTOS("53A").Cap1
                Else
                    mCONCEPTOS("53A").Total = 0
                End If
            ElseIf (((mTRABAJADOR.UltimoMovimiento) IsNot Nothing) AndAlso (mTRABAJADOR.UltimoMovimiento.ToUpper = "A")) And ((mTRABAJADOR.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SB")) And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or mCONCEPTOS("DPEND").Total > 0) Then
                ' Only the AndAlso short-circuits. The And operators evaluate every operand, so
                ' TipoTrabajador and FechaUltimoMov are read even when UltimoMovimiento is
                ' Nothing.
                mCONCEPTOS("53A").Total = MOD_GLOBAL.gPARAMS02.InscripcionSindical
            End If

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function


#End Region

#End Region

End Class
