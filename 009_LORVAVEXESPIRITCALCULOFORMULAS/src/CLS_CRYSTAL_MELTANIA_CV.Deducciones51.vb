' Computes payroll withholding concepts such as IMP1, SUBS, CRED, 51 and the 51A to 51J family. It
' reads and writes Total, Cap1 to Cap3, Capturado, Exento, Gravado and Saldo on the
' CLS_COLLECTION_CONCEPTOS each method receives. That collection is the shared state and the only
' output, because no method sets a return value. Captured amounts override computed ones, but the
' rule varies: some methods take the first non-zero Cap, some only Cap1, and some check Capturado
' first. Every method catches any exception, shows it in a MessageBox and keeps whatever it had
' already written.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

    'd_51_ISPT_SA_ ===============================================================================================================================================
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes tax (IMP1), subsidy (SUBS, SUBN) and credit (CRED) from three table lookups on
        ' a monthly projection of PGR1, then nets them into 51 when positive or into 51A
        ' otherwise. mEMPRESA0 is declared outside the Try so the Catch handler can name the
        ' worker's Clave.
        Dim mEMPRESA0 As CLS_TRABAJADORc
        Try
            mEMPRESA0 = mTRABAJADOR
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mLI, mCF, mPORCEXE, mBASEALISR, mISR, mLI_SU, mCF_SU, mPORCEXE_SU, mSUBSID, mSUBEM, mCREDITO, mDIF As Double
            Dim mDSDI As Double = gPARAMS02.DiasProyecta
            ' The value in effect for mDSDI is this fixed 30.4166, which replaces the parameter
            ' read just above. It is the factor that turns period amounts into monthly ones and
            ' the divisor that turns monthly results back.
            mDSDI = 30.4166
            ' mSUELDOS is the divisor that scales PGR1 to a monthly figure and the multiplier that
            ' scales each monthly result back to the period.
            Dim mSUELDOS As Double = mCOLECCION("DNOM").Total + mCOLECCION("DPEND").Total
            ' Scales the period amount up to a monthly figure. Example: PGR1 3000 and mSUELDOS 15
            ' give 3000 / 15 * 30.4166 = 6083.32. If mSUELDOS is 0, Double division gives Infinity
            ' or NaN rather than an exception, and the monthly figure is set to 0 below.
            Dim mISRSDMENSUAL As Double = (mCOLECCION("PGR1").Total / mSUELDOS) * mDSDI
            ' A captured PGR1 amount (the first non-zero of Cap1, Cap2, Cap3) replaces the
            ' computed one without checking Capturado. The override is written back into
            ' PGR1.Total, so later readers of PGR1 see it too, and the monthly figure is
            ' recomputed from it.
            If mCOLECCION("PGR1").Cap1 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap1
                mISRSDMENSUAL = (mCOLECCION("PGR1").Total / mSUELDOS) * mDSDI
            ElseIf mCOLECCION("PGR1").Cap2 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap2
                mISRSDMENSUAL = (mCOLECCION("PGR1").Total / mSUELDOS) * mDSDI
            ElseIf mCOLECCION("PGR1").Cap3 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap3
                mISRSDMENSUAL = (mCOLECCION("PGR1").Total / mSUELDOS) * mDSDI
            End If
            ' When DNOM plus DPEND is zero, the monthly figure becomes 0 before the lookups, so
            ' the tables are searched with 0 instead of Infinity or NaN.
            If mSUELDOS = 0 Then mISRSDMENSUAL = 0
            ' The same monthly figure selects an entry from each of three tables: 113 feeds the
            ' tax section, 114 the subsidy and 115 the credit. Each entry's LimiteInferior,
            ' CuotaFija and Excedente feed the formulas below.
            Dim mTABLAImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISRSDMENSUAL)
            Dim mTABLAImpuestos_SuBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISRSDMENSUAL)
            Dim mTABLAImpuestos_CREDITO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISRSDMENSUAL)

            'CALCULO DEL IMPUESTO SIN SUBSIDIO
            mLI = mTABLAImpuestos.LimiteInferior
            mCF = mTABLAImpuestos.CuotaFija
            mPORCEXE = mTABLAImpuestos.Excedente / 100
            ' Monthly tax is the excess over the lower limit times the percentage, plus the fixed
            ' fee, then scaled back to the period. Example: monthly 6083.32 with LimiteInferior
            ' 5000, Excedente 10 and CuotaFija 300 gives 1083.32 * 0.1 + 300 = 408.33. With
            ' mSUELDOS 15 the period tax is 408.33 / 30.4166 * 15 = 201.37.
            mBASEALISR = (mISRSDMENSUAL - mLI) * mPORCEXE + mCF
            mISR = (mBASEALISR / mDSDI) * mSUELDOS
            mCOLECCION("IMP1").Total = mISR
            ' IMP1 overrides apply only when Capturado is True, unlike PGR1 and CRED, whose
            ' non-zero Cap values win regardless of the flag. The overridden IMP1 is what the net
            ' below uses.
            If mCOLECCION("IMP1").Capturado = True Then
                If mCOLECCION("IMP1").Cap1 <> 0 Then
                    mCOLECCION("IMP1").Total = mCOLECCION("IMP1").Cap1
                ElseIf mCOLECCION("IMP1").Cap2 <> 0 Then
                    mCOLECCION("IMP1").Total = mCOLECCION("IMP1").Cap2
                ElseIf mCOLECCION("IMP1").Cap3 <> 0 Then
                    mCOLECCION("IMP1").Total = mCOLECCION("IMP1").Cap3
                End If
            End If

            'CALCULO DEL SUBSIDIO
            mLI_SU = mTABLAImpuestos_SuBSIDIO.LimiteInferior
            mCF_SU = mTABLAImpuestos_SuBSIDIO.CuotaFija
            mPORCEXE_SU = mTABLAImpuestos_SuBSIDIO.Excedente / 100
            ' The subsidy multiplies the excess over the subsidy table's lower limit by both the
            ' tax percentage (mPORCEXE) and the subsidy percentage, adds the subsidy fixed fee,
            ' then applies gPARAMS02.FactorSubcidio. SUBS is that monthly amount scaled to the
            ' period.
            mSUBSID = ((mISRSDMENSUAL - mLI_SU) * mPORCEXE * mPORCEXE_SU + mCF_SU) * gPARAMS02.FactorSubcidio
            mCOLECCION("SUBS").Total = (mSUBSID / mDSDI) * mSUELDOS

            'CALCULO DEL SUBSIDIO NO ENTERADO
            mSUBEM = (((mISRSDMENSUAL - mLI_SU) * mPORCEXE * mPORCEXE_SU + mCF_SU) - mSUBSID) / mDSDI * mSUELDOS
            mCOLECCION("SUBN").Total = mSUBEM

            'CALCULO DE CREDITO AL SALARIO
            mCREDITO = mTABLAImpuestos_CREDITO.CuotaFija
            mCOLECCION("CRED").Total = (mCREDITO / mDSDI) * mSUELDOS
            If mCOLECCION("CRED").Cap1 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap1
            ElseIf mCOLECCION("CRED").Cap2 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap2
            ElseIf mCOLECCION("CRED").Cap3 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap3
            End If
            ' Nets the possibly overridden IMP1 against SUBS plus the possibly overridden CRED. A
            ' positive result goes to 51 with 51A cleared; zero or negative goes to 51A, keeping
            ' its minus sign, with 51 cleared. Example: IMP1 200, SUBS 50 and CRED 180 give -30,
            ' so 51 is 0 and 51A is -30.
            mDIF = mCOLECCION("IMP1").Total - (mCOLECCION("SUBS").Total + mCOLECCION("CRED").Total)
            If mDIF > 0 Then
                mCOLECCION("51").Total = mDIF
                mCOLECCION("51A").Total = 0
            Else
                mCOLECCION("51").Total = 0
                mCOLECCION("51A").Total = mDIF
            End If
            ' 51 is overridden only when captured, while 51A below takes any non-zero Cap value
            ' regardless of the flag. So a captured 51A can sit beside a computed 51.
            If mCOLECCION("51").Capturado = True Then
                If mCOLECCION("51").Cap1 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap1
                ElseIf mCOLECCION("51").Cap2 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap2
                ElseIf mCOLECCION("51").Cap3 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap3
                End If
            End If
            If mCOLECCION("51A").Cap1 <> 0 Then
                mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
            ElseIf mCOLECCION("51A").Cap2 <> 0 Then
                mCOLECCION("51A").Total = mCOLECCION("51A").Cap2
            ElseIf mCOLECCION("51A").Cap3 <> 0 Then
                mCOLECCION("51A").Total = mCOLECCION("51A").Cap3
            End If

        Catch exc As Exception
            ' Any statements before the failing one have already updated the collection; the
            ' message only reports the failure.
            MessageBox.Show("d_51_ISPT_SA_ (" & mEMPRESA0.Clave.Trim & "): " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B from the tax attributed to concepts 30, 21 and 29, each counted only when its
    ''' Reglamento is 86. Each uses the same marginal method: tax on a 30-day salary base, tax again
    ''' with the concept's taxable amount spread over 30 days added on, then the ratio of the extra
    ''' tax to the added amount applied to the whole taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' mISR1 holds the tax on the salary base alone and is shared by all three sections.
        ' mISTAux serves the concept 30 section. mISTAux2 is recalculated for concept 21 and again
        ' for concept 29, each time before its ISPT is read.
        Dim mISR1 As New CLS_IMPUESTOS
        Dim mISTAux As New CLS_IMPUESTOS
        Dim mISTAux2 As New CLS_IMPUESTOS
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mISRGratificacion As Double = 0
            Dim mISRPrimaVacacional As Double = 0
            Dim mISRPrimaDominical As Double = 0
            ' Always 30 days here, whereas d_51xx_REGLAMENTO_79_ uses the actual number of days in
            ' the period's starting month.
            Dim mDias As Integer = 30

            Dim mBaseNormal As Double = mTRABAJADOR.SueldoDiario * mDias
            mISR1.CalculoReglamento113SinSubsEmp_(mBaseNormal)
            'ESTA PARTE CORRESPONDE AL CONCEPTO DE AGUINALDO'=================================================================================

            If mCOLECCION("30").Reglamento = 86 Then
                ' A captured 51B supplies its Cap1 as the concept 30 amount and skips that
                ' calculation.
                If mCOLECCION("51B").Capturado = True Then
                    mISRGratificacion = mCOLECCION("51B").Cap1
                Else
                    ' Example: SueldoDiario 300 gives a base of 9000. Concept 30 at 7300 with EX30
                    ' at 1825 leaves 5475 taxable, which is 5475 / 365 * 30 = 450 for the month,
                    ' so the second tax runs on 9450. If ISPT is 900 on 9000 and 945 on 9450, the
                    ' factor is 45 / 450 = 0.1 and the result is 5475 * 0.1 = 547.5.
                    Dim mBaseGravada As Double = mCOLECCION("30").Total - mCOLECCION("EX30").Total
                    Dim mBaseDiaria As Double = mBaseGravada / 365 * mDias
                    Dim mBaseTotal As Double = mBaseNormal + mBaseDiaria
                    mISTAux.CalculoReglamento113SinSubsEmp_(mBaseTotal)
                    Dim mDiferencia As Double = mISTAux.ISPT - mISR1.ISPT
                    Dim mFactorISP As Double
                    ' With no taxable amount the added base is 0 and the factor would divide by
                    ' zero, so the result is set to 0 instead.
                    If mBaseDiaria <> 0 Then
                        mFactorISP = mDiferencia / (mBaseDiaria)
                        mISRGratificacion = mBaseGravada * mFactorISP
                    Else
                        mISRGratificacion = 0
                    End If
                    ' In VB the comparison binds before And, so this reads: either 890Z or 590Z is
                    ' captured, and either has a non-zero Cap1; if so, the concept 30 amount is
                    ' dropped. Or and And evaluate every operand, so all four concept lookups run.
                    If (mCOLECCION("890Z").Capturado Or mCOLECCION("590Z").Capturado) = True And (mCOLECCION("890Z").Cap1 <> 0 Or mCOLECCION("590Z").Cap1 <> 0) Then
                        mISRGratificacion = 0
                    End If
                End If
            Else
                mISRGratificacion = 0
            End If
            'FIN SECCION QUE CORRESPONDE AL ISR DE LA GRATIFICACION ANUAL AGUINALDO'===========================================================================

            'ISR SOBRE PRIMA VACACIONAL'======================================================================================================================
            If mCOLECCION("21").Reglamento = 86 Then
                ' Same method as concept 30, with EX21 subtracted to get the taxable amount. There
                ' is no captured-51B bypass in this section.
                Dim mBaseGravada As Double = mCOLECCION("21").Total - mCOLECCION("EX21").Total
                Dim mBaseDiaria As Double = mBaseGravada / 365 * mDias
                Dim mBaseTotal As Double = mBaseNormal + mBaseDiaria
                mISTAux2.CalculoReglamento113SinSubsEmp_(mBaseTotal)
                Dim mDiferencia As Double = mISTAux2.ISPT - mISR1.ISPT
                Dim mFactorISP As Double
                If mBaseDiaria <> 0 Then
                    mFactorISP = mDiferencia / (mBaseDiaria)
                    mISRPrimaVacacional = mBaseGravada * mFactorISP
                Else
                    mISRPrimaVacacional = 0
                End If
            Else
                mISRPrimaVacacional = 0
            End If
            'FIN ISR SOBRE PRIMA VACACIONAL'===================================================================================================================

            'ISR SOBRE PRIMA DOMINICAL =========================================================================================================================
            If mCOLECCION("29").Reglamento = 86 Then
                ' Unlike concepts 30 and 21, the whole Total of concept 29 is treated as taxable;
                ' no exempt concept is subtracted.
                Dim mBaseGravada As Double = mCOLECCION("29").Total
                Dim mBaseDiaria As Double = mBaseGravada / 365 * mDias
                Dim mBaseTotal As Double = mBaseNormal + mBaseDiaria
                mISTAux2.CalculoReglamento113SinSubsEmp_(mBaseTotal)
                Dim mDiferencia As Double = mISTAux2.ISPT - mISR1.ISPT
                Dim mFactorISP As Double
                If mBaseDiaria <> 0 Then
                    mFactorISP = mDiferencia / (mBaseDiaria)
                    mISRPrimaDominical = mBaseGravada * mFactorISP
                Else
                    mISRPrimaDominical = 0
                End If
            Else
                mISRPrimaDominical = 0
            End If
            'FIN DEL ISR SOBRE PRIMA DOMINICAL=================================================================================================================

            If mCOLECCION("51B").Capturado = True Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap1
            Else
                mCOLECCION("51B").Total = mISRGratificacion + mISRPrimaVacacional + mISRPrimaDominical
                If mCOLECCION("51B").Total < 0 Then
                    mCOLECCION("51B").Total = 0
                End If
            End If
            ' When IsEspecial is set and IsEspecial2 is not, 51, 51A, IMP1 and CRED are zeroed.
            ' These are the concepts d_51_ISPT_SA_ writes, so that method must run first for them
            ' to stay 0.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mCOLECCION("51A").Total = 0
                mCOLECCION("51").Total = 0
                mCOLECCION("IMP1").Total = 0
                mCOLECCION("CRED").Total = 0
            End If
        Catch exc As Exception
            MessageBox.Show("CLS_CRYSTAL_MELTANIA_CV.d__REGLAMENTO_86_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 51C either from a captured amount or from PGR3 times the ratio of the month's salary
    ''' tax to the salary base. A negative result moves into concept 800 as a positive amount, and
    ''' 51C is set to 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mDias As Integer
        Dim mBaseNormal As Double
        Dim mCoeficienteISP As Double = 0
        Dim mBaseCalculoISP As Double
        Dim mISR1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' Unlike d_51B_AJUSTE_ISPT_, a captured 51C whose three Cap values are all 0 gets a
            ' Total of 0 rather than keeping its value.
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Days come from the month of FechaInicial, so the base varies. With SueldoDiario
                ' 300, February in a non-leap year gives 28 days and a base of 8400, while a
                ' 31-day month gives 9300.
                mDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mBaseNormal = mTRABAJADOR.SueldoDiario * mDias
                mISR1.CalculoReglamento113SinSubsEmp_(mBaseNormal)
                ' Example: SueldoDiario 300 over 30 days gives a base of 9000. An ISPT of 900
                ' gives a coefficient of 0.1, so PGR3 5000 gives 500. With SueldoDiario 0 the
                ' coefficient stays 0.
                If mBaseNormal <> 0 Then mCoeficienteISP = mISR1.ISPT / mBaseNormal
                mBaseCalculoISP = mCONCEPTOS("PGR3").Total * mCoeficienteISP
                ' Example: PGR3 -2000 with a coefficient of 0.1 gives -200, so concept 800 gets
                ' 200 and 51C is 0.
                If mBaseCalculoISP < 0 Then
                    mCONCEPTOS("800").Total = mBaseCalculoISP * -1
                    mCONCEPTO.Total = 0
                Else
                    mCONCEPTO.Total = mBaseCalculoISP
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts a captured 51D amount into another concept and then consumes the capture. A
    ''' negative Cap1 becomes a positive 890Z total (Cap1 -1200 sets 890Z to 1200), a positive Cap1
    ''' becomes 590Z, and a Cap1 of 0 writes neither. 51D is then reset with Capturado cleared, so
    ''' d_51D_ISR_AJUSTE_ANUAL_ run afterwards finds it uncaptured and its Total stays 0.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                                 ByVal mPERIODO As CLS_PERIODO,
                                                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCONCEPTO.Cap1
                    End If
                End If
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch exc As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first non-zero of Cap1, Cap2, Cap3 replaces 51B.Total without checking Capturado. When
    ''' all three are 0, the Total keeps whatever an earlier method, such as d_51x_REGLAMENTO_86_,
    ''' left in it.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51B").Cap1 <> 0 Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap1
            ElseIf mCOLECCION("51B").Cap2 <> 0 Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap2
            ElseIf mCOLECCION("51B").Cap3 <> 0 Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1 only, or 0 when Cap1 is 0. Otherwise each balance record for 51C
    ''' adds one instalment on top of the current 51C.Total: the discount while the balance exceeds
    ''' it, else the remaining balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mDifSaldo As Double
        Try
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' When no saldos collection is passed, 51C.Total is left unchanged.
                If Not mSALDOS Is Nothing Then
                    'Buscar Credito Si Tiene
                    For Each Saldo As CLS_SALDOS In mSALDOS
                        If Saldo.ClaveConcepto = "51C" Then
                            ' Example: Saldo 1000 and Descuento 300 add 300 and leave a balance of
                            ' 700. Saldo 200 and Descuento 300 give -100, so the remaining 200 is
                            ' added and the balance becomes 0. With several matching records the
                            ' Totals accumulate, and the Saldo field keeps the last record's
                            ' figure.
                            mDifSaldo = Saldo.Saldo - Saldo.Descuento
                            With mCONCEPTOS("51C")
                                .Total += IIf(mDifSaldo > 0, Saldo.Descuento, Saldo.Saldo)
                            End With
                            mCONCEPTOS("51C").Saldo = IIf(mDifSaldo > 0, mDifSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero override as d_51B_AJUSTE_ISPT_, applied to 51E. With all Cap values at 0
    ''' the Total is left as found.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51E").Cap1 <> 0 Then
                mCOLECCION("51E").Total = mCOLECCION("51E").Cap1
            ElseIf mCOLECCION("51E").Cap2 <> 0 Then
                mCOLECCION("51E").Total = mCOLECCION("51E").Cap2
            ElseIf mCOLECCION("51E").Cap3 <> 0 Then
                mCOLECCION("51E").Total = mCOLECCION("51E").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' For 51B, a captured Cap1 becomes the Total even when it is 0, while an uncaptured Total is
    ''' left as found. Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51B").Capturado = True Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap1
            End If
            mCOLECCION("51B").Exento = 0
            mCOLECCION("51B").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51C. Run after d_51xx_REGLAMENTO_79_ or d_51C_AJUSTE_CREDITO_, it keeps
    ''' their computed Total unless 51C is captured.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51C").Capturado = True Then
                mCOLECCION("51C").Total = mCOLECCION("51C").Cap1
            End If
            mCOLECCION("51C").Exento = 0
            mCOLECCION("51C").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51D. If d_51D_AjusteAnualIspt has already consumed the capture, this finds
    ''' Capturado False and only zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51D").Capturado = True Then
                mCOLECCION("51D").Total = mCOLECCION("51D").Cap1
            End If
            mCOLECCION("51D").Exento = 0
            mCOLECCION("51D").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51E, but it reads only Cap1 and checks the flag. By contrast,
    ''' d_51E_ComplementoSubsidioEmpleo takes the first non-zero of Cap1 to Cap3 regardless of the
    ''' flag.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51E").Capturado = True Then
                mCOLECCION("51E").Total = mCOLECCION("51E").Cap1
            End If
            mCOLECCION("51E").Exento = 0
            mCOLECCION("51E").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51G is always 10% of the 01A total, with no captured override; 01A at 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mISRHNR As Double = mCOLECCION("01A").Total * 0.1
            mCOLECCION("51G").Total = mISRHNR
        Catch exc As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same captured-Cap1 pattern for 51H. There is no computed amount, so an uncaptured 51H keeps
    ''' its existing Total.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51H").Capturado = True Then
                mCOLECCION("51H").Total = mCOLECCION("51H").Cap1
            End If
            mCOLECCION("51H").Exento = 0
            mCOLECCION("51H").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-Cap1 pattern for 51I, with Exento and Gravado zeroed in every case.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51I").Capturado = True Then
                mCOLECCION("51I").Total = mCOLECCION("51I").Cap1
            End If
            mCOLECCION("51I").Exento = 0
            mCOLECCION("51I").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, 51J is 16% of the 01A total with the sign flipped, so 01A at 10000 gives
    ''' -1600. A captured Cap1 is used as entered, sign included.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51J").Capturado = True Then
                mCOLECCION("51J").Total = mCOLECCION("51J").Cap1
            Else
                mCOLECCION("51J").Total = mCOLECCION("01A").Total * 0.16 * -1
            End If
            mCOLECCION("51J").Exento = 0
            mCOLECCION("51J").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derived from 51J, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first for the current 01A. The
    ''' result is two thirds of 51J with the sign flipped: 51J at -1600 gives 1066.67. A captured
    ''' positive 51J makes this negative.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("51F").Capturado = True Then
                mCOLECCION("51F").Total = mCOLECCION("51F").Cap1
            Else
                mCOLECCION("51F").Total = mCOLECCION("51J").Total / 3 * 2 * -1
            End If
            mCOLECCION("51F").Exento = 0
            mCOLECCION("51F").Gravado = 0
        Catch exc As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & exc.Message)
        End Try
    End Function
End Class
