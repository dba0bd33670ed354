' Fills the tax-deduction concepts of a worker's payroll. Each method reads and writes entries in
' the concept collection, keyed by codes such as PGR1, IMP1, SUBS, CRED and 51 through 51J, and in
' most of them a non-zero captured value (Cap1, then Cap2, then Cap3) replaces the computed Total.
' d_51_ISPT_SA_ projects the period's taxable amount to a monthly base, reads three tax-table
' rows, and puts the net tax in 51 or 51A according to its sign. The rule-86 and rule-79 methods
' derive an effective tax rate by comparing table results for a monthly salary base with and
' without added amounts. The remaining methods mostly copy captures and reset Exento and Gravado.
' The methods share state only through the collection passed in, so call order matters: 51F reads
' 51J, 51G and 51J read 01A, and every method catches any exception and shows its message in a
' message box instead of passing it on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GENERIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

#Region "Formulas"


#Region "MEGA PROYECTA"

    ''' <summary>
    ''' Works on a monthly scale and converts each result back to the period by dividing by 30.4166
    ''' and multiplying by the days paid (DNOM + DPEND). The employee tax goes to IMP1, the subsidy
    ''' to SUBS, the rest of the second-table amount to SUBN, and the employment credit to CRED. The
    ''' net of these decides between 51 and 51A. An exception part-way leaves the concepts written
    ''' before it in place.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch block can put the worker's Clave in its message.
        Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim mC = mCONCEPTOS
            Dim mDiasPeriodoAdicional As Double
            Dim mTOTALNOMINA As Double
            Dim mBaseGravable_DiasPAGO As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mLimiteInferiorEMPLEADO As Double
            Dim mLimiteInferiorEMPLEADORESTA As Double
            Dim mCuotaFijaEMPLEADORESTA As Double
            Dim mFactorEMPLEADORESTA As Double
            Dim mISRDEMPLEADO As Double
            Dim mCREDITOAEMPLEO As Double
            Dim mISPT As Double
            Dim mSubsidioMensualEMPLEADO As Double

            mDiasPeriodoAdicional = gPARAMS02.DiasProyecta
            ' This assignment replaces the DiasProyecta value just read, so every projection and
            ' back-conversion below uses 30.4166.
            mDiasPeriodoAdicional = 30.4166

            ' Days paid in the period. They divide the base when projecting and multiply monthly
            ' results when converting back, which is why a zero count is handled separately below.
            mTOTALNOMINA = mC("DNOM").Total + mC("DPEND").Total

            ' Projects the period's taxable PGR1 to a monthly base: divide by days paid (DNOM +
            ' DPEND), then multiply by 30.4166. Example: 5000 over 15 days gives 5000 / 15 *
            ' 30.4166 ≈ 10138.87. If DNOM + DPEND is zero, the base is set to zero before the
            ' table lookups.
            mBaseGravable_DiasPAGO = mC("PGR1").Total / mTOTALNOMINA * mDiasPeriodoAdicional

            ' A captured PGR1 replaces the computed total, with the first non-zero of Cap1, Cap2,
            ' Cap3 winning, and the monthly base is recomputed from it. The override is written
            ' back into PGR1, so later formulas see the captured figure. No Capturado check is
            ' made here.
            If mC("PGR1").Cap1 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap1
                mBaseGravable_DiasPAGO = mC("PGR1").Total / mTOTALNOMINA * mDiasPeriodoAdicional

            ElseIf mC("PGR1").Cap2 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap2
                mBaseGravable_DiasPAGO = mC("PGR1").Total / mTOTALNOMINA * mDiasPeriodoAdicional

            ElseIf mC("PGR1").Cap3 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap3
                mBaseGravable_DiasPAGO = mC("PGR1").Total / mTOTALNOMINA * mDiasPeriodoAdicional

            End If

            ' Double division by zero days gives Infinity or NaN rather than an exception. This
            ' check runs after every division above and resets the base to zero before it reaches
            ' the table lookups.
            If mTOTALNOMINA = 0 Then
                mBaseGravable_DiasPAGO = 0
            End If

            Dim mTablaEMPLEADO As CLS_TABLAS_IMPUESTOS
            Dim mTablaEMPLEADORESTA As CLS_TABLAS_IMPUESTOS
            Dim mTablaSUBSIDIO_AL_EMPLEO As CLS_TABLAS_IMPUESTOS

            ' All three rows are chosen by the same monthly base. Each row supplies
            ' LimiteInferior, CuotaFija and an Excedente percentage, which is divided by 100
            ' before use.
            mTablaEMPLEADO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravable_DiasPAGO)
            mTablaEMPLEADORESTA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravable_DiasPAGO)
            mTablaSUBSIDIO_AL_EMPLEO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravable_DiasPAGO)

            mLimiteInferiorEMPLEADO = mTablaEMPLEADO.LimiteInferior
            mCuotaFija = mTablaEMPLEADO.CuotaFija
            mExcedente = mTablaEMPLEADO.Excedente / 100
            ' Marginal tax on the monthly base: the excess over the lower limit times the rate,
            ' plus the fixed fee. Example: base 10138.87, limit 10000, rate 20% and fee 1000 give
            ' 138.87 × 0.20 + 1000 = 1027.77.
            mISRDEMPLEADO = (mBaseGravable_DiasPAGO - mLimiteInferiorEMPLEADO) * mExcedente + mCuotaFija

            ' Back to the period: 1027.77 / 30.4166 × 15 days ≈ 506.85.
            mC("IMP1").Total = (mISRDEMPLEADO / mDiasPeriodoAdicional) * mTOTALNOMINA

            ' IMP1 captures override only when the concept is flagged Capturado, using the same
            ' Cap1, Cap2, Cap3 priority.
            If mC("IMP1").Capturado Then
                If mC("IMP1").Cap1 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap1

                ElseIf mC("IMP1").Cap2 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap2
                ElseIf mC("IMP1").Cap3 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap3

                End If

            End If

            mLimiteInferiorEMPLEADORESTA = mTablaEMPLEADORESTA.LimiteInferior
            mCuotaFijaEMPLEADORESTA = mTablaEMPLEADORESTA.CuotaFija
            mFactorEMPLEADORESTA = mTablaEMPLEADORESTA.Excedente / 100
            ' The monthly subsidy takes the excess over the second row's lower limit and
            ' multiplies it by the employee rate mExcedente and by this row's factor. It then adds
            ' this row's fee and scales the whole by gPARAMS02.FactorSubcidio.
            mSubsidioMensualEMPLEADO = (((mBaseGravable_DiasPAGO - mLimiteInferiorEMPLEADORESTA) * mExcedente * mFactorEMPLEADORESTA) + mCuotaFijaEMPLEADORESTA) * gPARAMS02.FactorSubcidio

            mC("SUBS").Total = (mSubsidioMensualEMPLEADO / mDiasPeriodoAdicional) * mTOTALNOMINA
            ' SUBN gets the part of the same second-table amount that FactorSubcidio leaves out,
            ' converted to the period. It does not enter the net tax below.
            mC("SUBN").Total = ((((mBaseGravable_DiasPAGO - mLimiteInferiorEMPLEADORESTA) * mExcedente * mFactorEMPLEADORESTA) + mCuotaFijaEMPLEADORESTA) - mSubsidioMensualEMPLEADO) / mDiasPeriodoAdicional * mTOTALNOMINA

            ' The credit is only the third row's fixed fee, with no excess component, converted to
            ' the period.
            mCREDITOAEMPLEO = mTablaSUBSIDIO_AL_EMPLEO.CuotaFija
            mC("CRED").Total = (mCREDITOAEMPLEO / mDiasPeriodoAdicional) * mTOTALNOMINA

            ' CRED overrides apply without checking Capturado; any non-zero Cap1, Cap2 or Cap3
            ' wins, in that order.
            If mC("CRED").Cap1 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap1
            ElseIf mC("CRED").Cap2 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap2
            ElseIf mC("CRED").Cap3 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap3
            End If

            ' The net uses the totals after overrides, so a captured IMP1 or CRED changes the
            ' split below.
            mISPT = mC("IMP1").Total - (mC("SUBS").Total + mC("CRED").Total)


            ' A positive net goes to 51 and clears 51A. A zero or negative net goes to 51A as a
            ' negative amount and clears 51. Example: IMP1 506.85, SUBS 100 and CRED 200 give
            ' 206.85 in 51 and 0 in 51A.
            If mISPT > 0 Then
                mC("51").Total = mISPT
                mC("51A").Total = 0
            Else
                mC("51").Total = 0
                mC("51A").Total = mISPT
            End If

            ' Captures are applied after the split. A captured 51 can therefore sit beside a
            ' computed non-zero 51A, and 51A overrides need no Capturado flag.
            If mC("51").Capturado Then
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3

                End If
            End If

            If mC("51A").Cap1 <> 0 Then
                mC("51A").Total = mC("51A").Cap1
            ElseIf mC("51A").Cap2 <> 0 Then
                mC("51A").Total = mC("51A").Cap2
            ElseIf mC("51A").Cap3 <> 0 Then
                mC("51A").Total = mC("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISR"

    ''' <summary>
    ''' Computes extra tax for concepts 30, 21 and 29 when their Reglamento is 86, and stores the
    ''' sum in 51B. For each concept, the annual taxable amount is prorated to 30 days and added to
    ''' a 30-day salary base. The tax increase divided by that prorated amount gives an effective
    ''' rate, which is applied to the full annual amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Three separate calculators. The first holds the tax on the bare salary base. The others
        ' hold the tax on salary plus a prorated amount; the last one is used for both concept 21
        ' and concept 29.
        Dim mT117_DatosProcesar_CAUSADO_PAGO_MES As New CLS_IMPUESTOS

        Dim mT117_TablaMasSumas As New CLS_IMPUESTOS

        Dim mT117_TablaMenosSumas As New CLS_IMPUESTOS

        Try
            Dim mC = mCONCEPTOS
            Dim mISPT_Reg_86_ISPT_Ventas_Activo_Fijo_Exentos As Double = 0
            Dim mISPT_Reg_86_ISPT_Adicional_Art_155 As Double = 0
            Dim mISPT_Reg_86_ISPT_Adicional_21 As Double = 0
            Dim mBaseGravable_CAUSADO_PAGO_MES As Double
            Dim mFactorDIFERENCIA_30 As Double
            Dim mFactorDIFERENCIA_21 As Double
            Dim mFactorDIFERENCIA_29 As Double
            Dim mDiasMes As Integer

            mDiasMes = 30

            ' Thirty times the daily salary. Its tax is the reference that every comparison below
            ' subtracts.
            mBaseGravable_CAUSADO_PAGO_MES = mTRABAJADOR.SueldoDiario * mDiasMes
            mT117_DatosProcesar_CAUSADO_PAGO_MES.CalculoReglamento113SinSubsEmp_(mBaseGravable_CAUSADO_PAGO_MES)

            If mC("30").Reglamento = 86 Then

                ' A captured 51B skips the concept-30 calculation and takes Cap1 directly.
                If mC("51B").Capturado Then
                    mISPT_Reg_86_ISPT_Adicional_Art_155 = mC("51B").Cap1
                Else

                    Dim mSuma30MenosDescuentoEx30_DIFERENCIA As Double
                    Dim mDIFERENCIA_30 As Double
                    Dim mBaseGravable_DIFERENCIA_30 As Double
                    Dim mISPT_DATOS_COMPARATIVOS_30 As Double

                    ' Taxable part of concept 30: its total minus the exempt EX30.
                    mSuma30MenosDescuentoEx30_DIFERENCIA = mC("30").Total - mC("EX30").Total

                    ' Example: 36500 taxable gives 36500 / 365 × 30 = 3000 added to the monthly
                    ' base. If the table tax rises by 600, the rate is 600 / 3000 = 0.20, and the
                    ' extra tax is 36500 × 0.20 = 7300.
                    mDIFERENCIA_30 = mSuma30MenosDescuentoEx30_DIFERENCIA / 365 * mDiasMes
                    mBaseGravable_DIFERENCIA_30 = mBaseGravable_CAUSADO_PAGO_MES + mDIFERENCIA_30

                    mT117_TablaMasSumas.CalculoReglamento113SinSubsEmp_(mBaseGravable_DIFERENCIA_30)
                    mISPT_DATOS_COMPARATIVOS_30 = mT117_TablaMasSumas.ISPT - mT117_DatosProcesar_CAUSADO_PAGO_MES.ISPT


                    ' A zero prorated amount means nothing is taxable, and this branch avoids
                    ' dividing by it.
                    If mDIFERENCIA_30 <> 0 Then

                        mFactorDIFERENCIA_30 = mISPT_DATOS_COMPARATIVOS_30 / mDIFERENCIA_30
                        mISPT_Reg_86_ISPT_Adicional_Art_155 = mSuma30MenosDescuentoEx30_DIFERENCIA * mFactorDIFERENCIA_30
                    Else
                        mISPT_Reg_86_ISPT_Adicional_Art_155 = 0
                    End If

                    'Art155   Regla 3.- No se paga ISPT por el Art155 cuando las percepciones están afectas a sueldos
                    If (mC("890Z").Capturado Or mC("590Z").Capturado) And ((mC("890Z").Cap1 <> 0) Or (mC("590Z").Cap1 <> 0)) Then
                        mISPT_Reg_86_ISPT_Adicional_Art_155 = 0
                    End If

                End If
            Else
                mISPT_Reg_86_ISPT_Adicional_Art_155 = 0

            End If

            ' Same method as concept 30, applied to concept 21 minus EX21. There is no capture
            ' shortcut and no 890Z/590Z exclusion.
            If mC("21").Reglamento = 86 Then
                Dim mSuma21MenosDescuentoEx21_DIFERENCIA As Double
                Dim mDIFERENCIA_21 As Double
                Dim mBaseGravable_DIFERENCIA_21 As Double
                Dim mISPT_DATOS_COMPARATIVOS_21 As Double

                mSuma21MenosDescuentoEx21_DIFERENCIA = mC("21").Total - mC("EX21").Total

                mDIFERENCIA_21 = mSuma21MenosDescuentoEx21_DIFERENCIA / 365 * mDiasMes
                mBaseGravable_DIFERENCIA_21 = mBaseGravable_CAUSADO_PAGO_MES + mDIFERENCIA_21

                mT117_TablaMenosSumas.CalculoReglamento113SinSubsEmp_(mBaseGravable_DIFERENCIA_21)
                mISPT_DATOS_COMPARATIVOS_21 = mT117_TablaMenosSumas.ISPT - mT117_DatosProcesar_CAUSADO_PAGO_MES.ISPT

                If mDIFERENCIA_21 <> 0 Then

                    mFactorDIFERENCIA_21 = mISPT_DATOS_COMPARATIVOS_21 / mDIFERENCIA_21
                    mISPT_Reg_86_ISPT_Adicional_21 = mSuma21MenosDescuentoEx21_DIFERENCIA * mFactorDIFERENCIA_21
                Else
                    mISPT_Reg_86_ISPT_Adicional_21 = 0
                End If

            Else
                mISPT_Reg_86_ISPT_Adicional_21 = 0

            End If


            If mC("29").Reglamento = 86 Then

                Dim mSuma29MenosDescuentoEx29_DIFERENCIA As Double
                Dim mDIFERENCIA_29 As Double
                Dim mBaseGravable_DIFERENCIA_29 As Double
                Dim mISPT_DATOS_COMPARATIVOS_29 As Double

                ' Concept 29 has no exempt counterpart, so its whole total is prorated.
                mSuma29MenosDescuentoEx29_DIFERENCIA = mC("29").Total

                mDIFERENCIA_29 = mSuma29MenosDescuentoEx29_DIFERENCIA / 365 * mDiasMes
                mBaseGravable_DIFERENCIA_29 = mBaseGravable_CAUSADO_PAGO_MES + mDIFERENCIA_29

                ' Reuses the calculator from concept 21. The concept-21 result is already stored
                ' in its own variable, so only the ISPT read just after this call matters here.
                mT117_TablaMenosSumas.CalculoReglamento113SinSubsEmp_(mBaseGravable_DIFERENCIA_29)
                mISPT_DATOS_COMPARATIVOS_29 = mT117_TablaMenosSumas.ISPT - mT117_DatosProcesar_CAUSADO_PAGO_MES.ISPT

                If mDIFERENCIA_29 <> 0 Then

                    mFactorDIFERENCIA_29 = mISPT_DATOS_COMPARATIVOS_29 / mDIFERENCIA_29
                    mISPT_Reg_86_ISPT_Ventas_Activo_Fijo_Exentos = mSuma29MenosDescuentoEx29_DIFERENCIA * mFactorDIFERENCIA_29
                Else
                    mISPT_Reg_86_ISPT_Ventas_Activo_Fijo_Exentos = 0
                End If

            Else
                mISPT_Reg_86_ISPT_Ventas_Activo_Fijo_Exentos = 0


            End If


            ' A captured 51B keeps Cap1. Otherwise the three extra taxes are summed, and a
            ' negative sum is floored at zero.
            If mC("51B").Capturado Then
                mC("51B").Total = mC("51B").Cap1
            Else
                mC("51B").Total = 0
                mC("51B").Total = mISPT_Reg_86_ISPT_Adicional_Art_155 + mISPT_Reg_86_ISPT_Adicional_21 + mISPT_Reg_86_ISPT_Ventas_Activo_Fijo_Exentos
                If mC("51B").Total < 0 Then
                    mC("51B").Total = 0
                End If
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, this clears any values already
            ' written to 51, 51A, IMP1 and CRED. That leaves 51B as the tax computed for the
            ' period.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                mC("51A").Total = 0
                mC("51").Total = 0
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes rule-79 tax for concept 51C. An effective rate comes from the table tax on the
    ''' daily salary over the actual days of the starting month, and that rate is applied to PGR3. A
    ''' flagged capture takes priority, and gives 0 when all three captures are zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mISPT_UMI_DIARIO As Double = 0
        Dim mISPT_INGRESO_DIARIO As New CLS_IMPUESTOS
        Try

            Dim mC As CLS_CONCEPTO
            Dim mBaseGravable_UMI As Double
            Dim mISPT_UMI As Double

            mC = mCONCEPTOS("51C")

            If mC.Capturado Then
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If

            Else

                Dim mDIAS_PERIODO_MENSUAL As Integer
                Dim mINGRESO_DIARIO As Double

                ' Days in the month where the period starts, for example 28 for a February start,
                ' so the base varies by month.
                mDIAS_PERIODO_MENSUAL = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mINGRESO_DIARIO = mTRABAJADOR.SueldoDiario * mDIAS_PERIODO_MENSUAL

                mISPT_INGRESO_DIARIO.CalculoReglamento113SinSubsEmp_(mINGRESO_DIARIO)
                ' When SueldoDiario is zero, the rate stays at zero.
                If mINGRESO_DIARIO <> 0 Then
                    ' Effective rate is monthly tax over monthly income. Example: income 15000
                    ' with tax 1500 gives 0.10, so a PGR3 of 8000 yields 800 in 51C.
                    mISPT_UMI_DIARIO = mISPT_INGRESO_DIARIO.ISPT / mINGRESO_DIARIO
                End If

                mBaseGravable_UMI = mCONCEPTOS("PGR3").Total
                mISPT_UMI = mBaseGravable_UMI * mISPT_UMI_DIARIO

                ' A negative result is moved to concept 800 as a positive amount and 51C is
                ' zeroed. A non-negative result leaves 800 untouched.
                If mISPT_UMI < 0 Then
                    mCONCEPTOS("800").Total = mISPT_UMI * -1
                    mC.Total = 0
                Else
                    mC.Total = mISPT_UMI
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


#Region "Conceptos Especificos"

    ''' <summary>
    ''' Routes a captured 51D annual adjustment by sign: a negative Cap1 becomes a positive 890Z
    ''' total, and a positive one becomes the 590Z total. The captured 51D is then fully cleared,
    ''' including the Capturado flag, so d_51D_ISR_AJUSTE_ANUAL_ and other checks of 51D see it as
    ''' not captured. A zero Cap1 is cleared without writing either target.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_CONCEPTO
            mC = mCONCEPTOS("51D")
            If mC.Capturado Then
                If mC.Cap1 <> 0 Then
                    If mC.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mC.Cap1 * -1
                    ElseIf mC.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mC.Cap1
                    End If


                End If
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
    ''' Copies the first non-zero of Cap1, Cap2, Cap3 into 51B regardless of Capturado. When all are
    ''' zero, the existing Total stays, such as one set by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'AJUSTE_ISPT_
        Try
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

    ''' <summary>
    ''' When captured, only Cap1 counts, and zero gives 0. Otherwise 51C is drawn from balance
    ''' records keyed 51C: each record adds its Descuento, or just the remaining Saldo if the
    ''' balance can't cover it. Example: Saldo 500 and Descuento 200 add 200 and leave 300; Saldo
    ''' 150 and Descuento 200 add 150 and leave 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        .Item("51C").Total = 0
                    End If
                Else
                    Dim xS As CLS_SALDOS
                    Dim xRESTA As Double
                    ' With no balance collection, the existing 51C Total is left as it was.
                    If mSALDOS IsNot Nothing Then


                        For Each xS In mSALDOS
                            If xS.ClaveConcepto = "51C" Then
                                xRESTA = xS.Saldo - xS.Descuento
                                With mCONCEPTOS("51C")

                                    .Total += IIf(xRESTA > 0, xS.Descuento, xS.Saldo)
                                    ' With several 51C records, the Total accumulates across them
                                    ' but Saldo keeps only the last record's remainder.
                                    mCONCEPTOS("51C").Saldo = IIf(xRESTA > 0, xRESTA, 0)
                                End With
                            End If
                        Next


                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as d_51B_AJUSTE_ISPT_, applied to 51E, with no Capturado
    ''' check.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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

#End Region

    ''' <summary>
    ''' When 51B is captured, only Cap1 is used. Exento and Gravado are always reset to zero, so the
    ''' concept carries no taxable or exempt split.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C: a flagged capture sets Total from Cap1, and both splits are zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D. It runs on the Capturado flag, which d_51D_AjusteAnualIspt clears, so
    ''' the outcome depends on which of the two runs first.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51E: only a flagged Cap1 sets the Total, and both splits are zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

#Region "CUENTA HONORARIOS"

    ''' <summary>
    ''' Fee tax at 10% of concept 01A, recomputed on every call with no capture override. Example:
    ''' 01A of 10000 gives 1000 in 51G.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                Dim ISR_Honorarios As Double
                ISR_Honorarios = .Item("01A").Total * 0.1
                .Item("51G").Total = ISR_Honorarios

            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-reset pattern for 51H. Without a capture, its Total is left unchanged.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Same capture-and-reset pattern for 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

#Region "IVA "
    ''' <summary>
    ''' Without a capture, 51J is 16% of 01A stored as a negative amount. Example: 10000 gives
    ''' -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
    ''' Reads 51J, so it must run after d_51J_IVA_CAUSADO_HONORARIOS_. Without a capture, the
    ''' retention is two thirds of 51J with the sign flipped. Example: 51J of -1600 gives 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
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
