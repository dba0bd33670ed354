' Payroll deduction formulas for one worker and one period. Every method reads and writes concept
' entries, keyed by codes such as PGR1, IMP1, CRED, 51, 51A, 52 and 54, in the shared mCONCEPTOS
' collection, and most also read mANUALES for amounts already accumulated in the month. A captured
' value (Capturado with Cap1) generally overrides what a method computes. The 51 methods apply the
' bracket tables (lower limit, fixed fee, excess percentage) to a taxable base and split the net
' of IMP1 minus CRED into 51 when it is positive or 51A otherwise. d_51x_REGLAMENTO_86_ fills 51B
' and, in some special periods, clears 51, 51A, IMP1 and CRED, so that clearing only holds if it
' runs after the 51 method. Each method catches its own exceptions and shows them in a message box
' naming the formula, so a failure leaves whatever totals were already written.
Imports System.Math
Imports System.Data.OleDb
Imports ESPIRIT
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_ACCESO_DATOS
Imports LORVAVEX.ESPIRIT.MOD_CONTABILIDAD
Imports LORVAVEX.EXCEL
Imports ESPIRIT.ESPIRIT_BRIDGE

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO
    'Fórmulas de Reporteador SYTEFEN

#Region "FORMULAS MAYO 2007"
#Region "ISR "
    ''' <summary>
    ''' Tax for a regular period, projected to a full month. mDIASPROY counts this period's days
    ''' (DVIG+SEPD+DPEND+DVAC+DIASC−DAUS) and mTOTAL_DIASPROY the same days already accumulated this
    ''' month. Outside month end the base is scaled to DiasProyecta days, taxed, and the tax is
    ''' scaled back to this period's days. At month end the real monthly base is taxed and what was
    ''' already withheld is subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lstCat As CLS_TRABAJADORc
        Try
            lstCat = mTRABAJADOR
            With mCONCEPTOS
                Dim mLI, mCF, mPOR, mMARGEN, mRETENER As Double
                Dim mDIASPROY As Double
                '*************************************************************************************************
                'LOS PARAMETROS PARA PROYECTAR SON: PROYECTA SALDO FAVOR AL MES SIGUIENTE
                '*************************************************************************************************
                '30/07/2015
                '*************************************************************************************************

                Dim mDIASPROY_ProyectaIsr As Double = gPARAMS02.DiasProyecta()
                '================================================================
                'Obtiene los datos de Impuestos al Trabajo Personal
                '================================================================
                mDIASPROY = (.Item("DVIG").Total + .Item("SEPD").Total) + (.Item("DPEND").Total) + (.Item("DVAC").Total) + .Item("DIASC").Total
                ' Absent days shrink the projection. The month accumulation below uses the same
                ' formula, so both counts share one definition of a counted day.
                mDIASPROY -= .Item("DAUS").Total

                Dim mTOTAL_DIASPROY As Double

                mTOTAL_DIASPROY = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual) + (mANUALES.Item("DPEND").AcumuladoMensual) + (mANUALES.Item("DVAC").AcumuladoMensual) + mANUALES.Item("DIASC").AcumuladoMensual
                mTOTAL_DIASPROY -= mANUALES.Item("DAUS").AcumuladoMensual

                ' With no taxable PGR1 or PSGR the else branch zeroes IMP1, SUBS and CRED, so the
                ' net below is 0 and both 51 and 51A end at 0.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                    '*************************************************************************************************
                    'REGRESA PARA ANTES PARA QUE SE PROYECTE EL ISR A LO LARGO DE UN AÑO
                    'SE QUITA EL CAP ANUAL
                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the whole month's taxable amount, not
                        ' projected. It becomes 0 when this period has no counted days.
                        mRETENER = IIf(mDIASPROY > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        ' Projection example: accumulated 6000 plus current 4000 over 10+10 days
                        ' with DiasProyecta 30 gives 10000/20×30 = 15000 as the monthly base.
                        mRETENER = IIf(mDIASPROY > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (mDIASPROY + mTOTAL_DIASPROY) * mDIASPROY_ProyectaIsr, 0)
                    End If

                    ' A captured PGR1 replaces both the concept total and the base, so the
                    ' captured amount is taxed as given, with no projection.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mRETENER = .Item("PGR1").Total
                    End If

                    '*************************************************************************************************
                    Dim mTABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mRETENER)
                    ' Tables 113, 114 and 115 are all looked up with the same base; 113 gives the
                    ' tax bracket and 115 supplies the CRED fixed fee further down.
                    Dim mTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mRETENER)
                    Dim mTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mRETENER)

                    ' Bracket tax = (base − lower limit) × excess% + fixed fee. For example, base
                    ' 15000, lower limit 10000, 10% and fee 800 give 1300.
                    mLI = mTABLA113.LimiteInferior
                    mCF = mTABLA113.CuotaFija
                    mPOR = (mTABLA113.Excedente) / 100

                    '*****************************************************************************
                    'LINEAS INSERTADAS EN DICIEMBRE 2007
                    'Y PARA DESHABILITAR RECARGO CALIDAD 27 DE AGOSTO 2008
                    mMARGEN = ((mRETENER - mLI) * mPOR) + mCF
                    ' At month end, IMP1 already accumulated in the month is subtracted, so this
                    ' period carries only the remaining tax.
                    If mPERIODO.IsMesFin Then
                        mMARGEN -= mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ' Outside month end the monthly tax is brought back to this period's days,
                        ' for example 1300/30×10 ≈ 433.33.
                        mMARGEN = (mMARGEN / mDIASPROY_ProyectaIsr) * mDIASPROY
                    End If

                    .Item("IMP1").Total = mMARGEN
                    'Si se modificó este campo, se respeta el valor modificado
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If
                    '*****************************************************************************
                    'LINEAS INSERTADAS EL 20 DE MARZO 2008
                    .Item("SUBS").Total = 0
                    '*****************************************************************************
                    mMARGEN = mTABLA115.CuotaFija
                    ' At month end CRED is the table-115 fee less CRED already accumulated,
                    ' prorated by this period's days over mPERIODO.Dias; otherwise it is prorated
                    ' over DiasProyecta like IMP1.
                    If mPERIODO.IsMesFin Then
                        'QUE CAMBIOS DE BARRIDO EN 2008  Y 2011
                        mMARGEN -= mANUALES.Item("CRED").AcumuladoMensual
                        mMARGEN = (mMARGEN / mPERIODO.Dias) * mDIASPROY
                    Else
                        mMARGEN = (mMARGEN / mDIASPROY_ProyectaIsr) * mDIASPROY
                    End If

                    '5 septiembre 2008
                    .Item("CRED").Total = mMARGEN
                    'Si se modificó este campo, se respeta el valor modificado
                    If .Item("CRED").Capturado Then
                        ' A captured CRED also feeds the net below, overriding the table value.
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If
                '*********************************************************************************
                mMARGEN = .Item("IMP1").Total - .Item("CRED").Total

                ' A positive net goes to 51 and any other one to 51A with its sign kept, so an
                ' exact zero clears both.
                If mMARGEN > 0 Then
                    .Item("51").Total = mMARGEN
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mMARGEN
                End If

                ' Month-end correction, only when PERC is positive. The day count here leaves out
                ' DIASC and subtracts DINCAP by its absolute value, so a negative DINCAP still
                ' reduces the days.
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    Dim mDIAS_MES As Integer
                    ' Calendar days of the month containing the period's start date, used to
                    ' prorate CRED.
                    mDIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mDIAS_PROY As Double = 0
                    mDIAS_PROY += (.Item("DVIG").Total + .Item("SEPD").Total) + (.Item("DPEND").Total) + (.Item("DVAC").Total)
                    mDIAS_PROY -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                    mDIAS_PROY += (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual) + (mANUALES.Item("DPEND").AcumuladoMensual) + (mANUALES.Item("DVAC").AcumuladoMensual)
                    mDIAS_PROY -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                    ' A negative IMP1 with Aplica_Dev_ISR set is moved to 800 as a positive
                    ' amount. 51 is cleared and 51A becomes minus CRED prorated by days; for
                    ' example CRED 310 in a 31-day month with 20 counted days gives −200.
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then

                        .Item("800").Total = (.Item("IMP1").Total) * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / mDIAS_MES * mDIAS_PROY) * -1

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then

                        ' Without Aplica_Dev_ISR, a negative IMP1 clears the tax, the credit and
                        ' both net concepts.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                End If

                'En caso de que el representante del sindicato acceda a que se prevalezca una cantidad menor a cobrar, se le pedirá firmar un documento donde se libera de responsabilidad a la empresa por esperando que le hagan un cálculo conforme a la ley de ISR y en caso de que se requiera modificar a una cantidad inferior por lo que este CONCEPTO SE DEBE HACER CAPTURABLE.
                If .Item("51").Capturado Then
                    ' A captured 51 or 51A overrides every computed value above and zeroes the
                    ' other one. If both are captured, 51A is checked last, so 51A keeps its Cap1
                    ' and 51 ends at 0.
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & lstCat.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '///////////////////////////////////////////////////////////////////////////////
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lstCat As CLS_TRABAJADORc
        Try
            lstCat = mTRABAJADOR
            With mCONCEPTOS
                Dim mLI, mCF, mPOR, mMARGEN, mRETENER As Double
                Dim mDIASPROY As Integer

                'QUE CAMBIOS DE BARRIDO 2012
                mDIASPROY = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                If mDIASPROY <= 0 Then mDIASPROY = 1

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mRETENER = .Item("PGR1").Total
                Else
                    ' The base assumes every remaining sequence pays the current PGR1: 2000×3 plus
                    ' 4000 accumulated gives 10000 for the month.
                    mRETENER = (.Item("PGR1").Total * mDIASPROY) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                '20 diciembre 2010
                If .Item("PGR1").Total > 0 Then
                    Dim mTABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mRETENER)
                    Dim mTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mRETENER)
                    Dim mTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mRETENER)
                    '*****************************************************************************
                    'LINEAS INSERTADAS EN DICIEMBRE 2007
                    'Y PARA DESHABILITAR RECARGO CALIDAD 27 DE AGOSTO 2008
                    '2010 Ajuste Anual
                    If .Item("IMP1").Capturado Then
                        ' A captured IMP1 is taken as the month's remaining amount and is still
                        ' divided by mDIASPROY below.
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLI = mTABLA113.LimiteInferior
                        mCF = mTABLA113.CuotaFija
                        mPOR = (mTABLA113.Excedente) / 100 '03/Ene/2011

                        mMARGEN = ((mRETENER - mLI) * mPOR) + mCF
                        ' Monthly bracket tax less IMP1 already accumulated gives what is left to
                        ' withhold this month.
                        .Item("IMP1").Total = mMARGEN - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    '*****************************************************************************
                    '*****************************************************************************
                    '2010 Ajuste Anual
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Dim mCS_FAVOR As Double
                        mCS_FAVOR = mTABLA115.CuotaFija
                        ' The table-115 fixed fee less CRED already accumulated gives the credit
                        ' left for the month.
                        .Item("CRED").Total = mCS_FAVOR - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    '2010 Ajuste Anual
                    .Item("IMP1").Total = .Item("IMP1").Total / mDIASPROY
                    .Item("CRED").Total = .Item("CRED").Total / mDIASPROY
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If
                '********************************************************************

                mMARGEN = .Item("IMP1").Total - .Item("CRED").Total

                ' Same split as the regular method: a positive net goes to 51, otherwise the
                ' signed net goes to 51A, so an exact zero clears both.
                If mMARGEN > 0 Then
                    .Item("51").Total = mMARGEN
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mMARGEN
                End If

                'En caso de que el representante del sindicato acceda a que se prevalezca una cantidad menor a cobrar, se le pedirá firmar un documento donde se libera de responsabilidad a la empresa por esperando que le hagan un cálculo conforme a la ley de ISR y en caso de que se requiera modificar a una cantidad inferior por lo que este CONCEPTO SE DEBE HACER CAPTURABLE.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                ' As in the regular method, when both are captured 51A is applied last and wins.
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & lstCat.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All the work is done by CalculaISRNominaIncisoCMixto with the accumulations and
            ' Operacion; this wrapper only reports its exceptions.
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to CalculaISRNominaSegunTabla, which receives neither the month
            ' accumulations nor Operacion.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function
#End Region

    '<10-04>*************************************************************************************************
    'REGLAMENTO 86
    '******************************************************************************************************
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' 51C has no formula: a captured Cap1 becomes the total, otherwise the existing
                ' total is kept. Its exempt and taxed parts are zeroed in both cases.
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

                ' Same pattern for 51D. d_51D_AjusteAnualIspt clears the 51D capture flag and
                ' Cap1, so after it runs this method finds nothing to copy.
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

    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Separate tax objects keep the tax on the plain monthly base apart from the tax on the
        ' base plus an extra amount; 21 and 29 share one object, which is recomputed before each
        ' use.
        Dim mImpuestoSD As New CLS_IMPUESTOS
        Dim mImpuesto30 As New CLS_IMPUESTOS
        Dim mImpuestoAdelanto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                '28-Mar-2007
                '06-abr-2007
                'Proceso para obtener el impuesto por las percepciones adelantadas.
                'Se calcula de la siguiente forma:
                '1. Calcular el ISR considerando como ingreso actual el SD (30 días)
                '2. Calcular el ISR considerando como ingreso el SD más la parte proporcional de los días adelantados
                '3. Se obtiene la diferencia de 1 a 2
                '4. Se divide la diferencia entre los días considerados del cálculo 2 (x día)
                '5. Se multiplica por los días del pago adelantado

                Dim mISPT_SD, mISR_Adelanto, mDif_ISR, mISR_DIAS As Double
                Dim mIMPUESTO_DIARIO, mDIAS_ADELANTO As Double
                Dim mFAC_DIV_DIAS As Integer
                Dim mIMPUESTO_PROP_30, mIMPUESTO_PROP_21, mIMPUESTO_PROP_29 As Double

                ' The daily salary × 30 is the monthly base. The tax on it alone is the reference
                ' that each extra amount is compared with.
                mFAC_DIV_DIAS = 30

                mISPT_SD = mTRABAJADOR.SueldoDiario * mFAC_DIV_DIAS
                mImpuestoSD.CalculoReglamento113SinSubsEmp_(mISPT_SD)

                ' Only concepts flagged Reglamento 86 contribute. For 30 the amount considered is
                ' its total minus EX30.
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        mIMPUESTO_PROP_30 = .Item("51B").Cap1
                    Else
                        'Diferencia de dias por cálcular reglamento 86
                        mDIAS_ADELANTO = .Item("30").Total - .Item("EX30").Total
                        'Diferencia del ISR por días del reglamento 86
                        mISR_DIAS = mDIAS_ADELANTO / 365 * mFAC_DIV_DIAS
                        'Importe del SD + DiferenciaISR = ISPT con diferencia de ISR
                        mISR_Adelanto = mISPT_SD + mISR_DIAS
                        ' Example: an amount of 3650 adds 3650/365×30 = 300 to the monthly base.
                        ' If the tax rises by 60, the rate per unit is 60/300 = 0.2 and the tax
                        ' for the amount is 3650×0.2 = 730.
                        mImpuesto30.CalculoReglamento113SinSubsEmp_(mISR_Adelanto)
                        'Diferencia del ISR
                        mDif_ISR = mImpuesto30.ISPT - mImpuestoSD.ISPT
                        ' A zero amount would make the per-unit rate divide by zero, so it
                        ' contributes 0 instead.
                        If mISR_DIAS <> 0 Then
                            mIMPUESTO_DIARIO = mDif_ISR / mISR_DIAS
                            mIMPUESTO_PROP_30 = mDIAS_ADELANTO * mIMPUESTO_DIARIO
                        Else
                            mIMPUESTO_PROP_30 = 0
                        End If
                        '(20/05/2009)
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            mIMPUESTO_PROP_30 = 0
                        End If

                    End If

                Else
                    mIMPUESTO_PROP_30 = 0
                End If

                ' Same calculation for 21, using its total minus EX21.
                If .Item("21").Reglamento = 86 Then
                    'Diferencia de dias por cálcular reglamento 86
                    mDIAS_ADELANTO = .Item("21").Total - .Item("EX21").Total
                    'Diferencia del ISR por días del reglamento 86
                    mISR_DIAS = mDIAS_ADELANTO / 365 * mFAC_DIV_DIAS
                    'Importe del SD + DiferenciaISR = ISPT con diferencia de ISR
                    mISR_Adelanto = mISPT_SD + mISR_DIAS
                    mImpuestoAdelanto.CalculoReglamento113SinSubsEmp_(mISR_Adelanto)
                    'Diferencia del ISR
                    mDif_ISR = mImpuestoAdelanto.ISPT - mImpuestoSD.ISPT
                    If mISR_DIAS <> 0 Then
                        mIMPUESTO_DIARIO = mDif_ISR / mISR_DIAS
                        mIMPUESTO_PROP_21 = mDIAS_ADELANTO * mIMPUESTO_DIARIO
                    Else
                        mIMPUESTO_PROP_21 = 0
                    End If
                Else
                    mIMPUESTO_PROP_21 = 0
                End If

                ' For 29 the whole total is used; no exempt part is subtracted.
                If .Item("29").Reglamento = 86 Then
                    'Diferencia de dias por cálcular  reglamento 86
                    mDIAS_ADELANTO = .Item("29").Total
                    'Diferencia del ISR por días del reglamento 86
                    mISR_DIAS = mDIAS_ADELANTO / 365 * mFAC_DIV_DIAS
                    'Importe del SD + DiferenciaISR = ISPT con diferencia de ISR
                    mISR_Adelanto = mISPT_SD + mISR_DIAS
                    mImpuestoAdelanto.CalculoReglamento113SinSubsEmp_(mISR_Adelanto)
                    'Diferencia del ISR
                    mDif_ISR = mImpuestoAdelanto.ISPT - mImpuestoSD.ISPT
                    If mISR_DIAS <> 0 Then
                        mIMPUESTO_DIARIO = mDif_ISR / mISR_DIAS
                        mIMPUESTO_PROP_29 = mDIAS_ADELANTO * mIMPUESTO_DIARIO
                    Else
                        mIMPUESTO_PROP_29 = 0
                    End If
                Else
                    mIMPUESTO_PROP_29 = 0
                End If

                ' A captured 51B is used as is, even if negative. The computed sum of the three
                ' parts is floored at zero.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = mIMPUESTO_PROP_30 + mIMPUESTO_PROP_21 + mIMPUESTO_PROP_29
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' In periods that are IsEspecial but not IsEspecial2, the regular tax and net
                ' concepts are cleared, leaving 51B as the only tax.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0

                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D by its sign: a negative amount becomes a positive 890Z (−500 gives 500)
    ''' and a positive amount goes to 590Z. 51D is then fully reset, including its capture flag, so
    ''' later formulas see no capture. A captured zero moves nothing but is still reset.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("51D")
            If mCONCEPTO.Capturado Then

                If mCONCEPTO.Cap1 <> 0 Then
                    '08:00:2013 Lo ponemos en 890Z o en 590Z según el signo.
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mCONCEPTO.Cap1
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
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region

#Region "IMSS"
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            With mCONCEPTOS
                Dim mconcepto As CLS_CONCEPTO
                Dim lstCat As CLS_TRABAJADORc
                lstCat = mTRABAJADOR

                Dim mUMA_SMG As Double
                Dim mAPLICA_UMA As Double

                ' AplicaUma "SI" on concept 52 selects UMA_Diario as the unit; anything else
                ' selects SalarioMinimoDf. mAPLICA_UMA gets the same value.
                mUMA_SMG = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())
                mAPLICA_UMA = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())

                Dim mAusNomin As Integer
                Dim mAusCapt As Integer
                Dim mDias As Integer
                Dim mDiasss As Integer
                Dim mDiasss2 As Integer
                Dim mDiappas As Integer
                Dim mDiasImss As Integer
                Dim mDiasImssI As Integer
                Dim mDiassm As Integer
                Dim mDiasImssR As Integer
                Dim mDiasImssC As Integer
                Dim mdias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mAusCapt = mANUALES.Item("DAUS").AcumuladoMensual()
                mAusCapt = mAusCapt - (mANUALES.Item("DINCAP").AcumuladoMensual() + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

                If mDias >= 7 Then
                    mAusCapt = mAusCapt - 7
                Else
                    mAusCapt = 0
                End If

                ' Current absences exclude DINCAP, DIASM and DIAST days. mDiappas adds the
                ' accumulated figure and is floored at 0.
                mAusNomin = .Item("DAUS").Total()
                mAusNomin = mAusNomin - (.Item("DINCAP").Total() + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiappas = mAusCapt + mAusNomin
                mDiappas = IIf(mDiappas < 0, 0, mDiappas)

                mDiasss = .Item("DVIG").Total() + .Item("DPEND").Total
                mDiasss2 = 0
                ' One extra day is added only when all of these hold: a 31-day month, a category
                ' starting with Q or M, month end, CategoriaFactor C, the PagoConfianza parameter,
                ' and operacion "N".
                If mdias_mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And lstCat.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    mDiasss2 = 1
                End If

                mconcepto = mCONCEPTOS.Item("52")
                mDiasss += mDiasss2
                ' The first three day counts subtract DINCAP, DIASM and DIAST from DVIG+DPEND
                ' (plus the extra day). The last two also subtract current absences. Each count is
                ' floored at zero.
                mDiasImss = mDiasss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasImssI = mDiasss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiassm = mDiasss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasImssR = mDiasss - mAusNomin - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasImssC = mDiasss - mAusNomin - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                mDiasImss = IIf(mDiasImss < 0, 0, mDiasImss)
                mDiasImssI = IIf(mDiasImssI < 0, 0, mDiasImssI)
                mDiassm = IIf(mDiassm < 0, 0, mDiassm)
                mDiasImssR = IIf(mDiasImssR < 0, 0, mDiasImssR)
                mDiasImssC = IIf(mDiasImssC < 0, 0, mDiasImssC)

                ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if none. Only
                ' a Cap1 amount is also added to DNOM.
                If mconcepto.Capturado Then
                    ' --13/02/2023
                    If mconcepto.Cap1 <> 0 Then
                        mconcepto.Total = mconcepto.Cap1
                        mCONCEPTOS.Item("DNOM").Total += mconcepto.Cap1
                    ElseIf mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    ElseIf mconcepto.Cap3 <> 0 Then
                        mconcepto.Total = mconcepto.Cap3
                    Else
                        mconcepto.Total = 0
                    End If

                Else
                    ' Daily salary below SalarioMinimoDf × 1.0452 sets 52 to 0, and Exit Try skips
                    ' the rest, so 52A keeps whatever value it already had.
                    If lstCat.SueldoDiario < gPARAMS02.SalarioMinimoDf() * 1.0452 Then
                        .Item("52").Total = 0
                        Exit Try
                    End If

                    Dim mPorc_apl_Ant_ As Double
                    '<03:11>14/Febrero/2019 se retiro la prima de antiguedad 
                    mPorc_apl_Ant_ = (((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365)
                    Dim mPorc_apl_Prev_ As Double
                    mPorc_apl_Prev_ = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mDiasss

                    Dim mSBC As Double = lstCat.SueldoIntegrado

                    '----------------------------------------------------------------------------------'
                    'Primas y Cuotas al IMSS.
                    Dim mRows() As DataRow
                    Dim mRow As DataRow
                    Dim mCapt_Pdo, mPorc_Dif_Cap, mPorc_Dif_Par As Double
                    Dim mPorc_Ret_Pdo, mPorc_Ret_Par As Double
                    Dim mCapt_Sal_Pdo, mRiesgo_Sal_Pdo As Integer
                    Dim mAusSbc, mAusImCap, mAusSmCap, mPrimaIVPar, mPrimaRi As Double

                    ' Rates come from the most recent row dated up to the period's final date, as
                    ' the provision does. With no row every rate stays 0, so 52 and 52A come out 0.
                    mRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRows.Length > 0 Then
                        mRow = mRows(0)
                        ' Null rate columns are read as 0, so that component comes out 0.
                        mCapt_Pdo = IIf(Not IsDBNull(mRow("cpt")), mRow("cpt"), 0)
                        mPorc_Dif_Cap = IIf(Not IsDBNull(mRow("pdt")), mRow("pdt"), 0)
                        mPorc_Dif_Par = IIf(Not IsDBNull(mRow("crpt")), mRow("crpt"), 0)
                        mPorc_Ret_Pdo = IIf(Not IsDBNull(mRow("ivt")), mRow("ivt"), 0)
                        mPorc_Ret_Par = IIf(Not IsDBNull(mRow("cvt")), mRow("cvt"), 0)
                        mCapt_Sal_Pdo = IIf(Not IsDBNull(mRow("cvst")), mRow("cvst"), 0)
                        mRiesgo_Sal_Pdo = IIf(Not IsDBNull(mRow("ivst")), mRow("ivst"), 0)
                    End If

                    ' Only the part of the integrated salary above three units is charged. For
                    ' example, 500 against a unit of 100 leaves 200, and at 1% over 10 days that
                    ' gives 20. A negative excess is floored at 0.
                    mAusSbc = (mSBC - (mUMA_SMG * 3)) * (mCapt_Pdo / 100) * mDiasImss
                    If mAusSbc < 0 Then mAusSbc = 0

                    ' These two components apply their rates to the whole integrated salary, with
                    ' no cap.
                    mAusImCap = mSBC * (mPorc_Dif_Cap / 100) * mDiasImssI
                    mAusSmCap = mSBC * (mPorc_Dif_Par / 100) * mDiassm

                    'Invalidez y Vida
                    If lstCat.SueldoIntegrado >= mRiesgo_Sal_Pdo * mUMA_SMG Then
                        mPrimaIVPar = mUMA_SMG * mRiesgo_Sal_Pdo * (mPorc_Ret_Pdo / 100) * mDiasImssR
                    Else
                        mPrimaIVPar = lstCat.SueldoIntegrado * (mPorc_Ret_Pdo / 100) * mDiasImssR
                    End If

                    ' Same cap rule, using mCapt_Sal_Pdo units and the mPorc_Ret_Par rate.
                    If lstCat.SueldoIntegrado >= mCapt_Sal_Pdo * mUMA_SMG Then
                        mPrimaRi = mUMA_SMG * mCapt_Sal_Pdo * (mPorc_Ret_Par / 100) * mDiasImssC
                    Else
                        mPrimaRi = lstCat.SueldoIntegrado * (mPorc_Ret_Par / 100) * mDiasImssC
                    End If

                    If mAusSbc < 0 Then mAusSbc = 0

                    ' 52 sums all five components, while 52A holds only the two capped ones.
                    .Item("52").Total = mAusSbc + mAusImCap + mAusSmCap + mPrimaIVPar + mPrimaRi
                    .Item("52A").Total = mPrimaIVPar + mPrimaRi

                    '------------------------------------------------------------------------

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CLASE II"
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' 53A has no formula: a captured Cap1 becomes the total, otherwise the total is
                ' kept. Its exempt and taxed parts are always zeroed.
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'Se agrega para tomar en cuenta si el fondo de ahorro personalizado viene capturado
                If .Item("54").Capturado Then
                    ' A captured 54 sets both 54 and 54A to Cap1, and their saldos are not
                    ' refreshed.
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                ElseIf .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else
                    ' Without a capture, both 54 and 54A copy concept 42's total for this period.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Saldos are copied only for codes that have an entry in mSALDOS; otherwise
                    ' the concept keeps its current saldo.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Item("54").Saldo = mSALDOS.Item("54").Saldo
                    End If
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Item("54A").Saldo = mSALDOS.Item("54A").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
