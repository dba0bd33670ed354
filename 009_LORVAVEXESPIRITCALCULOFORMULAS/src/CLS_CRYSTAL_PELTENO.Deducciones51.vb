' Computes the payroll tax concepts coded 51 and their neighbours for one worker by reading and
' writing totals in a shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Every method works in
' place on that collection, so one method's output (IMP1, CRED, 51J, 890Z, 590Z, 51D) becomes
' another's input, and the order of calls decides the result. Where a method reads all three, a
' manual capture in Cap1, Cap2 or Cap3 replaces a computed total, checked in that order, with the
' first nonzero value winning. Bracket figures come from CLS_TABLAS_IMPUESTOS lookups and from
' CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_. Every method catches its own exceptions and shows
' them in a message box instead of throwing.
Imports LORVAVEX.ESPIRIT.CONEXCION
Imports Consoft
Imports Espirit_INVERT.MODULO_FUNCIONES
Imports ConSoft.AccesoDatos.ADO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODULO_FUNCIONES
Imports LORVAVEX.Estructura
Imports LORVAVEX.DATA

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills IMP1, SUBS, SUBN, CRED, 51 and 51A from a base scaled out of PGR1. Manual captures on
    ''' PGR1, IMP1, CRED, 51 and 51A take precedence at each step, and later steps read the
    ''' overridden totals, so a captured IMP1 or CRED changes the split between 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = Nothing
            Tr = mTRABAJADOR


            ' mLista refers to the same collection the caller passed in, so every total written
            ' through it is visible to the caller and to later formula methods.
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ImpuestoMensual As Double
            Dim SubSemp As Double
            Dim LimiteInferior4 As Double
            Dim CuotaFija4 As Double
            Dim Excedente4 As Double
            Dim DevolucionISR As Double
            Dim CreditoQuincena As Double
            Dim GravadoMensual As Double
            Dim BaseQuincenal As Double

            'DiassPP significa días Promedio del Periodo
            Dim mDiasPP As Double
            mDiasPP = gPARAMS02.DiasProyecta
            ' All scaling below divides or multiplies by this 30.4166 figure.
            mDiasPP = 30.4166


            ' GravadoMensual is the divisor of the base and also the multiplier that prorates
            ' each result back. A zero here gives a base of 0, so every prorated result is
            ' 0.
            GravadoMensual = mLista("DNOM").Total + mLista("DPEND").Total

            ' Scales PGR1 to the day figure: with PGR1 at 3000 and GravadoMensual at 15, the base
            ' is 3000 / 15 * 30.4166 = 6083.32.
            BaseQuincenal = If(GravadoMensual <> 0, (mLista("PGR1").Total / GravadoMensual) * mDiasPP, 0)

            ' Validación de Captura manual de Columnas BASE1 BASE2 BASE3, Cap
            If mLista("PGR1").Cap1 <> 0 Then
                ' The capture is written back into PGR1.Total, so the collection keeps it for
                ' later readers, and the base is recomputed from it; Cap1 beats Cap2, which beats
                ' Cap3, and when all three are zero the computed base stays.
                mLista("PGR1").Total = mLista("PGR1").Cap1
                BaseQuincenal = If(GravadoMensual <> 0, (mLista("PGR1").Total / GravadoMensual) * mDiasPP, 0)
            ElseIf mLista("PGR1").Cap2 <> 0 Then
                mLista("PGR1").Total = mLista("PGR1").Cap2
                BaseQuincenal = If(GravadoMensual <> 0, (mLista("PGR1").Total / GravadoMensual) * mDiasPP, 0)
            ElseIf mLista("PGR1").Cap3 <> 0 Then
                mLista("PGR1").Total = mLista("PGR1").Cap3
                BaseQuincenal = If(GravadoMensual <> 0, (mLista("PGR1").Total / GravadoMensual) * mDiasPP, 0)
            End If


            Dim mITRT113 As CLS_TABLAS_IMPUESTOS = Nothing
            Dim mITRT114 As CLS_TABLAS_IMPUESTOS = Nothing
            Dim mITRT115 As CLS_TABLAS_IMPUESTOS = Nothing

            ' Each lookup takes the scaled base, and the returned rows supply LimiteInferior,
            ' CuotaFija and Excedente, the last as a percentage that is divided by 100 below.
            mITRT113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseQuincenal)
            mITRT114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseQuincenal)
            mITRT115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseQuincenal)

            'ISPTT
            LimiteInferior = mITRT113.LimiteInferior
            CuotaFija = mITRT113.CuotaFija
            Excedente = (mITRT113.Excedente / 100)
            ' Bracket formula: with a base of 6083.32, a lower limit of 5000, a rate of 10% and a
            ' fixed fee of 300, this gives (6083.32 - 5000) * 0.10 + 300 = 408.33.
            ImpuestoMensual = (((BaseQuincenal - LimiteInferior) * (Excedente) + CuotaFija))

            ' Prorates back by GravadoMensual: 408.33 / 30.4166 * 15 ≈ 201.37.
            mLista("IMP1").Total = (ImpuestoMensual / mDiasPP) * GravadoMensual

            ' Validación de Captura manual de Columnas BASE3, CAP1 CAP2 CAP3 
            If mLista("IMP1").Capturado Then
                ' Applies only when IMP1 is flagged Capturado, and the result feeds
                ' CreditoQuincena below.
                If mLista("IMP1").Cap1 <> 0 Then
                    mLista("IMP1").Total = mLista("IMP1").Cap1
                ElseIf mLista("IMP1").Cap2 <> 0 Then
                    mLista("IMP1").Total = mLista("IMP1").Cap2
                ElseIf mLista("IMP1").Cap3 <> 0 Then
                    mLista("IMP1").Total = mLista("IMP1").Cap3
                End If
            End If


            'SubsEmpl
            LimiteInferior4 = mITRT114.LimiteInferior
            CuotaFija4 = mITRT114.CuotaFija
            Excedente4 = (mITRT114.Excedente / 100)
            ' FactorSubcidio scales the whole bracket amount; SUBN below reuses the same bracket
            ' expression without the factor.
            SubSemp = ((((BaseQuincenal - LimiteInferior4) * (Excedente) * (Excedente4) + CuotaFija4) * gPARAMS02.FactorSubcidio))

            ' SUBS is prorated like IMP1. SUBN, next, takes the same bracket expression minus
            ' SubSemp, which is the share FactorSubcidio leaves out: with a factor of 0.6, SUBN is
            ' 40% of the bracket amount, prorated the same way.
            mLista("SUBS").Total = (SubSemp / mDiasPP) * GravadoMensual

            'ISAN 
            mLista("SUBN").Total = ((((BaseQuincenal - LimiteInferior4) * (Excedente) * (Excedente4) + CuotaFija4) - SubSemp) / mDiasPP) * GravadoMensual

            'core_devolucion_ISR d.datosoper_tablas (tabla 115)
            DevolucionISR = mITRT115.CuotaFija
            ' CRED uses only the fixed fee from table 115, prorated by GravadoMensual; no rate or
            ' lower limit applies.
            mLista("CRED").Total = (DevolucionISR / mDiasPP) * GravadoMensual

            ' Validación de Captura manual de Columna BASE3, CAP1 CAP2 CAP3
            If mLista("CRED").Cap1 <> 0 Then
                ' Unlike the IMP1 override, this one does not depend on Capturado: any nonzero
                ' Cap1, Cap2 or Cap3 replaces the computed credit.
                mLista("CRED").Total = mLista("CRED").Cap1
            ElseIf mLista("CRED").Cap2 <> 0 Then
                mLista("CRED").Total = mLista("CRED").Cap2
            ElseIf mLista("CRED").Cap3 <> 0 Then
                mLista("CRED").Total = mLista("CRED").Cap3
            End If

            ' Net amount after subsidy and credit, using the already overridden IMP1 and CRED:
            ' 201.37 - (50 + 180) = -28.63.
            CreditoQuincena = mLista("IMP1").Total - (mLista("SUBS").Total + mLista("CRED").Total)

            ' A positive amount goes to 51 and anything else to 51A with its sign kept, so the
            ' -28.63 above lands in 51A as a negative; exactly zero leaves both at 0.
            If CreditoQuincena > 0 Then
                mLista("51").Total = CreditoQuincena
                mLista("51A").Total = 0
            Else
                mLista("51").Total = 0
                mLista("51A").Total = CreditoQuincena
            End If

            ' Captures apply after the split, so a captured 51 can sit beside a nonzero 51A. 51
            ' requires Capturado, while 51A below takes any nonzero Cap.
            If mLista("51").Capturado Then
                If mLista("51").Cap1 <> 0 Then
                    mLista("51").Total = mLista("51").Cap1
                ElseIf mLista("51").Cap2 <> 0 Then
                    mLista("51").Total = mLista("51").Cap2
                ElseIf mLista("51").Cap3 <> 0 Then
                    mLista("51").Total = mLista("51").Cap3
                End If
            End If

            If mLista("51A").Cap1 <> 0 Then
                mLista("51A").Total = mLista("51A").Cap1
            ElseIf mLista("51A").Cap2 <> 0 Then
                mLista("51A").Total = mLista("51A").Cap2
            ElseIf mLista("51A").Cap3 <> 0 Then
                mLista("51A").Total = mLista("51A").Cap3
            End If
        Catch ex As Exception
            ' An exception stops the remaining steps, so totals written before it stay and later
            ' concepts keep their previous values; the error is shown, not rethrown.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B as extra tax on concepts 30, 21, 29, 16A and 29B when their Reglamento is 86,
    ''' then clears the regular tax concepts for special periods. Each concept uses the same
    ''' marginal method: prorate its taxable amount over 30 of 365 days, add it to a 30-day salary,
    ''' and take the tax difference per unit of that prorated amount as a rate.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Separate calculators for the plain salary and for concept 30; the remaining concepts
            ' share mIsptMesAcc.
            Dim mIsptNormal As New CLS_IMPUESTOS
            Dim mIsptEspecialCalc As New CLS_IMPUESTOS
            Dim mIsptMesAcc As New CLS_IMPUESTOS
            Dim mlSalarioBrutoAnio As Double

            Dim mDiasAnio As Integer

            Dim mIsptEspecial As Double
            Dim mlIsptMes As Double
            Dim mlIsptAnio As Double

            Dim mDiasPP As Double
            Dim mBaseCalculoIm As Double
            Dim mIsptEspecialSinSubSemp_ As Double

            Dim mAguinaldoEx2 As Double
            Dim mIndemnizacionEx As Double
            Dim mPrimaDominical As Double
            Dim mBeneficiosTrabEx As Double
            Dim mIsptEspecialSinSubSemp2_ As Double
            Dim mIsptEspecialT As Double
            Dim mImpuestoBase As Double

            mAguinaldoEx2 = 0
            mIsptEspecial = 0
            mIsptEspecialT = 0
            mPrimaDominical = 0
            mIndemnizacionEx = 0

            ' Thirty days are used both for the salary base and as the numerator of every /365
            ' proration below.
            mDiasAnio = 30


            mlSalarioBrutoAnio = mTRABAJADOR.SueldoDiario * mDiasAnio
            ' Tax on the salary alone; every section subtracts this from the tax with its own
            ' concept added.
            mIsptNormal.CalculoReglamento113SinSubsEmp_(mlSalarioBrutoAnio)


            If mLista("30").Reglamento = 86 Then

                ' With 51B captured, Cap1 is used for this part, and the final 51B total is also
                ' forced to Cap1 below, so in that case the computed parts are never summed.
                If mLista("51B").Capturado Then
                    mIsptEspecial = mLista("51B").Cap1
                Else

                    ' Taxable part of concept 30, with the exempt EX30 removed. Example: 12000 -
                    ' 2000 = 10000, prorated to 10000 / 365 * 30 = 821.92; with a salary of 15000
                    ' and a tax difference of 164.38, the rate is 0.2 and the tax 2000.
                    mImpuestoBase = mLista("30").Total - mLista("EX30").Total
                    mBaseCalculoIm = ((mImpuestoBase / 365) * mDiasAnio)
                    mIsptEspecialSinSubSemp2_ = mlSalarioBrutoAnio + mBaseCalculoIm
                    mIsptEspecialCalc.CalculoReglamento113SinSubsEmp_(mIsptEspecialSinSubSemp2_)
                    mlIsptAnio = mIsptEspecialCalc.ISPT - mIsptNormal.ISPT

                    ' A zero prorated amount would divide by zero, so the tax is set to 0 instead.
                    If mBaseCalculoIm <> 0 Then
                        mlIsptMes = mlIsptAnio / mBaseCalculoIm
                        mIsptEspecial = mImpuestoBase * mlIsptMes
                    Else
                        mIsptEspecial = 0
                    End If

                    ' Both sides of And and Or are always evaluated; if either 890Z or 590Z is
                    ' captured and either has a nonzero Cap1, the concept-30 tax is dropped.
                    If ((mLista("890Z").Capturado Or mLista("590Z").Capturado) And (mLista("890Z").Cap1 <> 0 Or mLista("590Z").Cap1 <> 0)) Then
                        mIsptEspecial = 0
                    End If

                End If

            Else
                mIsptEspecial = 0
            End If

            If mLista("21").Reglamento = 86 Then

                ' Concept 21 follows the same steps, also net of its exempt EX21, and its rate is
                ' applied to the unprorated net amount.
                mBaseCalculoIm = (mLista("21").Total - mLista("EX21").Total)
                mBaseCalculoIm = ((mBaseCalculoIm / 365) * mDiasAnio)
                mIsptEspecialSinSubSemp_ = mlSalarioBrutoAnio + mBaseCalculoIm
                ' mIsptMesAcc is shared by the sections for 21, 29, 16A and 29B, and each reads
                ' ISPT straight after its own calculation call.
                mIsptMesAcc.CalculoReglamento113SinSubsEmp_(mIsptEspecialSinSubSemp_)
                mlIsptAnio = mIsptMesAcc.ISPT - mIsptNormal.ISPT

                If mBaseCalculoIm <> 0 Then
                    mlIsptMes = mlIsptAnio / mBaseCalculoIm
                    mIsptEspecialT = (mLista("21").Total - mLista("EX21").Total) * mlIsptMes
                Else
                    mIsptEspecialT = 0
                End If

            Else
                mIsptEspecialT = 0
            End If

            If mLista("29").Reglamento = 86 Then

                ' Concepts 29, 16A and 29B use their full Total, with no exempt amount subtracted.
                mBaseCalculoIm = mLista("29").Total
                mBaseCalculoIm = ((mBaseCalculoIm / 365) * mDiasAnio)
                mIsptEspecialSinSubSemp2_ = mlSalarioBrutoAnio + mBaseCalculoIm
                mIsptMesAcc.CalculoReglamento113SinSubsEmp_(mIsptEspecialSinSubSemp2_)
                mlIsptAnio = mIsptMesAcc.ISPT - mIsptNormal.ISPT

                If mBaseCalculoIm <> 0 Then
                    mlIsptMes = mlIsptAnio / mBaseCalculoIm
                    mAguinaldoEx2 = mLista("29").Total * mlIsptMes
                Else
                    mAguinaldoEx2 = 0
                End If

            Else
                mAguinaldoEx2 = 0
            End If

            If mLista("16A").Reglamento = 86 Then

                mBaseCalculoIm = mLista("16A").Total
                ' Here mDiasPP holds the prorated amount, not a day count.
                mDiasPP = (mBaseCalculoIm / 365) * mDiasAnio
                mIsptEspecialSinSubSemp2_ = mlSalarioBrutoAnio + mDiasPP
                mIsptMesAcc.CalculoReglamento113SinSubsEmp_(mIsptEspecialSinSubSemp2_)
                mlIsptAnio = mIsptMesAcc.ISPT - mIsptNormal.ISPT

                If mDiasPP <> 0 Then
                    mlIsptMes = mlIsptAnio / mDiasPP
                    mIndemnizacionEx = mLista("16A").Total * mlIsptMes
                Else
                    mIndemnizacionEx = 0
                End If

            Else
                mIndemnizacionEx = 0
            End If

            If mLista("29B").Reglamento = 86 Then

                mBaseCalculoIm = mLista("29B").Total
                mBaseCalculoIm = ((mBaseCalculoIm / 365) * mDiasAnio)
                mIsptEspecialSinSubSemp2_ = mlSalarioBrutoAnio + mBaseCalculoIm
                mIsptMesAcc.CalculoReglamento113SinSubsEmp_(mIsptEspecialSinSubSemp2_)
                mlIsptAnio = mIsptMesAcc.ISPT - mIsptNormal.ISPT

                If mBaseCalculoIm <> 0 Then
                    mlIsptMes = mlIsptAnio / mBaseCalculoIm
                    mBeneficiosTrabEx = mLista("29B").Total * mlIsptMes
                Else
                    mBeneficiosTrabEx = 0
                End If

            Else
                mBeneficiosTrabEx = 0
            End If

            If mLista("51B").Capturado Then
                mLista("51B").Total = mLista("51B").Cap1
            Else
                ' mPrimaDominical is set only to 0 in this method, so it adds nothing; a negative
                ' sum is clamped to 0.
                mLista("51B").Total = mIsptEspecial + mIsptEspecialT + mAguinaldoEx2 + mPrimaDominical + mIndemnizacionEx + mBeneficiosTrabEx
                If mLista("51B").Total < 0 Then
                    mLista("51B").Total = 0
                End If
            End If

            ' Special periods not also marked IsEspecial2 zero the regular tax concepts; this only
            ' sticks if it runs after d_51_ISPT_SA_ has filled them.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                mLista("51A").Total = 0
                mLista("51").Total = 0
                mLista("IMP1").Total = 0
                mLista("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_PELTENO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C either from a manual capture or from PGR3 taxed at the average rate of a month's
    ''' salary; a negative result is moved, as a positive amount, into concept 800.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            Dim mDias As Integer
            Dim mlSalarioBrutoMes As Double
            Dim mTasaPromedio As Double = 0
            Dim mlIsptMes As Double
            Dim mlISPTAnual_Calculo As New CLS_IMPUESTOS

            Dim mConceptoInpc As CLS_CONCEPTO = mCONCEPTOS("51C")

            If mConceptoInpc.Capturado Then
                ' Same capture priority as elsewhere, but when all three are zero the total is
                ' reset to 0 rather than kept.
                If mConceptoInpc.Cap1 <> 0 Then
                    mConceptoInpc.Total = mConceptoInpc.Cap1
                ElseIf mConceptoInpc.Cap2 <> 0 Then
                    mConceptoInpc.Total = mConceptoInpc.Cap2
                ElseIf mConceptoInpc.Cap3 <> 0 Then
                    mConceptoInpc.Total = mConceptoInpc.Cap3
                Else
                    mConceptoInpc.Total = 0
                End If
            Else

                'MONTO LIBERADO POR EL INPC  
                mDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly gross uses the actual day count of the period's starting month, e.g.
                ' 400 a day over a 31-day month gives 12400.
                mlSalarioBrutoMes = mTRABAJADOR.SueldoDiario * mDias

                mlISPTAnual_Calculo.CalculoReglamento113SinSubsEmp_(mlSalarioBrutoMes)
                ' Average rate, not marginal: a tax of 1240 on 12400 gives 0.1, so a PGR3 of -500
                ' becomes -50.
                mTasaPromedio = (mlISPTAnual_Calculo.ISPT / mlSalarioBrutoMes)
                mlIsptMes = mCONCEPTOS("PGR3").Total * mTasaPromedio

                ' For that -50, concept 800 gets 50 and 51C stays 0; zero or a positive result
                ' goes straight to 51C.
                If mlIsptMes < 0 Then
                    mCONCEPTOS("800").Total = mlIsptMes * -1
                    mConceptoInpc.Total = 0
                Else
                    mConceptoInpc.Total = mlIsptMes
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D Cap1 into 890Z as its absolute value when negative, or into 590Z when
    ''' positive, then wipes 51D and clears its Capturado flag.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConceptoAjC As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mConceptoAjC.Capturado Then
                If mConceptoAjC.Cap1 <> 0 Then
                    If mConceptoAjC.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mConceptoAjC.Cap1 * -1
                    ElseIf mConceptoAjC.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mConceptoAjC.Cap1
                    End If
                End If

                ' Clearing the capture makes a second call do nothing, and d_51D_ISR_AJUSTE_ANUAL_
                ' run afterwards will no longer copy Cap1 into the total.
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

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 51B regardless of Capturado; when all
    ''' are zero the total is left as it was.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51B").Cap1 <> 0 Then
                mLista("51B").Total = mLista("51B").Cap1
            ElseIf mLista("51B").Cap2 <> 0 Then
                mLista("51B").Total = mLista("51B").Cap2
            ElseIf mLista("51B").Cap3 <> 0 Then
                mLista("51B").Total = mLista("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function


    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' When captured, the total is Cap1 or 0; Cap2 and Cap3 are not read here.
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0.0

                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim mSALDOm As CLS_SALDOS
                    Dim mImporteResolvA As Double
                    For Each mSALDOm In mSALDOS
                        ' Each matching balance pays down at most its Descuento: Saldo 1000 with
                        ' Descuento 300 adds 300 and leaves 700, while Saldo 200 with Descuento
                        ' 300 adds 200 and leaves 0, as does an exact match.
                        If mSALDOm.ClaveConcepto = "51C" Then

                            mImporteResolvA = mSALDOm.Saldo - mSALDOm.Descuento
                            ' The total accumulates across matching balances, starting from
                            ' whatever 51C already held, while Saldo keeps only the last match's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(mImporteResolvA > 0, mSALDOm.Descuento, mSALDOm.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mImporteResolvA > 0, mImporteResolvA, 0)

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the Cap1, Cap2, Cap3 priority to 51E without checking Capturado.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51E").Cap1 <> 0 Then
                mLista("51E").Total = mLista("51E").Cap1
            ElseIf mLista("51E").Cap2 <> 0 Then
                mLista("51E").Total = mLista("51E").Cap2
            ElseIf mLista("51E").Cap3 <> 0 Then
                mLista("51E").Total = mLista("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, 51B takes Cap1 even if it is 0; otherwise its total is left alone. Exento and
    ''' Gravado are zeroed either way, so whatever they held before is discarded.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51B").Capturado Then
                mLista("51B").Total = mLista("51B").Cap1
            End If

            mLista("51B").Exento = 0
            mLista("51B").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C, which d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_ also write, so
    ''' when captured, the last of these to run sets the total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51C").Capturado Then
                mLista("51C").Total = mLista("51C").Cap1
            End If

            mLista("51C").Exento = 0
            mLista("51C").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the 51D capture that d_51D_AjusteAnualIspt clears, so the order of those two calls
    ''' decides whether Cap1 reaches the total.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51D").Capturado Then
                mLista("51D").Total = mLista("51D").Cap1
            End If

            mLista("51D").Exento = 0
            mLista("51D").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares 51E with d_51E_ComplementoSubsidioEmpleo; here only Cap1 counts, and only when
    ''' Capturado.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51E").Capturado Then
                mLista("51E").Total = mLista("51E").Cap1
            End If

            mLista("51E").Exento = 0
            mLista("51E").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds a flat 10% of 01A with no capture check: 5000 gives 500, and a negative 01A gives
    ''' a negative total.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mRetenido As Double
            mRetenido = mLista("01A").Total * 0.1

            mLista("51G").Total = mRetenido


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same capture-then-zero pattern as 51B, applied to 51H.
            If mLista("51H").Capturado Then
                mLista("51H").Total = mLista("51H").Cap1
            End If

            mLista("51H").Exento = 0
            mLista("51H").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same capture-then-zero pattern as 51B, applied to 51I.
            If mLista("51I").Capturado Then
                mLista("51I").Total = mLista("51I").Cap1
            End If

            mLista("51I").Exento = 0
            mLista("51I").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' IVA charged as a negative 16% of 01A: 5000 gives -800. When not captured and 01A is zero or
    ''' negative, the previous total is kept.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51J").Capturado Then

                ' A capture wins even when 01A is positive.
                mLista("51J").Total = mLista("51J").Cap1
            ElseIf mLista("01A").Total > 0 Then

                mLista("51J").Total = mLista("01A").Total * 0.16 * -1
            End If

            mLista("51J").Exento = 0
            mLista("51J").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives from 51J, so 51J must be computed first: -800 / 3 * 2 * -1 = 533.33, two thirds of
    ''' it with the sign flipped.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mLista("51F").Capturado Then
                mLista("51F").Total = mLista("51F").Cap1
            Else
                mLista("51F").Total = (mLista("51J").Total / 3) * 2 * -1

            End If

            mLista("51F").Exento = 0
            mLista("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
