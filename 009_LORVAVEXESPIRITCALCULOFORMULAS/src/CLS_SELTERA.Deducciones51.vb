' Computes the income-tax concepts of one worker's payroll for a period. It reads day counts and
' taxable amounts from the period's concept collection (mCONCEPTOS) and month-to-date values from
' mANUALES, then writes results back into the same collection by concept key. The main paths look
' up bracket rows in tax tables 113, 114 and 115 by a monthly taxable base, take tax as (base −
' lower limit) × rate + fixed quota, subtract the credit, and put a positive net in 51 or a
' negative net in 51A. A nonzero captured value (the first of Cap1, Cap2 and Cap3, or Cap1 alone
' in some places) replaces a computed total. Concepts 800 and 51C are each written by two methods,
' and 890Z is set from 51D and read by the rule-86 calculation, so results depend on the order in
' which the caller runs them; each method catches its own exceptions, shows them in a message box
' and keeps any totals already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.RECIBOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

#Region "Funciones Calculos ISR"


    ''' <summary>
    ''' Month-to-date method: builds a full-month taxable base from this period plus what was
    ''' already accumulated in the month, taxes it with table 113, takes the credit from table 115,
    ''' and charges only the part not yet charged in earlier periods of the month. Results land in
    ''' IMP1, CRED, 51, 51A and, at month end, possibly 800.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Kept only so the catch block can name the worker in the error message.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim limInf, cuoFija, porExce, resISR, impDiasV, subsidio, ISR, ISRAcumulado, imp2 As Double

                Dim ImporteISR, ImporteSub, ImporteCre As Double
                Dim ImporteGravable, DiasTotales As Double

                ' Length of a projected month in days, taken from the global parameters; it is
                ' used both to scale the base up and to prorate tax back down.
                DiasTotales = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta

                Dim DiasIncapacidadNT As Double
                Dim DiasIncapacidadT As Double
                Dim DiasTrabajados As Double


                ' Days covered by this period alone, summed over five day concepts.
                DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total
                ' Days already accumulated in the month, but only from DVIG, DPEND and DVAC; DIASC
                ' and SEPD are counted for the current period only.
                DiasIncapacidadNT = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                ' Days covered in the month so far, this period included; it is the divisor for
                ' the mid-month projection.
                DiasIncapacidadT = DiasTrabajados + DiasIncapacidadNT
                ' The whole calculation runs only when this period has positive PGR1; otherwise
                ' IMP1, SUBS and CRED are zeroed below and the netting sees 0 − 0.
                If mCONCEPTOS("PGR1").Total > 0 Then
                    If PERIODO.IsMesFin Then
                        ' At month end the base is the real month total of PGR1 and PSGR
                        ' (accumulated plus current), with no projection.
                        ImporteGravable = IIf(DiasTrabajados > 0, mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total, 0)
                    Else
                        ' Mid-month, the taxable amount so far is scaled to a full month: 5000
                        ' earned over 15 days with DiasTotales 30.4 gives 5000 / 15 × 30.4 =
                        ' 10133.33. IIf evaluates both arms, but a Double zero divisor yields
                        ' Infinity or NaN instead of throwing, and the 0 arm is returned anyway.
                        ImporteGravable = IIf(DiasTrabajados > 0, (mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total) / DiasIncapacidadT * DiasTotales, 0)
                    End If

                    ' A captured PGR1 replaces both the concept total and the base, and is used as
                    ' given, without the mid-month projection. The Capturado flag is not consulted
                    ' here.
                    If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        ImporteGravable = mCONCEPTOS("PGR1").Total
                    ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                        ImporteGravable = mCONCEPTOS("PGR1").Total
                    ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                        ImporteGravable = mCONCEPTOS("PGR1").Total
                    End If

                    Dim mtit113, mtit114, mtit115 As CLS_TABLAS_IMPUESTOS
                    mtit113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteGravable)
                    mtit114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteGravable)
                    mtit115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteGravable)
                    limInf = mtit113.LimiteInferior
                    cuoFija = mtit113.CuotaFija
                    ' Excedente is stored as a percentage, so 20 becomes 0.20.
                    porExce = mtit113.Excedente / 100

                    ' Full-month tax: with base 10000, lower limit 8000, rate 0.20 and quota 500,
                    ' the result is 2000 × 0.20 + 500 = 900.
                    impDiasV = (ImporteGravable - limInf) * porExce + cuoFija
                    If PERIODO.IsMesFin Then
                        ' At month end the period is charged the full-month tax less the IMP1
                        ' already charged this month.
                        ImporteISR = impDiasV - mANUALES("IMP1").AcumuladoMensual
                    Else
                        ' Mid-month the tax is prorated back to the days covered, so 900 / 30.4 ×
                        ' 15 = 444.08; after subtracting an earlier 200 the result is 244.08. The
                        ' result can be negative when earlier periods charged more.
                        ImporteISR = impDiasV / DiasTotales * DiasIncapacidadT
                        ImporteISR = ImporteISR - mANUALES("IMP1").AcumuladoMensual
                    End If

                    mCONCEPTOS("IMP1").Total = ImporteISR
                    ' Unlike PGR1 and CRED, captured IMP1 values apply only when the Capturado
                    ' flag is set.
                    If mCONCEPTOS("IMP1").Capturado Then
                        If mCONCEPTOS("IMP1").Cap1 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                        ElseIf mCONCEPTOS("IMP1").Cap2 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                        ElseIf mCONCEPTOS("IMP1").Cap3 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                        End If
                    End If
                    ' No subsidy is used on this path.
                    mCONCEPTOS("SUBS").Total = 0

                    ' The credit is the fixed quota of the table-115 row found for the same base.
                    ImporteCre = mtit115.CuotaFija
                    If PERIODO.IsMesFin Then
                        ' At month end the full credit is due, less the credit already granted
                        ' this month.
                        ImporteCre = ImporteCre - mANUALES("CRED").AcumuladoMensual
                    Else
                        ' Mid-month, the credit is prorated to the days covered so far, less the
                        ' credit accumulated in the month.
                        ImporteCre = ImporteCre / DiasTotales * DiasIncapacidadT - mANUALES("CRED").AcumuladoMensual
                    End If


                    mCONCEPTOS("CRED").Total = ImporteCre
                    ' Captured credit values override without checking the Capturado flag.
                    If mCONCEPTOS("CRED").Cap1 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
                    ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
                    End If

                Else
                    mCONCEPTOS("IMP1").Total = 0.0
                    mCONCEPTOS("SUBS").Total = 0.0
                    mCONCEPTOS("CRED").Total = 0.0
                End If

                ' The net tax for the period decides which of 51 (charge) or 51A (negative amount)
                ' is filled.
                ISR = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total

                ' When ISR is exactly 0 neither branch runs, so 51 and 51A keep whatever totals
                ' they held before the call.
                If ISR > 0 Then
                    mCONCEPTOS("51").Total = ISR
                    mCONCEPTOS("51A").Total = 0
                ElseIf ISR < 0 Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = ISR

                End If

                ' Mid-month, a negative IMP1 with no credit clears both results, so an over-charge
                ' found before month end produces nothing in 51A.
                If PERIODO.IsMesFin = False And (mCONCEPTOS("IMP1").Total < 0 And mCONCEPTOS("CRED").Total = 0) Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = 0

                End If

                ' Month-end handling for a negative IMP1, which means the month's tax is below
                ' what was already charged; it runs only when PERC is positive.
                If PERIODO.IsMesFin And mCONCEPTOS("PERC").Total > 0 Then
                    Dim DiasMes As Integer

                    ' Calendar days of the month containing the period's start date; it is the
                    ' divisor for the credit proration below.
                    DiasMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                    Dim DiasTrabajadosMes As Double
                    DiasTrabajadosMes = 0.0

                    ' Days actually worked in the month are built from this period's days plus the
                    ' month's accumulated days, minus absences (DAUS) and incapacity (DINCAP).
                    ' DINCAP is used as an absolute value because it may be stored negative.
                    ' Example: 15 + 15 days, 2 absences and −3 incapacity give 30 − 2 − 3 = 25.
                    DiasTrabajadosMes += mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total
                    DiasTrabajadosMes -= mCONCEPTOS("DAUS").Total + IIf(mCONCEPTOS("DINCAP").Total < 0, mCONCEPTOS("DINCAP").Total * -1, mCONCEPTOS("DINCAP").Total)
                    DiasTrabajadosMes += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                    DiasTrabajadosMes -= mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual)

                    ' When the worker has Aplica_Dev_ISR, the excess tax goes to 800 as a positive
                    ' amount. 51A then receives the credit prorated to worked days and made
                    ' negative: with CRED 300 over 30 calendar days and 25 days worked, 51A =
                    ' −250.
                    If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS("IMP1").Total < 0 Then
                        mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = mCONCEPTOS("CRED").Total / DiasMes * DiasTrabajadosMes * -1
                        If mCONCEPTOS("PERC").Total <= 0 Then
                            mCONCEPTOS("IMP1").Total = 0
                            mCONCEPTOS("CRED").Total = 0
                            mCONCEPTOS("800").Total = 0
                        End If

                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS("IMP1").Total < 0 Then
                        mCONCEPTOS("IMP1").Total = 0
                        mCONCEPTOS("CRED").Total = 0
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = 0
                    End If

                End If
                ' At month end, a negative 51A (including one just set in the refund branch) is
                ' scaled by (accumulated DVIG + period days) / DiasTotales: −100 / 30.4 × 30 =
                ' −98.68. A nonzero result forces 51 to zero.
                If PERIODO.IsMesFin And mCONCEPTOS("51A").Total < 0 Then
                    mCONCEPTOS("51A").Total = (mCONCEPTOS("51A").Total) / DiasTotales * (mANUALES("DVIG").AcumuladoMensual + DiasTrabajados)
                    If mCONCEPTOS("51A").Total <> 0 Then
                        mCONCEPTOS("51").Total = 0
                    End If
                End If

                ' A captured 51 clears 51A first. The 51A block runs afterwards, so when both are
                ' captured 51A wins and 51 ends at zero. A captured 51 with all Cap values at zero
                ' keeps its computed total, but 51A is still cleared.
                If mCONCEPTOS("51").Capturado Then
                    mCONCEPTOS("51A").Total = 0.0
                    If mCONCEPTOS("51").Cap1 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If
                End If

                If mCONCEPTOS("51A").Capturado Then
                    mCONCEPTOS("51").Total = 0.0
                    If mCONCEPTOS("51A").Cap1 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                    ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            ' Totals written before an exception stay in mCONCEPTOS.
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projection method: estimates the month's taxable income from the current period repeated
    ''' over the periods left in the month plus the month's accumulation. It computes the full-month
    ''' tax and credit still outstanding and splits them evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim limInf, cuoFija, porExce, resISR, impDiasV, subsidio, ISR, ImporteGravable, AjusteISR As Double
                Dim ImporteISR, ImporteSub, ImporteCre As Double
                Dim Secuencia As Integer
                Dim mtit113, mtit114, mtit115 As CLS_TABLAS_IMPUESTOS

                ' Periods left in the month, counting the current one: with SecuenciasMes 4 and
                ' SecuenciaActual 2, Secuencia is 3. It is clamped to at least 1 so that the later
                ' divisions never use zero or a negative number.
                Secuencia = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If Secuencia <= 0 Then Secuencia = 1

                ' A captured PGR1 uses Cap1 only and becomes the base as it stands, without
                ' projection; if Cap1 is 0 the PGR1 test below fails and everything is zeroed.
                If mCONCEPTOS("PGR1").Capturado Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    ImporteGravable = mCONCEPTOS("PGR1").Total
                Else
                    ' Example: PGR1 2500 repeated over 3 remaining periods plus 2500 already
                    ' accumulated gives a base of 10000.
                    ImporteGravable = (mCONCEPTOS("PGR1").Total * Secuencia) + mANUALES("PGR1").AcumuladoMensual
                End If


                If mCONCEPTOS("PGR1").Total > 0 Then
                    mtit113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteGravable)
                    mtit114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteGravable)
                    mtit115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteGravable)

                    ' A captured IMP1 (Cap1) is still divided by Secuencia below, so it is read as
                    ' the month's remaining tax rather than as this period's amount.
                    If mCONCEPTOS("IMP1").Capturado Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    Else
                        limInf = mtit113.LimiteInferior
                        cuoFija = mtit113.CuotaFija
                        porExce = mtit113.Excedente / 100

                        impDiasV = (ImporteGravable - limInf) * porExce + cuoFija
                        ' Full-month tax less the IMP1 already charged this month gives the tax
                        ' still outstanding.
                        mCONCEPTOS("IMP1").Total = impDiasV - mANUALES("IMP1").AcumuladoMensual
                    End If

                    If mCONCEPTOS("CRED").Capturado Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    Else
                        ImporteCre = mtit115.CuotaFija
                        ' Credit still outstanding for the month, with the same treatment as IMP1.
                        mCONCEPTOS("CRED").Total = ImporteCre - mANUALES("CRED").AcumuladoMensual
                    End If
                    ' The outstanding amounts are spread evenly: with 900 of tax, 300 already
                    ' charged and 3 periods left, each period gets 200.
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / Secuencia
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / Secuencia
                Else
                    mCONCEPTOS("IMP1").Total = 0.0
                    mCONCEPTOS("CRED").Total = 0.0
                    ' SUBS is cleared only on this branch; the positive branch leaves it
                    ' untouched.
                    mCONCEPTOS("SUBS").Total = 0.0
                End If

                ' The netting matches the month-to-date method: an exactly zero ISR leaves 51 and
                ' 51A unchanged.
                ISR = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                If ISR > 0 Then
                    mCONCEPTOS("51").Total = ISR
                    mCONCEPTOS("51A").Total = 0
                ElseIf ISR < 0 Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = ISR
                End If

                ' A captured 51 clears 51A even when all of its Cap values are zero. The 51A block
                ' that follows does the same to 51, so 51A wins if both are captured.
                If mCONCEPTOS("51").Capturado Then
                    If mCONCEPTOS("51").Cap1 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If
                    mCONCEPTOS("51A").Total = 0.0
                End If

                If mCONCEPTOS("51A").Capturado Then
                    If mCONCEPTOS("51A").Cap1 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                    ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                    End If
                    mCONCEPTOS("51").Total = 0.0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' All arguments are passed unchanged to CalculaISRNominaIncisoCMixto, including Operacion;
    ''' this method adds only the error message, which does not name the worker.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS,
                                            mANUALES,
                                            Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Single-period method with subsidy: projects this period's PGR1 to a month using only this
    ''' period's days, with no month accumulation. It computes tax (table 113), subsidy (table 114 ×
    ''' FactorSubcidio), the unsubsidised part SUBN and the credit (table 115), prorates each back
    ''' to the period's days, and nets them into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim limInf, cuoFija, porExce, porSubsidio, resISR, impDiasV, subsidio, ISR, ImporteGravable As Double
                Dim ImporteISR, ImporteSub, ImporteCre As Double
                Dim DiasTotales, DiasTrabajados As Double
                DiasTotales = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta

                ' DiasTotales ends as the fixed 30.4166, replacing the parameter read just above;
                ' every proration below uses this value.
                DiasTotales = 30.4166
                ' Only DVIG, DVAC and DPEND count as days here.
                DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total

                ' Period income is scaled to a month: 5000 over 15 days gives 5000 / 15 × 30.4166
                ' = 10138.87. With zero days the base is 0, and IMP1, SUBS, SUBN and CRED all
                ' become 0 after prorating by zero days.
                ImporteGravable = IIf(DiasTrabajados > 0, mCONCEPTOS("PGR1").Total / DiasTrabajados * DiasTotales, 0)
                ' Unlike the month-to-date method, a captured PGR1 is still projected by days; the
                ' Capturado flag is not checked.
                If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    ImporteGravable = IIf(DiasTrabajados > 0, mCONCEPTOS("PGR1").Total / DiasTrabajados * DiasTotales, 0)
                ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                    ImporteGravable = IIf(DiasTrabajados > 0, mCONCEPTOS("PGR1").Total / DiasTrabajados * DiasTotales, 0)
                ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                    ImporteGravable = IIf(DiasTrabajados > 0, mCONCEPTOS("PGR1").Total / DiasTrabajados * DiasTotales, 0)
                End If


                Dim mtit113, mtit114, mtit115 As CLS_TABLAS_IMPUESTOS
                mtit113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteGravable)
                mtit114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteGravable)
                mtit115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteGravable)
                limInf = mtit113.LimiteInferior
                cuoFija = mtit113.CuotaFija
                porExce = mtit113.Excedente / 100

                impDiasV = (ImporteGravable - limInf) * porExce + cuoFija
                ' Monthly tax prorated back to the period's days.
                ImporteISR = impDiasV / DiasTotales * DiasTrabajados
                mCONCEPTOS("IMP1").Total = ImporteISR
                If mCONCEPTOS("IMP1").Capturado Then
                    If mCONCEPTOS("IMP1").Cap1 <> 0 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    ElseIf mCONCEPTOS("IMP1").Cap2 <> 0 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                    ElseIf mCONCEPTOS("IMP1").Cap3 <> 0 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                    End If
                End If


                limInf = mtit114.LimiteInferior
                cuoFija = mtit114.CuotaFija
                porSubsidio = mtit114.Excedente / 100
                ' Subsidy base: the excess over the table-114 lower limit, taxed at the table-113
                ' rate and multiplied by the table-114 percentage, plus the table-114 quota. Note
                ' that limInf and cuoFija now come from table 114.
                resISR = (ImporteGravable - limInf) * porExce * porSubsidio + cuoFija

                ' Only the FactorSubcidio share counts as subsidy: with resISR 200 and a factor of
                ' 0.8, SUBS is 160 prorated to the period's days.
                subsidio = resISR * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio
                ImporteSub = subsidio / DiasTotales * DiasTrabajados
                mCONCEPTOS("SUBS").Total = ImporteSub

                ' SUBN is the remainder of the same expression, 200 − 160 = 40, prorated the same
                ' way.
                ImporteSub = ((ImporteGravable - limInf) * porExce * porSubsidio + cuoFija - subsidio) / DiasTotales * DiasTrabajados
                mCONCEPTOS("SUBN").Total = ImporteSub

                ImporteCre = mtit115.CuotaFija
                mCONCEPTOS("CRED").Total = ImporteCre / DiasTotales * DiasTrabajados
                If mCONCEPTOS("CRED").Cap1 <> 0 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
                ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
                End If

                ' Both the subsidy and the credit reduce the tax. Here a zero net takes the Else
                ' branch, so 51 and 51A are both set to 0.
                ISR = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)
                If ISR > 0 Then
                    mCONCEPTOS("51").Total = ISR
                    mCONCEPTOS("51A").Total = 0
                Else
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = ISR
                End If
                ' In this method captured values do not clear the opposite concept, and 51A's Cap
                ' values apply without checking Capturado, so 51 and 51A can both end up nonzero.
                If mCONCEPTOS("51").Capturado Then
                    If mCONCEPTOS("51").Cap1 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If
                End If
                If mCONCEPTOS("51A").Cap1 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the tax on aguinaldo (30), vacation pay (21) and vacation premium (24) when
    ''' those concepts are marked Reglamento 86. For each, it taxes a month's salary with and
    ''' without the monthly share of the payment, turns the difference into a rate per unit of that
    ''' share, and applies the rate to the whole payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' An Integer, so a fractional DiasProyecta is rounded when assigned.
                Dim DiasPrima As Integer
                Dim DiasAguinaldo, DiasVacaciones, DiasPrimaVac As Double
                Dim Sueldo30_4, Aguinaldo, Vacaciones, Prima As Double
                Dim IsrSAguinaldo As Double
                Dim IsrSVacaciones As Double
                Dim IsrSPrima As Double
                Dim DiferenciaISPT, ajusteISR, ISRAguinaldo, ISRPrima, ISRVacaciones As Double
                Dim Isr86 As New CLS_IMPUESTOS
                Dim IsrC86 As New CLS_IMPUESTOS
                Dim IsrC86_1 As New CLS_IMPUESTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                DiasPrima = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                ' Baseline: tax on the daily salary times DiasPrima days, computed once and reused
                ' by all three branches.
                Sueldo30_4 = mTRABAJADOR.SueldoDiario * DiasPrima
                Isr86.CalculoReglamento113SinSubsEmp_(Sueldo30_4)
                If CONCEPTOS("30").Reglamento = 86 And CONCEPTOS("30").Total <> 0 Then
                    ' A captured 51B Cap1 replaces the computed aguinaldo tax.
                    If CONCEPTOS("51B").Capturado Then
                        DiferenciaISPT = CONCEPTOS("51B").Cap1
                    Else
                        ' Only the non-exempt part (total minus EX30) is taxed.
                        Aguinaldo = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                        ' Monthly share of the payment: 7300 / 365 × 30 = 600.
                        DiasAguinaldo = Aguinaldo / 365 * DiasPrima

                        '-------------------------------------------
                        IsrSAguinaldo = Sueldo30_4 + DiasAguinaldo
                        IsrC86.CalculoReglamento113SinSubsEmp_(IsrSAguinaldo)
                        '---------------------------------------------------
                        ajusteISR = IsrC86.ISPT - Isr86.ISPT
                        If DiasAguinaldo <> 0 Then
                            ' Marginal rate: if adding the 600 raises the tax by 120, the rate is
                            ' 120 / 600 = 0.20 and the aguinaldo tax is 7300 × 0.20 = 1460. A zero
                            ' share skips the division.
                            ISRAguinaldo = ajusteISR / DiasAguinaldo
                            DiferenciaISPT = Aguinaldo * ISRAguinaldo
                        Else
                            DiferenciaISPT = 0
                        End If
                        ' The computed amount is dropped when PGR2 is zero and neither 890Z nor
                        ' 590Z has a Cap1. It is also dropped when 590Z.Cap1 is nonzero or 890Z is
                        ' captured with a nonzero Cap1; in that case 890Z is reset to uncaptured
                        ' with Cap3 = 1.
                        If CONCEPTOS("890Z").Cap1 = 0 And CONCEPTOS("590Z").Cap1 = 0 And CONCEPTOS("PGR2").Total = 0 Then
                            DiferenciaISPT = 0
                        ElseIf (CONCEPTOS("890Z").Capturado And CONCEPTOS("890Z").Cap1 <> 0) Or CONCEPTOS("590Z").Cap1 <> 0 Then
                            DiferenciaISPT = 0
                            CONCEPTOS("890Z").Cap1 = 0
                            CONCEPTOS("890Z").Cap3 = 1
                            CONCEPTOS("890Z").Total = 0
                            CONCEPTOS("890Z").Capturado = False
                        End If
                    End If

                Else
                    DiferenciaISPT = 0
                    ISRAguinaldo = 0
                End If

                ' Vacation pay follows the same marginal-rate method, using the part not exempted
                ' by EX21.
                If CONCEPTOS("21").Reglamento = 86 And CONCEPTOS("21").Total <> 0 Then
                    If CONCEPTOS("51B").Capturado Then
                        ISRVacaciones = CONCEPTOS("51B").Cap1
                    Else
                        Vacaciones = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                        DiasVacaciones = Vacaciones / 365 * DiasPrima
                        '-------------------------------------------
                        IsrSVacaciones = Sueldo30_4 + DiasVacaciones
                        IsrC86_1.CalculoReglamento113SinSubsEmp_(IsrSVacaciones)
                        ajusteISR = IsrC86_1.ISPT - Isr86.ISPT
                        If DiasVacaciones <> 0 Then
                            ISRVacaciones = ajusteISR / DiasVacaciones
                            ISRVacaciones = Vacaciones * ISRVacaciones
                        Else
                            ISRVacaciones = 0
                        End If
                    End If

                Else
                    ISRVacaciones = 0
                End If

                ' The premium uses its full total; no exempt amount is subtracted here.
                If CONCEPTOS("24").Reglamento = 86 And CONCEPTOS("24").Total <> 0 Then
                    If CONCEPTOS("51B").Capturado Then
                        ISRPrima = CONCEPTOS("51B").Cap1
                    Else
                        Prima = CONCEPTOS("24").Total
                        DiasPrimaVac = Prima / 365 * DiasPrima
                        '-------------------------------------------
                        IsrSPrima = Sueldo30_4 + DiasPrimaVac
                        IsrC86_1.CalculoReglamento113SinSubsEmp_(IsrSPrima)
                        '---------------------------------------------------
                        ajusteISR = IsrC86_1.ISPT - Isr86.ISPT
                        If DiasPrimaVac <> 0 Then
                            ISRPrima = ajusteISR / DiasPrimaVac
                            ISRPrima = Prima * ISRPrima
                        Else
                            ISRPrima = 0
                        End If
                    End If

                Else
                    ISRPrima = 0
                End If

                ' The three partial taxes are summed; a branch whose concept does not apply
                ' contributes 0.
                CONCEPTOS("51B").Total = DiferenciaISPT + ISRVacaciones + ISRPrima

                ' In periods that are IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared, leaving 51B as the only tax of the run.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    CONCEPTOS("51A").Total = 0
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_REEF.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C to the captured amount or, if none, to PGR3 taxed at the effective rate of a
    ''' calendar month's salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim DiasMes As Integer

            Dim SueldoMes, PorcIsr, ImporteISR, ImporteAguinaldo, importeGravado As Double
            Dim PORC As Double = 0.0

            Dim mITEM79 As CLS_CONCEPTO
            Dim Impuesto As New CLS_IMPUESTOS

            mITEM79 = mCONCEPTOS("51C")
            With mITEM79
                ' With Capturado set, the first nonzero Cap value wins, and 0 is used when all
                ' three are zero.
                If mITEM79.Capturado Then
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
                    ' Month salary uses the calendar days of the period's start month, such as 31
                    ' for a January start.
                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMes = mTRABAJADOR.SueldoDiario * DiasMes
                    Impuesto.CalculoReglamento113SinSubsEmp_(SueldoMes)

                    ' Effective rate: a salary of 9000 taxed at 900 gives 0.10.
                    PorcIsr = Impuesto.ISPT / SueldoMes

                    importeGravado = mCONCEPTOS("PGR3").Total
                    ' PGR3 2000 at 0.10 gives 200.
                    ImporteISR = importeGravado * PorcIsr

                    ' A negative result is moved to 800 as a positive amount and 51C is set to
                    ' zero; this replaces any earlier 800 total.
                    If ImporteISR < 0 Then
                        mCONCEPTOS("800").Total = ImporteISR * -1
                        .Total = 0

                    Else
                        .Total = ImporteISR

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Moves a captured 51D amount into a separate concept according to its sign and then wipes
    ''' 51D, so the capture is consumed once. For example, Cap1 −350 sets 890Z.Total to 350 and
    ''' marks it captured, while Cap1 350 does the same for 590Z.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mITEM51D As CLS_CONCEPTO
            mITEM51D = mCONCEPTOS("51D")
            With mITEM51D
                If mITEM51D.Capturado Then
                    If mITEM51D.Cap1 <> 0 Then
                        If mITEM51D.Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = mITEM51D.Cap1 * -1
                            mCONCEPTOS("890Z").Capturado = True
                        ElseIf mITEM51D.Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = mITEM51D.Cap1
                            mCONCEPTOS("590Z").Capturado = True
                        End If

                    End If
                    ' The reset runs for any captured 51D, even with Cap1 zero, clearing its Cap
                    ' values, Total, Exento and the flag.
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
    ''' Applies the first nonzero captured 51B value without checking Capturado; if all three are
    ''' zero, the existing total is kept as it is.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("51B").Cap1 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                ElseIf mCONCEPTOS("51B").Cap2 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap2
                ElseIf mCONCEPTOS("51B").Cap3 <> 0 Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C from a captured Cap1 or, otherwise, from the worker's outstanding balances for
    ''' concept 51C, one installment per balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' When captured, only Cap1 is considered, and a zero Cap1 yields 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, 51C keeps whatever total it already had.
                If Not mSALDOS Is Nothing Then
                    For Each mSaldo As CLS_SALDOS In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' Installment logic: balance 500 with installment 200 adds 200 and
                            ' leaves 300; balance 150 with installment 200 gives a remainder of
                            ' −50, so it adds the remaining 150 and leaves 0. A remainder of
                            ' exactly 0 adds the whole balance.
                            Dim remanente As Double = mSaldo.Saldo - mSaldo.Descuento
                            ' The amount is added to the existing total, so several 51C balances
                            ' accumulate. Saldo is overwritten on each match.
                            mCONCEPTOS("51C").Total += IIf(remanente > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(remanente > 0, remanente, 0)
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
