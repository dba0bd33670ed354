' Computes the income-tax withholding concepts of one worker's payroll period by reading and
' rewriting the Total of entries in a concept collection keyed by string codes such as "PGR1",
' "IMP1", "CRED", "51" and "51A". Most routines take a monthly base, look up a bracket in
' CLS_TABLAS_IMPUESTOS, and compute (base − lower limit) × rate + fixed fee; the ones that also
' receive mANUALES use month-to-date accumulations to withhold only what is still owed this month.
' Within each routine, IMP1 and CRED are set before the net is split into "51" (amount owed) and
' "51A" (negative balance), and captured Cap1/Cap2/Cap3 values then override computed results. The
' 51B, 51C and 51D routines handle adjustments for extraordinary payments, balance-driven credits
' and annual adjustment captures. Every routine shows an exception in a message box rather than
' rethrowing, so totals written before a failure stay in the collection.
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO


    '------------------01/08/2022 rutinas con apoyo del regimen de jubilados ---

    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets 51B from the concepts 08A, 31 and 31A whose Reglamento is 86. Each amount is spread
        ' to a monthly share (amount / 365 × 30.4) and added to a 30-day salary. That sum is
        ' taxed, and the extra tax divided by the share gives an effective rate. The rate is then
        ' applied to the whole amount. A captured 51B skips all of this.
        Dim mColectionConcepts As CLS_COLLECTION_CONCEPTOS

        Dim mSUBSIDIO30 As Double
        Dim mISPT30 As Double
        Dim mExento30 As Double
        Dim mCalculo30 As Double

        Dim mSUBSIDIO21 As Double
        Dim mISPT21 As Double
        Dim mExento21 As Double
        Dim mCalculo21 As Double

        Dim mSUBSIDIO29 As Double
        Dim mISPT29 As Double
        Dim mExento29 As Double
        Dim mCalculo29 As Double

        Dim mDias As Integer
        Dim mSueldoMen As Double
        Dim mSUELDO As Double
        Dim mISPTDOS30 As Double
        Dim mISPTDOS21 As Double
        Dim mISPTDOS29 As Double
        Dim mISPTENTRE As Double
        Dim mTotalISR As Double

        Dim moTablaImp30 As New CLS_IMPUESTOS
        Dim moTablaImp30Ext As New CLS_IMPUESTOS
        Dim moTablaImp30Tot As New CLS_IMPUESTOS

        Try

            mColectionConcepts = mCONCEPTOS

            'Verificaciones  de calculos
            mDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary always uses 30 days, not the calendar count held in mDias.
            mSueldoMen = (mTRABAJADOR.SueldoDiario * 30)

            mTotalISR = 0
            mISPTENTRE = 0

            'agregando el valor
            moTablaImp30.CalculoReglamento113SinSubsEmp_(mSueldoMen)

            ' A captured 51B takes Cap1 directly, and none of the three source concepts is
            ' evaluated.
            If mColectionConcepts.Item("51B").Capturado = True Then
                mColectionConcepts.Item("51B").Total = mColectionConcepts.Item("51B").Cap1
            Else
                'Aguinaldo
                If mColectionConcepts.Item("08A").Reglamento = 86 Then
                    mCalculo30 = mColectionConcepts.Item("08A").Total
                    ' For example, an 08A total of 10,000 gives a monthly share of 10,000 / 365 ×
                    ' 30.4 ≈ 832.88.
                    mExento30 = mCalculo30 / 365 * 30.4
                    mSUELDO = mSueldoMen + mExento30
                    moTablaImp30Tot.CalculoReglamento113SinSubsEmp_(mSUELDO)
                    ' This is the extra tax caused by adding the share to the plain monthly
                    ' salary. For example, 150 extra on a share of 832.88 gives a rate of about
                    ' 0.18, and 0.18 × 10,000 = 1,800 of tax on the full 08A amount.
                    mISPTDOS30 = moTablaImp30Tot.ISPT - moTablaImp30.ISPT
                    ' A zero share would make the rate a Double division by zero, so the result is
                    ' forced to 0 instead.
                    If mExento30 <> 0 Then
                        mSUBSIDIO30 = mISPTDOS30 / mExento30
                        ' The 08A result is kept in mISPTENTRE, while 31 and 31A are accumulated
                        ' in mTotalISR. The two are added together at the end.
                        mISPTENTRE = mCalculo30 * mSUBSIDIO30
                    Else
                        mISPTENTRE = 0
                    End If
                Else
                    mISPTENTRE = 0
                End If

                'd31 
                If mColectionConcepts("31").Reglamento = 86 Then
                    ' Concept 31 is taxed net of the EX31 total, whereas 08A and 31A use their
                    ' full totals.
                    mCalculo30 = mColectionConcepts("31").Total - mColectionConcepts("EX31").Total
                    mExento30 = mCalculo30 / 365 * 30.4
                    mSUELDO = mSueldoMen + mExento30
                    moTablaImp30Tot.CalculoReglamento113SinSubsEmp_(mSUELDO)
                    mISPTDOS30 = moTablaImp30Tot.ISPT - moTablaImp30.ISPT
                    If mExento30 <> 0 Then
                        mSUBSIDIO30 = mISPTDOS30 / mExento30
                        mTotalISR += mCalculo30 * mSUBSIDIO30
                    Else
                        mTotalISR += 0
                    End If
                Else
                    mTotalISR += 0
                End If

                'd31a
                If mColectionConcepts.Item("31A").Reglamento = 86 Then
                    mCalculo30 = mColectionConcepts.Item("31A").Total
                    mExento30 = mCalculo30 / 365 * 30.4
                    mSUELDO = mSueldoMen + mExento30
                    moTablaImp30Tot.CalculoReglamento113SinSubsEmp_(mSUELDO)
                    mISPTDOS30 = moTablaImp30Tot.ISPT - moTablaImp30.ISPT
                    If mExento30 <> 0 Then
                        mSUBSIDIO30 = mISPTDOS30 / mExento30
                        mTotalISR += mCalculo30 * mSUBSIDIO30
                    Else
                        mTotalISR += 0
                    End If
                Else
                    mTotalISR += 0
                End If

                ' The two partial results are combined, and a negative sum is clamped to 0 below.
                mColectionConcepts.Item("51B").Total = (mTotalISR + mISPTENTRE)

                If mColectionConcepts.Item("51B").Total < 0 Then
                    mColectionConcepts.Item("51B").Total = 0
                End If

            End If


        Catch ex As Exception
            ' On failure the function returns without a value, and any 51B total already written
            ' stays in place.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the entire calculation to CalculaISRNominaSegunTabla with the same arguments.
    ''' Overriding it replaces that delegation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes IMP1 (tax), CRED (credit) and the net 51/51A for the period. At month end it works
    ''' from month-to-date accumulations; mid-month it projects the period's pay to a monthly base.
    ''' A month-end block can then move a negative tax into concept 800. Captured 51 or 51A values
    ''' win at the end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo__ As CLS_PERIODO
        Dim mManuales As CLS_COLLECTION_CONCEPTOS

        Dim mLimiteInf As Double
        Dim mCuantaFija As Double
        Dim mExcedente As Double

        Dim mBase As Double
        Dim mPorIMPUESTO As Double
        Dim mImpuesto As Double
        Dim mSubsidio As Double
        Dim mISR_Neto As Double

        Dim mDias As Integer
        Dim mSueldo As Double
        Dim mImporte As Double
        Dim mImporteNeto As Double

        Dim moTablaImp30 As CLS_TABLAS_IMPUESTOS
        Dim moTablaSubs_ As CLS_TABLAS_IMPUESTOS
        Dim moTablaCredit As CLS_TABLAS_IMPUESTOS

        Dim moTablaImp30F As CLS_TABLAS_IMPUESTOS
        Dim moTablaSubs_F As CLS_TABLAS_IMPUESTOS
        Dim moTablaCreditF As CLS_TABLAS_IMPUESTOS
        Dim mDiasAus As Double
        Dim mSecuenciasAPagar As Double
        Dim mNumDiasArrastre As Double
        Dim mSueldoReal As Double
        Dim mDiasAusIncapas As Double

        Try
            mTrabajador_ = mTRABAJADOR
            mConceptos_ = mCONCEPTOS
            mPeriodo__ = mPERIODO
            mManuales = mANUALES

            Dim mMultiplo As Double
            ' The projection day count that turns a period amount into a monthly one and back.
            mMultiplo = gPARAMS02.DiasProyecta

            ' Days counted for this period: the sum of seven day concepts minus DAUS. These days
            ' prorate both the tax and the credit.
            mDiasAus = mConceptos_("DVIG").Total + mConceptos_("SEPD").Total + mConceptos_("DPEND").Total + _
                                mConceptos_("DVAC").Total + mConceptos_("DIASC").Total + mConceptos_("DVAA").Total + _
                                mConceptos_("SEPVA").Total
            mDiasAus = mDiasAus - mConceptos_("DAUS").Total
            ' The same day count is built from the monthly accumulations in mANUALES. It is added
            ' to the current days when projecting mid-month.
            mNumDiasArrastre = mManuales("DVIG").AcumuladoMensual + mManuales("SEPD").AcumuladoMensual + mManuales("DPEND").AcumuladoMensual + _
                                mManuales("DVAC").AcumuladoMensual + mManuales("DIASC").AcumuladoMensual + mManuales("DVAA").AcumuladoMensual + _
                                mManuales("SEPVA").AcumuladoMensual
            mNumDiasArrastre = mNumDiasArrastre - mManuales("DAUS").AcumuladoMensual


            ' The tax is computed only with positive PGR1 pay. Otherwise IMP1, SUBS and CRED are
            ' zeroed, and the net below becomes 0.
            If mConceptos_("PGR1").Total > 0 Then

                If mPeriodo__.IsMesFin Then
                    ' At month end the base is the month-to-date PGR1 plus PSGR, with no scaling.
                    ' It is 0 when the period has no counted days.
                    mSueldoReal = IIf(mDiasAus > 0, (mManuales("PGR1").AcumuladoMensual + mConceptos_("PGR1").Total _
                                                     + mManuales("PSGR").AcumuladoMensual + mConceptos_("PSGR").Total), 0)
                Else
                    ' Mid-month the amount becomes a monthly base. For example, with nothing
                    ' accumulated, 7,500 over 15 days with 30.4 projection days gives 7,500 /
                    ' 15 × 30.4 = 15,200. IIf evaluates both arguments, so the division still
                    ' runs when mDiasAus is 0. With Doubles that yields a number, Infinity or NaN
                    ' instead of throwing, and the 0 branch is then chosen.
                    mSueldoReal = IIf(mDiasAus > 0, (mManuales("PGR1").AcumuladoMensual + mConceptos_("PGR1").Total _
                                                     + mManuales("PSGR").AcumuladoMensual + mConceptos_("PSGR").Total) / (mDiasAus + mNumDiasArrastre) * mMultiplo, 0)
                End If

                ' The first nonzero of Cap1, Cap2 and Cap3 replaces the PGR1 total. It also
                ' becomes the base directly, discarding the projection or month sum.
                If mConceptos_("PGR1").Cap1 <> 0 Then
                    mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap1
                    mSueldoReal = mConceptos_("PGR1").Total
                ElseIf mConceptos_("PGR1").Cap2 <> 0 Then
                    mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap2
                    mSueldoReal = mConceptos_("PGR1").Total
                ElseIf mConceptos_("PGR1").Cap3 <> 0 Then
                    mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap3
                    mSueldoReal = mConceptos_("PGR1").Total
                End If

                mSueldo = mConceptos_("PGR1").Total
                ' Each table lookup chooses the bracket for the computed monthly base, not for the
                ' raw PGR1 total.
                moTablaImp30 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoReal)
                moTablaSubs_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoReal) '65 Años
                moTablaCredit = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoReal)

                'Calculos de impuestos:
                mLimiteInf = moTablaImp30.LimiteInferior
                mCuantaFija = moTablaImp30.CuotaFija
                ' Excedente is held as a percentage, so 20 becomes 0.20.
                mExcedente = moTablaImp30.Excedente / 100

                mPorIMPUESTO = 0
                mBase = 0
                ' For example, a base of 15,200 with a lower limit of 10,000, a rate of 0.20 and a
                ' fixed fee of 1,000 gives (5,200 × 0.20) + 1,000 = 2,040 of monthly tax.
                mImporte = (mSueldoReal - mLimiteInf) * mExcedente + mCuantaFija
                If mPeriodo__.IsMesFin Then
                    ' At month end, the IMP1 already withheld this month is subtracted. A monthly
                    ' tax of 2,040 with 1,000 withheld leaves 1,040 for this period.
                    mImporte = mImporte - mManuales("IMP1").AcumuladoMensual
                Else
                    ' Mid-month, the monthly tax is prorated to the period's days. With 2,040,
                    ' 30.4 projection days and 15 days, this gives about 1,006.58.
                    mImporte = (mImporte / mMultiplo) * mDiasAus
                End If

                mConceptos_("IMP1").Total = mImporte
                ' Only Cap1 is consulted when IMP1 is captured.
                If mConceptos_("IMP1").Capturado Then
                    mConceptos_("IMP1").Total = mConceptos_("IMP1").Cap1
                End If

                ' SUBS is always 0 on this path. The credit comes solely from the fixed fee of the
                ' table-115 bracket.
                mConceptos_("SUBS").Total = 0
                mSubsidio = moTablaCredit.CuotaFija

                If mPeriodo__.IsMesFin Then
                    ' At month end, the credit already applied is subtracted first. The rest is
                    ' then prorated by counted days over the period's Dias: (400 − 200) / 15 × 15
                    ' = 200.
                    mSubsidio = mSubsidio - mManuales("CRED").AcumuladoMensual
                    mSubsidio = (mSubsidio / mPeriodo__.Dias) * mDiasAus
                Else
                    ' Mid-month, the monthly credit is prorated like the tax: 400 / 30.4 × 15 ≈
                    ' 197.37.
                    mSubsidio = (mSubsidio / mMultiplo) * mDiasAus
                End If

                mConceptos_("CRED").Total = mSubsidio
                If mConceptos_("CRED").Capturado Then
                    mConceptos_("CRED").Total = mConceptos_("CRED").Cap1
                End If

            Else
                mConceptos_("IMP1").Total = 0
                mConceptos_("SUBS").Total = 0
                mConceptos_("CRED").Total = 0
            End If

            ' A positive net goes to 51, and a negative net is kept as a negative amount in 51A. A
            ' net of exactly 0 writes neither concept, so both keep earlier totals.
            mISR_Neto = mConceptos_("IMP1").Total - mConceptos_("CRED").Total
            If mISR_Neto > 0 Then
                mConceptos_("51").Total = mISR_Neto
                mConceptos_("51A").Total = 0
            ElseIf mISR_Neto < 0 Then
                mConceptos_("51").Total = 0
                mConceptos_("51A").Total = mISR_Neto
            End If

            'Facalizado ya Dev ISR de Isr de mes anterior
            If mPeriodo__.IsMesFin = True And mConceptos_("PERC").Total > 0 Then
                ' Calendar days of the period's starting month divide the credit in the
                ' negative-tax case below.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPeriodo__.FechaInicial), Month(mPeriodo__.FechaInicial))
                Dim mDiasAusArr As Double = 0
                mDiasAusArr += mConceptos_("DVIG").Total + mConceptos_("SEPD").Total + _
                                    mConceptos_("DPEND").Total + mConceptos_("DVAC").Total
                mDiasAusArr = mDiasAusArr - (mConceptos_("DAUS").Total + _
                                            IIf(mConceptos_("DINCAP").Total < 0, mConceptos_("DINCAP").Total * -1, mConceptos_("DINCAP").Total))
                mDiasAusArr = mDiasAusArr + (mManuales("DVIG").AcumuladoMensual + mManuales("SEPD").AcumuladoMensual + _
                                             mManuales("DPEND").AcumuladoMensual + mManuales("DVAC").AcumuladoMensual)
                mDiasAusArr = mDiasAusArr - (mManuales("DAUS").AcumuladoMensual + _
                                        IIf(mManuales("DINCAP").AcumuladoMensual < 0, mManuales("DINCAP").AcumuladoMensual * -1, mManuales("DINCAP").AcumuladoMensual))
                'delegar el calculo
                If mTrabajador_.Aplica_Dev_ISR = True And mConceptos_("IMP1").Total < 0 Then
                    mConceptos_("800").Total = mConceptos_("IMP1").Total * -1

                    mConceptos_("51").Total = 0  'para que no salga lo nuevo
                    ' For example, a CRED of 300 in a 31-day month with 15 counted days gives 300
                    ' / 31 × 15 × −1 ≈ −145.16.
                    mConceptos_("51A").Total = (mConceptos_("CRED").Total / mDiasMes) * mDiasAusArr * -1
                    'Limpiar rutinas donde sean cero 
                    If mConceptos_("PERC").Total <= 0 Then
                        mConceptos_("IMP1").Total = 0
                        mConceptos_("CRED").Total = 0
                        mConceptos_("800").Total = 0
                    End If
                ElseIf mTrabajador_.Aplica_Dev_ISR = False And mConceptos_("IMP1").Total < 0 Then
                    'se movio al proceso de rutinas subsidio mensual
                    mConceptos_("IMP1").Total = 0
                    mConceptos_("CRED").Total = 0
                    mConceptos_("51").Total = 0
                    mConceptos_("51A").Total = 0
                End If

            End If
            ' A captured 51 takes Cap1 and clears 51A. The False value converts to 0.
            If mConceptos_.Item("51").Capturado = True Then
                mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap1
                mConceptos_.Item("51A").Total = False
            End If

            ' This check runs after the 51 check, so when both are captured 51A wins and 51 is
            ' zeroed.
            If mConceptos_.Item("51A").Capturado = True Then
                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap1
            End If

        Catch ex As Exception
            ' The message includes the worker's Clave, which identifies the employee whose
            ' calculation failed.
            MessageBox.Show("d_51_ISR_ (" & mTrabajador_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes the current PGR1 total as a monthly base, with no projection, no month-to-date
    ''' subtraction, no credit and no captured overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPTsinSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS

        Dim mLimiteInf As Double
        Dim mCuantaFija As Double
        Dim mExcedente As Double
        Dim mBase As Double
        Dim mPorIMPUESTO As Double
        Dim mImpuesto As Double
        Dim mSubsidio As Double
        Dim mISR_Neto As Double
        Dim mDias As Integer
        Dim mSueldo As Double
        Dim mImporte As Double
        Dim mImporteNeto As Double

        Dim moTablaImp30 As CLS_TABLAS_IMPUESTOS
        Dim moTablaSubs_ As CLS_TABLAS_IMPUESTOS
        Dim moTablaCredit As CLS_TABLAS_IMPUESTOS

        Dim mMultiplo As Double
        Dim mSueldoReal As Double


        Try
            mTrabajador_ = mTRABAJADOR
            mConceptos_ = mCONCEPTOS


            mMultiplo = gPARAMS02.DiasProyecta

            ' When PGR1 is not positive, nothing is written, and IMP1, CRED, 51 and 51A keep
            ' whatever totals they had.
            If mConceptos_("PGR1").Total > 0 Then

                mSueldoReal = mConceptos_("PGR1").Total
                mSueldo = mConceptos_("PGR1").Total
                moTablaImp30 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoReal)
                moTablaSubs_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoReal) '65 Años
                moTablaCredit = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoReal)

                'Calculos de impuestos:
                mLimiteInf = moTablaImp30.LimiteInferior
                mCuantaFija = moTablaImp30.CuotaFija
                mExcedente = moTablaImp30.Excedente / 100

                mPorIMPUESTO = 0
                mBase = 0
                ' This uses the same bracket formula: (base − lower limit) × rate + fixed fee.
                mImporte = (mSueldoReal - mLimiteInf) * mExcedente + mCuantaFija
                mConceptos_("IMP1").Total = mImporte
                mConceptos_("SUBS").Total = 0
                mConceptos_("CRED").Total = 0

                ' With the credit forced to 0, the net equals IMP1. A zero net leaves 51 and 51A
                ' unchanged.
                mISR_Neto = mConceptos_("IMP1").Total
                If mISR_Neto > 0 Then
                    mConceptos_("51").Total = mISR_Neto
                    mConceptos_("51A").Total = 0
                ElseIf mISR_Neto < 0 Then
                    mConceptos_("51").Total = 0
                    mConceptos_("51A").Total = mISR_Neto
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPTsinSUBS_ (" & mTrabajador_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's income as the current PGR1 paid on each remaining payment plus what was
    ''' already paid. It taxes that monthly total and subtracts the tax and credit already applied
    ''' this month. The remainder is then divided evenly over the payments left, this one included.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo__ As CLS_PERIODO
        Dim mManuales As CLS_COLLECTION_CONCEPTOS

        Dim mLimiteInf As Double
        Dim mCuantaFija As Double
        Dim mExcedente As Double
        Dim mBase As Double
        Dim mPorIMPUESTO As Double
        Dim mImpuesto As Double
        Dim mSubsidio As Double
        Dim mISR_Neto As Double
        Dim mDias As Integer
        Dim mSueldo As Double
        Dim mImporte As Double
        Dim mImporteNeto As Double

        Dim moTablaImp30 As CLS_TABLAS_IMPUESTOS
        Dim moTablaSubs_ As CLS_TABLAS_IMPUESTOS
        Dim moTablaCredit As CLS_TABLAS_IMPUESTOS
        Dim mPagosPeriodo As Double

        Dim moTablaImp30F As CLS_TABLAS_IMPUESTOS
        Dim moTablaSubs_F As CLS_TABLAS_IMPUESTOS
        Dim moTablaCreditF As CLS_TABLAS_IMPUESTOS

        Dim mSeq As Integer

        Try
            mTrabajador_ = mTRABAJADOR
            mConceptos_ = mCONCEPTOS
            mPeriodo__ = mPERIODO
            mManuales = mANUALES

            'MULTIPLO
            mSeq = mPeriodo__.SecuenciasMes - mPeriodo__.SecuenciaActual + 1
            ' mSeq counts this payment and the ones after it; with 4 payments in the month and
            ' this being the 2nd, mSeq is 3. The clamp to 1 keeps the later divisions positive and
            ' nonzero.
            If mSeq <= 0 Then
                mSeq = 1
            End If
            ' A captured PGR1 Cap1 is taken as the whole monthly base, with neither the projection
            ' nor the accumulation added.
            If mConceptos_("PGR1").Capturado = True Then
                mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap1
                mImporteNeto = mConceptos_("PGR1").Total
            Else
                ' For example, 5,000 this payment × 3 remaining + 4,000 already paid = a projected
                ' monthly income of 19,000.
                mImporteNeto = ((mConceptos_("PGR1").Total) * mSeq) + mManuales("PGR1").AcumuladoMensual
            End If

            If mConceptos_("PGR1").Total > 0 Then

                moTablaImp30 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mImporteNeto)
                moTablaSubs_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mImporteNeto) '65 Años
                moTablaCredit = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mImporteNeto)

                ' A captured IMP1 bypasses the table, but it is still divided by mSeq further
                ' down.
                If mConceptos_("IMP1").Capturado = True Then
                    mConceptos_("IMP1").Total = mConceptos_("IMP1").Cap1
                Else
                    mLimiteInf = moTablaImp30.LimiteInferior
                    mCuantaFija = moTablaImp30.CuotaFija
                    mExcedente = moTablaImp30.Excedente / 100

                    mPorIMPUESTO = 0
                    mBase = 0

                    'Nuevo  calculo ISPT
                    mImporte = (((mImporteNeto - mLimiteInf) * mExcedente) + mCuantaFija)
                    ' The tax for the projected month minus the IMP1 already withheld this month
                    ' gives what remains to withhold.
                    mConceptos_("IMP1").Total = mImporte - mManuales("IMP1").AcumuladoMensual
                End If

                If mConceptos_("CRED").Capturado = True Then
                    mConceptos_("CRED").Total = mConceptos_("CRED").Cap1
                Else
                    mSubsidio = moTablaCredit.CuotaFija
                    ' The credit follows the same pattern: the bracket's fixed fee minus the
                    ' credit already applied this month.
                    mConceptos_("CRED").Total = mSubsidio - mManuales("CRED").AcumuladoMensual
                End If

                'Acomodo mas calculos
                mConceptos_("IMP1").Total = (mConceptos_("IMP1").Total) / mSeq
                mConceptos_("CRED").Total = (mConceptos_("CRED").Total) / mSeq

            Else
                mConceptos_("IMP1").Total = 0
                mConceptos_("CRED").Total = 0
                mConceptos_("SUBS").Total = 0
            End If

            ' As in the other routines, a net of exactly 0 writes neither 51 nor 51A.
            mISR_Neto = mConceptos_("IMP1").Total - mConceptos_("CRED").Total

            If mISR_Neto > 0 Then
                mConceptos_("51").Total = mISR_Neto
                mConceptos_("51A").Total = 0
            ElseIf mISR_Neto < 0 Then
                mConceptos_("51").Total = 0
                mConceptos_("51A").Total = mISR_Neto
            End If

            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3. If all three are zero,
            ' the computed total stays, but 51A is cleared either way.
            If mConceptos_("51").Capturado = True Then
                If mConceptos_("51").Cap1 <> 0 Then
                    mConceptos_("51").Total = mConceptos_("51").Cap1
                ElseIf mConceptos_("51").Cap2 <> 0 Then
                    mConceptos_("51").Total = mConceptos_("51").Cap2
                ElseIf mConceptos_("51").Cap3 <> 0 Then
                    mConceptos_("51").Total = mConceptos_("51").Cap3
                End If

                mConceptos_("51A").Total = 0
            End If

            ' This check runs after 51, so a captured 51A overrides a captured 51 and zeroes it.
            If mConceptos_("51A").Capturado = True Then
                If mConceptos_("51A").Cap1 <> 0 Then
                    mConceptos_("51A").Total = mConceptos_("51A").Cap1
                ElseIf mConceptos_("51A").Cap2 <> 0 Then
                    mConceptos_("51A").Total = mConceptos_("51A").Cap2
                ElseIf mConceptos_("51A").Cap3 <> 0 Then
                    mConceptos_("51A").Total = mConceptos_("51A").Cap3
                End If

                mConceptos_("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTrabajador_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Converts the period's PGR1 to a monthly base with a fixed 30.4166 factor over the DNOM plus
    ''' DPEND days. It computes the monthly tax, a factored subsidy (SUBS), its unfactored remainder
    ''' (SUBN) and the credit, then scales each back to the period's days. The net after SUBS and
    ''' CRED goes to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajador_ As CLS_TRABAJADORc

        Dim mLimiteInf As Double
        Dim mCuantaFija As Double
        Dim mExcedente As Double
        Dim mBase As Double
        Dim mPorIMPUESTO As Double
        Dim mImpuesto As Double
        Dim mSubsidio As Double
        Dim mSubsidioNeto As Double
        Dim mISR_Neto As Double
        Dim mISR_NetoNeto As Double
        Dim mDias As Integer
        Dim mSueldo As Double
        Dim mImporte As Double

        Dim moTablaImp30 As CLS_TABLAS_IMPUESTOS
        Dim moTablaSubs_ As CLS_TABLAS_IMPUESTOS
        Dim moTablaCredit As CLS_TABLAS_IMPUESTOS

        Dim mMultiplo As Double
        Dim mPagosPeriodo As Double
        Dim mSueldoReal As Double
        Dim mSumTotal As Double

        Try
            mTrabajador_ = mTRABAJADOR
            mConceptos_ = mCONCEPTOS

            mMultiplo = gPARAMS02.DiasProyecta
            'Multiplo 20 febrero

            mMultiplo = 30.4166

            ' These period days both project the pay to a month and scale the monthly results
            ' back. When they are 0, the Double divisions give Infinity or NaN rather than an
            ' error.
            mSumTotal = mConceptos_("DNOM").Total + mConceptos_("DPEND").Total

            ' For example, a PGR1 of 7,500 over 15 days gives 7,500 / 15 × 30.4166 ≈ 15,208.30.
            mSueldoReal = (mConceptos_("PGR1").Total / mSumTotal) * mMultiplo

            ' The Cap values are checked without looking at Capturado. The first nonzero one
            ' replaces PGR1 and is projected the same way.
            If mConceptos_("PGR1").Cap1 <> 0 Then
                mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap1
                mSueldoReal = (mConceptos_("PGR1").Total / mSumTotal) * mMultiplo
            ElseIf mConceptos_("PGR1").Cap2 <> 0 Then
                mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap2
                mSueldoReal = (mConceptos_("PGR1").Total / mSumTotal) * mMultiplo
            ElseIf mConceptos_("PGR1").Cap3 <> 0 Then
                mConceptos_("PGR1").Total = mConceptos_("PGR1").Cap3
                mSueldoReal = (mConceptos_("PGR1").Total / mSumTotal) * mMultiplo
            End If

            mSueldo = mConceptos_("PGR1").Total
            moTablaImp30 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoReal)
            moTablaSubs_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoReal) '65 Años
            moTablaCredit = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoReal)

            'Calculos de impuestos:
            mLimiteInf = moTablaImp30.LimiteInferior
            mCuantaFija = moTablaImp30.CuotaFija
            mExcedente = moTablaImp30.Excedente / 100

            mPorIMPUESTO = 0
            mBase = 0
            ' The monthly tax is scaled back to the period: for example, 2,040 / 30.4166 × 15 ≈
            ' 1,006.03.
            mImporte = ((mSueldoReal - mLimiteInf) * mExcedente + mCuantaFija) / mMultiplo * mSumTotal
            mConceptos_("IMP1").Total = mImporte
            ' A captured IMP1 takes the first nonzero Cap. If all three are zero, the computed tax
            ' stays.
            If mConceptos_("IMP1").Capturado Then
                If mConceptos_("IMP1").Cap1 <> 0 Then
                    mConceptos_("IMP1").Total = mConceptos_("IMP1").Cap1
                ElseIf mConceptos_("IMP1").Cap2 <> 0 Then
                    mConceptos_("IMP1").Total = mConceptos_("IMP1").Cap2
                ElseIf mConceptos_("IMP1").Cap3 <> 0 Then
                    mConceptos_("IMP1").Total = mConceptos_("IMP1").Cap3
                End If
            End If

            'Subsidio
            mLimiteInf = moTablaSubs_.LimiteInferior
            ' The subsidy uses table 114's lower limit, fixed fee and percentage. mExcedente still
            ' holds table 113's rate at this point, so both rates enter the formula.
            mCuantaFija = moTablaSubs_.CuotaFija
            mPorIMPUESTO = moTablaSubs_.Excedente / 100

            ' Subsidy = ((base − limit) × 113 rate × 114 percentage + fixed fee) × the global
            ' FactorSubcidio.
            Dim mSubConFactor As Double = (((mSueldoReal - mLimiteInf) * mExcedente) * mPorIMPUESTO + mCuantaFija) * gPARAMS02.FactorSubcidio
            'valores subsidio
            mConceptos_("SUBS").Total = mSubConFactor / mMultiplo * mSumTotal
            ' SUBN holds the part of the same subsidy amount that FactorSubcidio leaves out. It is
            ' scaled to the period days the same way as SUBS.
            mConceptos_("SUBN").Total = (((mSueldoReal - mLimiteInf) * mExcedente) * mPorIMPUESTO + mCuantaFija - mSubConFactor) / mMultiplo * mSumTotal

            'Credito
            mLimiteInf = moTablaCredit.LimiteInferior
            mCuantaFija = moTablaCredit.CuotaFija
            mExcedente = moTablaCredit.Excedente / 100

            ' The credit is table 115's fixed fee prorated to the period days. The Cap values
            ' below override it without checking Capturado.
            mConceptos_("CRED").Total = (mCuantaFija) / mMultiplo * mSumTotal
            If mConceptos_("CRED").Cap1 <> 0 Then
                mConceptos_("CRED").Total = mConceptos_("CRED").Cap1
            ElseIf mConceptos_("CRED").Cap2 <> 0 Then
                mConceptos_("CRED").Total = mConceptos_("CRED").Cap2
            ElseIf mConceptos_("CRED").Cap3 <> 0 Then
                mConceptos_("CRED").Total = mConceptos_("CRED").Cap3
            End If

            ' Unlike the other routines, a net of 0 takes the Else branch, so both 51 and 51A are
            ' always written here.
            mISR_Neto = mConceptos_("IMP1").Total - (mConceptos_("SUBS").Total + mConceptos_("CRED").Total)

            If mISR_Neto > 0 Then
                mConceptos_("51").Total = mISR_Neto
                mConceptos_("51A").Total = 0
            Else
                mConceptos_("51").Total = 0
                mConceptos_("51A").Total = mISR_Neto
            End If

            ' A captured 51 takes the first nonzero Cap, but 51A is not cleared.
            If mConceptos_("51").Capturado Then
                If mConceptos_("51").Cap1 <> 0 Then
                    mConceptos_("51").Total = mConceptos_("51").Cap1
                ElseIf mConceptos_("51").Cap2 <> 0 Then
                    mConceptos_("51").Total = mConceptos_("51").Cap2
                ElseIf mConceptos_("51").Cap3 <> 0 Then
                    mConceptos_("51").Total = mConceptos_("51").Cap3
                End If
            End If

            ' The 51A Cap values override it whether or not it is marked captured, and 51 is left
            ' as it is.
            If mConceptos_("51A").Cap1 <> 0 Then
                mConceptos_("51A").Total = mConceptos_("51A").Cap1
            ElseIf mConceptos_("51A").Cap2 <> 0 Then
                mConceptos_("51A").Total = mConceptos_("51A").Cap2
            ElseIf mConceptos_("51A").Cap3 <> 0 Then
                mConceptos_("51A").Total = mConceptos_("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTrabajador_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51B from concepts 30 (net of EX30), 21 (net of EX21) and 29 whose Reglamento is 86.
    ''' Each amount is spread over a 30-day month as amount / 365 × 30, and the extra tax on salary
    ''' plus share is divided by the share. The resulting effective rate is applied to the whole
    ''' amount. For example, 12,000 − 2,000 exempt = 10,000 gives a share of about 821.92.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mColectionConcepts As CLS_COLLECTION_CONCEPTOS
        Dim mSUBSIDIO30 As Double
        Dim mISPT30 As Double
        Dim mExento30 As Double
        Dim mCalculo30 As Double
        Dim mSUBSIDIO21 As Double
        Dim mISPT21 As Double
        Dim mExento21 As Double
        Dim mCalculo21 As Double
        Dim mSUBSIDIO29 As Double
        Dim mISPT29 As Double
        Dim mExento29 As Double
        Dim mCalculo29 As Double
        Dim mDias As Integer
        Dim mSueldoMen As Double
        Dim mSUELDO As Double
        Dim mISPTDOS30 As Double
        Dim mISPTDOS21 As Double
        Dim mISPTDOS29 As Double
        Dim mISPTENTRE30 As Double
        Dim mISPTENTRE21 As Double
        Dim mISPTENTRE29 As Double
        Dim moTablaImp30 As New CLS_IMPUESTOS
        Dim moTablaImp30Ext As New CLS_IMPUESTOS
        Dim moTablaImp30Tot As New CLS_IMPUESTOS

        Try

            mColectionConcepts = mCONCEPTOS 'Segmentar aguinaldo
            'Verificaciones  de calculos
            mDias = 30 'aguinaldo con 30
            ' The fixed 30 days serve both the monthly salary and the 365-day spread.
            mSueldoMen = (mTRABAJADOR.SueldoDiario * mDias)
            'Verificaciones  de calculos
            'agregando el valor
            moTablaImp30.CalculoReglamento113SinSubsEmp_(mSueldoMen)

            'Aguinaldo
            If mColectionConcepts.Item("30").Reglamento = 86 Then
                ' When 51B is captured, its Cap1 stands in for the concept-30 portion, and the
                ' final total below also takes Cap1.
                If mColectionConcepts.Item("51B").Capturado = True Then
                    mISPTENTRE30 = mColectionConcepts.Item("51B").Cap1
                Else
                    mCalculo30 = mColectionConcepts.Item("30").Total - _
                                     mColectionConcepts.Item("EX30").Total
                    mExento30 = mCalculo30 / 365 * mDias
                    mSUELDO = mSueldoMen + mExento30
                    ' Concept 30 uses its own CLS_IMPUESTOS instance, while 21 and 29 share
                    ' moTablaImp30Tot. All of them compare against the plain-salary ISPT from
                    ' moTablaImp30.
                    moTablaImp30Ext.CalculoReglamento113SinSubsEmp_(mSUELDO)
                    mISPTDOS30 = moTablaImp30Ext.ISPT - moTablaImp30.ISPT
                    If mExento30 <> 0 Then
                        mSUBSIDIO30 = mISPTDOS30 / mExento30
                        mISPTENTRE30 = mCalculo30 * mSUBSIDIO30
                    Else
                        mISPTENTRE30 = 0
                    End If
                    ' The concept-30 portion is dropped whenever 890Z or 590Z is captured and
                    ' either one has a nonzero Cap1.
                    If (mColectionConcepts.Item("890Z").Capturado Or _
                        mColectionConcepts.Item("590Z").Capturado) And _
                       (mColectionConcepts.Item("890Z").Cap1 <> 0 Or _
                        mColectionConcepts.Item("590Z").Cap1 <> 0) Then
                        mISPTENTRE30 = 0
                    End If
                End If
            Else
                mISPTENTRE30 = 0
            End If

            If mColectionConcepts.Item("21").Reglamento = 86 Then
                mCalculo21 = mColectionConcepts.Item("21").Total - _
                                         mColectionConcepts.Item("EX21").Total
                mExento21 = mCalculo21 / 365 * mDias
                mSUELDO = mSueldoMen + mExento21
                moTablaImp30Tot.CalculoReglamento113SinSubsEmp_(mSUELDO)
                mISPTDOS21 = moTablaImp30Tot.ISPT - moTablaImp30.ISPT
                If mExento21 <> 0 Then
                    mSUBSIDIO21 = mISPTDOS21 / mExento21
                    mISPTENTRE21 = mCalculo21 * mSUBSIDIO21
                Else
                    mISPTENTRE21 = 0
                End If
            Else
                mISPTENTRE21 = 0
            End If

            ' Concept 29 has no exempt counterpart, so its full total is spread.
            If mColectionConcepts.Item("29").Reglamento = 86 Then
                mCalculo29 = mColectionConcepts.Item("29").Total
                mExento29 = mCalculo29 / 365 * mDias
                mSUELDO = mSueldoMen + mExento29
                moTablaImp30Tot.CalculoReglamento113SinSubsEmp_(mSUELDO)
                mISPTDOS29 = moTablaImp30Tot.ISPT - moTablaImp30.ISPT
                If mExento29 <> 0 Then
                    mSUBSIDIO29 = mISPTDOS29 / mExento29
                    mISPTENTRE29 = mCalculo29 * mSUBSIDIO29
                Else
                    mISPTENTRE29 = 0
                End If
            Else
                mISPTENTRE29 = 0
            End If

            If mColectionConcepts.Item("51B").Capturado = True Then
                mColectionConcepts.Item("51B").Total = mColectionConcepts.Item("51B").Cap1
            Else
                ' The three portions are added, and a negative sum is clamped to 0.
                mColectionConcepts.Item("51B").Total = (mISPTENTRE30 + mISPTENTRE21 + mISPTENTRE29)

                If mColectionConcepts.Item("51B").Total < 0 Then
                    mColectionConcepts.Item("51B").Total = 0
                End If
            End If

            'BZ NO TIENEN SUELDO
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' In special periods that are not IsEspecial2, 51, 51A, IMP1 and CRED are cleared,
                ' whatever happened to 51B above.
                mColectionConcepts.Item("51A").Total = 0
                mColectionConcepts.Item("51").Total = 0
                mColectionConcepts.Item("IMP1").Total = 0
                mColectionConcepts.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C either from the first nonzero captured Cap or, without capture, by applying the
    ''' worker's monthly effective tax rate to PGR3. The rate is the ISPT of daily salary × days in
    ''' the period's month, divided by that salary. A captured 51C with all Caps zero is set to 0.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mDias As Integer
        Dim mSueldoMen As Double
        Dim mISPTENTRE30 As Double = 0
        Dim moTablaImp30 As New CLS_IMPUESTOS
        Dim mPgr3 As Double

        Try

            Dim mC51C As CLS_CONCEPTO
            mC51C = mCONCEPTOS.Item("51C")
            With mC51C
                If mC51C.Capturado Then
                    If mC51C.Cap1 <> 0 Then
                        mC51C.Total = mC51C.Cap1
                    ElseIf mC51C.Cap2 <> 0 Then
                        mC51C.Total = mC51C.Cap2
                    ElseIf mC51C.Cap3 <> 0 Then
                        mC51C.Total = mC51C.Cap3
                    Else
                        mC51C.Total = 0
                    End If

                Else
                    'Verificaciones  de calculos
                    mDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Unlike the 51B routines, this uses the calendar day count of the period's
                    ' starting month.
                    mSueldoMen = (mTRABAJADOR.SueldoDiario * mDias)
                    'Verificaciones  de calculos
                    'agregando el valor
                    moTablaImp30.CalculoReglamento113_(mSueldoMen)

                    ' For example, a daily salary of 500 in a 31-day month gives 15,500. An ISPT
                    ' of 2,000 gives a rate of about 0.129, so a PGR3 of 3,000 yields about
                    ' 387.10.
                    mISPTENTRE30 = (moTablaImp30.ISPT / mSueldoMen)
                    mPgr3 = mCONCEPTOS.Item("PGR3").Total * mISPTENTRE30

                    mC51C.Total = mPgr3

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns a captured 51D Cap1 into one of two concepts. A negative value goes to 890Z as a
    ''' positive amount, and a positive value goes to 590Z. Cap2 and Cap3 are ignored.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mC51D As CLS_CONCEPTO

            mC51D = mCONCEPTOS.Item("51D")

            With mC51D

                If mC51D.Capturado Then
                    If mC51D.Cap1 <> 0 Then
                        If mC51D.Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = mC51D.Cap1 * -1
                        ElseIf mC51D.Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = mC51D.Cap1
                        End If
                    End If

                    ' 51D is fully reset and marked uncaptured, so the capture is used once. A
                    ' later run finds nothing to route and leaves 890Z and 590Z as they are.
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
    ''' 51B takes the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado. When all are
    ''' zero, its existing total is kept.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mColectionConcepts As CLS_COLLECTION_CONCEPTOS
            'Segmentar aguinaldo
            mColectionConcepts = mCONCEPTOS

            If mColectionConcepts.Item("51B").Cap1 <> 0 Then
                mColectionConcepts.Item("51B").Total = mColectionConcepts.Item("51B").Cap1
            ElseIf mColectionConcepts.Item("51B").Cap2 <> 0 Then
                mColectionConcepts.Item("51B").Total = mColectionConcepts.Item("51B").Cap2
            ElseIf mColectionConcepts.Item("51B").Cap3 <> 0 Then
                mColectionConcepts.Item("51B").Total = mColectionConcepts.Item("51B").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1 or 0. Otherwise 51C is paid down from its balance records: each
    ''' matching record adds its discount when the balance covers it, or the remaining balance when
    ''' it does not. The 51C Saldo is set to what is left.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mColectionConcepts As CLS_COLLECTION_CONCEPTOS
        Dim mSALDO As CLS_SALDOS
        Dim mNeto As Double = 0

        Try

            mColectionConcepts = mCONCEPTOS

            If mColectionConcepts("51C").Capturado Then
                If mColectionConcepts("51C").Cap1 <> 0 Then
                    mColectionConcepts("51C").Total = mColectionConcepts("51C").Cap1
                Else
                    mColectionConcepts("51C").Total = 0
                End If

            Else

                ' Without a balance collection, the 51C total is left untouched.
                If Not mSALDOS Is Nothing Then

                    For Each mSALDO In mSALDOS

                        If mSALDO.ClaveConcepto = "51C" Then

                            ' For example, balance 1,000 and discount 300 add 300 and leave a
                            ' Saldo of 700. Balance 200 and discount 300 give −100, which adds 200
                            ' and leaves 0.
                            mNeto = mSALDO.Saldo - mSALDO.Descuento
                            ' The total is added to its current value, so several matching records
                            ' add up. Saldo is overwritten, so only the last matching record's
                            ' remainder is kept.
                            mColectionConcepts("51C").Total += IIf(mNeto > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mColectionConcepts("51C").Saldo = IIf(mNeto > 0, mNeto, 0)

                        End If

                    Next

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

End Class
