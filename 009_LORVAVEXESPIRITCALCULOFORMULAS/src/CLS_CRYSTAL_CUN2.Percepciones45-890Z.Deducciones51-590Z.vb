' Payroll formula routines for one worker and period: perceptions such as food vouchers, their
' complement, a disability subsidy, net-pay adjustments and refunds, and deductions for income tax
' withholding. Each routine reads and writes amounts in the concept collection passed in, keyed by
' concept codes such as "45", "PGR1", "IMP1" or "51". They also read month accumulations from the
' second collection and global parameters from gPARAMS02. Several perception routines add their
' taxable part into PGR1 or PSGR, which d_51_ISPT_ and d_51_ISPT_Proyecta read, so those
' perceptions have to run first for their amounts to be taxed in the same run. Captured values
' (Capturado, Cap1 to Cap3) override computed amounts throughout, and the routines return no
' value: every result is written into the concepts.
Imports System.Math
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TYPES

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO


#Region "Funciones Empresas"
    ''' <summary>
    ''' Sets food voucher concept 45 and its exempt part, copies the exempt amount into 49 and EX49,
    ''' and adds the taxable remainder to PSGR. The amount is either captured, or derived from the
    ''' worker's own monthly value or a category default prorated by days worked and capped by a
    ''' daily limit. The exemption is capped at 30 days of the daily reference minus what was
    ''' already exempted this month.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The daily reference is the UMA when the concept's AplicaUma flag is "SI" and the
            ' minimum wage otherwise; the exempt limit uses the separate Boolean Exento_UMA, so
            ' the two references can differ.
            Dim mUMA As Double = IIf(mConcepto.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMA_Exento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap on the computed voucher amount: daily reference times period days plus pending
            ' days DPEND. For example, a reference of 100 with 15 days and 0 pending gives 1500.
            Dim LimiteDiasVales As Double = mUMA * (mPer.Dias + mConcepto.Item("DPEND").Total)

            ' Determina Limite de Vales Exentos
            Dim LimiteExento_Vales As Double = mUMA_Exento * 30

            ' Calcula Exento Anterior
            Dim ExentoAnterior As Double = mManuales.Item("EX49").AcumuladoMensual

            ' Exemption already granted this month through EX49 reduces what remains; for example,
            ' 30 × 100 = 3000 minus 1200 leaves 1800. A negative remainder is clamped to 0, so the
            ' exempt part never goes below zero.
            LimiteExento_Vales = LimiteExento_Vales - ExentoAnterior
            LimiteExento_Vales = IIf(LimiteExento_Vales <= 0, 0, LimiteExento_Vales)

            Dim mImporteTot As Double
            Dim mImporteExento As Double
            Dim Vales As Double

            ' A captured amount is used as entered, without the LimiteDiasVales cap of the
            ' computed path; only its exempt part is limited.
            If mConcepto.Item("45").Capturado = True Then
                Vales = mConcepto.Item("45").Cap1
                If Vales > LimiteExento_Vales Then
                    mImporteExento = LimiteExento_Vales
                Else
                    mImporteExento = Vales
                End If
            Else
                Dim DiasTrab As Double
                Dim Vales_Diarios As Double
                Dim Dias_Mes As Integer
                ' Days worked add valid, vacation, SEPD and pending days; subtracting (DAUS −
                ' DIASO) removes absences and adds DIASO back, the same net count the complement
                ' routine uses.
                DiasTrab = mConcepto.Item("DVIG").Total + mConcepto.Item("DVAC").Total + mConcepto.Item("SEPD").Total + mConcepto.Item("DPEND").Total
                DiasTrab -= mConcepto.Item("DAUS").Total - mConcepto.Item("DIASO").Total

                'Revisa si la Empresa paga la vales manual por Dia y por mes
                If mTrab.Vales_Valor <> 0 Then
                    ' Vales_Mes selects the divisor: 0 uses the calendar days of the month the
                    ' period starts in, 1 uses a flat 30. Example: 1500 per month with Vales_Mes 1
                    ' and 15 days gives 1500 / 30 × 15 = 750.
                    If mTrab.Vales_Mes = 0 Then
                        Dias_Mes = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                    End If
                    If mTrab.Vales_Mes = 1 Then
                        Dias_Mes = 30
                    End If
                    Vales = mTrab.Vales_Valor / Dias_Mes * DiasTrab

                Else
                    'Default para Seguridad S y Costos C
                    Dim BaseDiaria As Double
                    ' Without a worker-specific value, category "S" uses ValesDespensaSc over
                    ' calendar month days and every other category uses ValesDespensaCc over 30
                    ' days.
                    If mTrab.CategoriaFactor.Trim = "S" Then
                        BaseDiaria = gPARAMS02.ValesDespensaSc
                        Dias_Mes = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                    Else
                        BaseDiaria = gPARAMS02.ValesDespensaCc
                        Dias_Mes = 30
                    End If
                    Vales = BaseDiaria / Dias_Mes * DiasTrab
                End If

                ' The computed amount is first capped at LimiteDiasVales, then split: the exempt
                ' part is the lesser of the amount and the remaining exemption.
                If Vales > LimiteDiasVales Then Vales = LimiteDiasVales
                If Vales > LimiteExento_Vales Then
                    mImporteExento = LimiteExento_Vales
                Else
                    mImporteExento = Vales
                End If
            End If

            'Aplica Monto
            If Vales > 0 Then
                ' Results are written only when the amount is positive; with zero vouchers the
                ' concepts keep the totals they already had. PSGR receives the taxable part, e.g.
                ' 2000 − 1800 = 200, and d_51_ISPT_ adds PSGR into its tax base.
                mConcepto.Item("45").Total = Vales
                mConcepto.Item("45").Exento = mImporteExento
                mConcepto.Item("49").Total = mImporteExento
                mConcepto.Item("EX49").Total = mImporteExento
                mConcepto.Item("PSGR").Total += mConcepto.Item("45").Total - mConcepto.Item("45").Exento
            End If


        Catch ex As Exception
            ' A failure shows the worker key and the message and is not rethrown, so any totals
            ' written before the error remain.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the voucher complement 45A, which is fully taxable. A captured amount is prorated
    ''' by days worked, over 30 days for category "C" and over calendar month days otherwise.
    ''' Without a capture, only company "006" with category "C" gets 10% of the daily salary per day
    ''' worked, capped at the daily reference times days worked.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                ' Reset first, so an uncaptured worker outside the computed case ends with 45A at
                ' 0 rather than a value from an earlier run.
                .Item("45A").Total = 0
                mTRABAJADOR_.LoadKardexBasico()

                Dim DiasMes As Double, DiasTrab As Double, DiasAcum As Double
                Dim UMA As Double
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

                ' Same net day count as the voucher routine: DIASO is added and DAUS subtracted.
                DiasTrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasTrab -= .Item("DAUS").Total
                DiasTrab += .Item("DIASO").Total
                DiasAcum = mManuales.Item("DVIG").AcumuladoMensual + mManuales.Item("DVAC").AcumuladoMensual + mManuales.Item("SEPD").AcumuladoMensual + mManuales.Item("DPEND").AcumuladoMensual
                DiasAcum -= mManuales.Item("DAUS").AcumuladoMensual
                DiasAcum += mManuales.Item("DIASO").AcumuladoMensual
                ' Cap for the computed case: UMA or minimum wage, chosen by AplicaUma, times days
                ' worked.
                UMA = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasTrab

                If .Item("45A").Capturado = True Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        ' Example: Cap1 900 with 15 days gives 900 / 30 × 15 = 450 for category
                        ' "C"; in a 31-day month any other category gets 900 / 31 × 15 ≈ 435.48.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasTrab
                    Else
                        .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * DiasTrab
                    End If
                Else
                    If mTRABAJADOR_.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        UMA = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasTrab
                        ' Example: a daily salary of 500 gives 50 per day, 750 for 15 days,
                        ' reduced to the cap when it is higher.
                        .Item("45A").Total = (mTRABAJADOR_.SueldoDiario * 0.1) * DiasTrab
                        If .Item("45A").Total > UMA Then .Item("45A").Total = UMA

                    End If
                End If

                ' Exento is forced to 0, so Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Disability subsidy 46, computed only when Subsidio_Incap is non-zero. The first non-zero
    ''' capture decides the form: Cap1 is days paid at 40% of the daily salary, Cap2 is days at the
    ''' full daily salary, and Cap3 is a direct amount. Example: salary 400 with Cap1 5 gives 400 ×
    ''' 0.4 × 5 = 800.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR_.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Subsidio_Incap 1 makes the whole amount taxable and 2 makes it wholly
                    ' exempt; any other non-zero value leaves Exento and Gravado as they were.
                    ' With no non-zero capture the total keeps its prior value but is still
                    ' classified.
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
    ''' Net salary adjustment 50: the first non-zero of Cap1, Cap2 and Cap3 becomes the total, and
    ''' if all are zero the total keeps its prior value. The total feeds PGR1, the taxable base read
    ''' by the tax routines, and is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' The total is added rather than assigned, so it combines with the other
                ' perceptions feeding the same PGR1 base.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Infonavit refund 56B follows the same pattern as concept 50: the first non-zero capture
    ''' becomes the total, it is added to PGR1, and its exempt part is 0, so all of it is taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adjustment 890Z takes its total from Cap1 only when captured; otherwise the total is left
    ''' unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction adjustment 590Z mirrors 890Z: Cap1 becomes the total only when captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51B from perceptions 08A, 31 and 31A that carry Reglamento 86. Each amount
    ''' is spread as amount / 365 × 30.4 and added to a monthly salary; the extra tax over the
    ''' salary alone, divided by that spread, gives a rate that is applied to the full amount. A
    ''' captured 51B replaces the whole calculation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISR_Calculo1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISR_Calculo2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISR_Calculo3 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim Imp_Excento_31 As Double
            Dim Imp_Excento_31A As Double

            'Calcula Imp Prox Mes
            Dim Sueldo_Nuevo As Double
            Dim Impuesto_Nuevo As Double
            Dim Sueldo_Actual As Double
            Dim Impuesto_Actual As Double

            Dim HonorariosProxMes As Double
            Dim DiasProxMes As Double
            Dim ISRProxMes As Double
            Dim FactorProxMes As Double

            ' The baseline is 30 daily salaries, e.g. 500 × 30 = 15000. Its tax, computed once
            ' through ISR_Calculo1, is the reference every increment below is compared against.
            Sueldo_Actual = mTRABAJADOR.SueldoDiario * 30
            Imp_Excento_31 = 0
            Imp_Excento_31A = 0

            ISR_Calculo1.CalculoReglamento113SinSubsEmp_(Sueldo_Actual)

            'Prima Vacacional
            If mCon.Item("51B").Capturado = True Then
                mCon.Item("51B").Total = mCon.Item("51B").Cap1
            Else

                If mCon.Item("08A").Reglamento = 86 Then
                    HonorariosProxMes = mCon.Item("08A").Total
                    ' Example: 36500 / 365 × 30.4 = 3040 is added to the monthly salary. If that
                    ' raises the tax by 500, the rate is 500 / 3040 ≈ 0.1645 and the result is
                    ' 36500 × 0.1645 ≈ 6003.29. A zero amount gives zero spread, so the division
                    ' is skipped.
                    DiasProxMes = HonorariosProxMes / 365 * 30.4
                    Sueldo_Nuevo = Sueldo_Actual + DiasProxMes
                    ' ISR_Calculo2 is reused for each concept, and its ISPT is read immediately
                    ' after each call, before the next concept calls it again.
                    ISR_Calculo2.CalculoReglamento113SinSubsEmp_(Sueldo_Nuevo)
                    Impuesto_Nuevo = ISR_Calculo2.ISPT

                    Impuesto_Actual = ISR_Calculo1.ISPT
                    ISRProxMes = Impuesto_Nuevo - Impuesto_Actual
                    If DiasProxMes <> 0 Then
                        FactorProxMes = ISRProxMes / DiasProxMes
                        Imp_Excento_31A = HonorariosProxMes * FactorProxMes
                    Else
                        Imp_Excento_31A = 0
                    End If
                Else
                    Imp_Excento_31A = 0
                End If

                'Part. Var. P.
                If mCon.Item("31").Reglamento = 86 Then
                    ' Only the part of 31 not covered by EX31 is used; 31 and 31A add into
                    ' Imp_Excento_31, while 08A alone sets Imp_Excento_31A.
                    HonorariosProxMes = mCon.Item("31").Total - mCon.Item("EX31").Total
                    DiasProxMes = HonorariosProxMes / 365 * 30.4
                    Sueldo_Nuevo = Sueldo_Actual + DiasProxMes
                    ISR_Calculo2.CalculoReglamento113SinSubsEmp_(Sueldo_Nuevo)
                    Impuesto_Nuevo = ISR_Calculo2.ISPT

                    Impuesto_Actual = ISR_Calculo1.ISPT
                    ISRProxMes = Impuesto_Nuevo - Impuesto_Actual
                    If DiasProxMes <> 0 Then
                        FactorProxMes = ISRProxMes / DiasProxMes
                        Imp_Excento_31 += HonorariosProxMes * FactorProxMes
                    Else
                        Imp_Excento_31 += 0
                    End If
                Else
                    Imp_Excento_31 += 0
                End If

                If mCon.Item("31A").Reglamento = 86 Then
                    HonorariosProxMes = mCon.Item("31A").Total
                    DiasProxMes = HonorariosProxMes / 365 * 30.4
                    Sueldo_Nuevo = Sueldo_Actual + DiasProxMes
                    ISR_Calculo2.CalculoReglamento113SinSubsEmp_(Sueldo_Nuevo)
                    Impuesto_Nuevo = ISR_Calculo2.ISPT

                    Impuesto_Actual = ISR_Calculo1.ISPT
                    ISRProxMes = Impuesto_Nuevo - Impuesto_Actual
                    If DiasProxMes <> 0 Then
                        FactorProxMes = ISRProxMes / DiasProxMes
                        Imp_Excento_31 += HonorariosProxMes * FactorProxMes
                    Else
                        Imp_Excento_31 += 0
                    End If
                Else
                    Imp_Excento_31 += 0
                End If

                ' The sum is clamped at zero, so a drop in tax never produces a negative 51B.
                mCon.Item("51B").Total = Imp_Excento_31 + Imp_Excento_31A
                If mCon.Item("51B").Total < 0 Then mCon.Item("51B").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Funciones Comunes"

#Region "Deducciones"

    ''' <summary>
    ''' Delegates entirely to CalculaISRNominaSegunTabla with the same worker, period and concepts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes withholding on a daily basis. It builds a monthly taxable base from PGR1 and PSGR,
    ''' applies table 113 for the tax IMP1 and table 115 for the credit CRED, then splits IMP1 −
    ''' CRED into tax due 51 or a negative balance 51A. At month end it uses actual month totals and
    ''' subtracts what was already withheld or credited; otherwise it projects to DiasProyecta days
    ''' and keeps the share for the current taxable days. Month-end refund rules and captures are
    ''' applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc = Nothing
        Try
            mTrab = mTRABAJADOR
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mManuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim PGR1_ As CLS_TABLAS_IMPUESTOS
            Dim ISPT As CLS_TABLAS_IMPUESTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim BajoLimite As Double
            Dim ImpSeptimo113 As Double
            Dim mSubsidio As Double
            Dim Subsidio115 As Double
            Dim TotalRetencion As Double
            Dim DiasGrav As Double
            Dim DiasGravAC As Double
            Dim mPGR1 As Double
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta



            '*************************************************************************
            '*                CALCULO DE I.S.R. CON BASE EN DIARIOS                  *
            '* (A PARTIR DEL 1 DE JULIO DE 2009, CIRCULAR 345/09 LISR 2008)          *
            '*************************************************************************

            DiasGrav = mConcepto.Item("DVIG").Total + mConcepto.Item("SEPD").Total + mConcepto.Item("DPEND").Total + mConcepto.Item("DVAC").Total + mConcepto.Item("DIASC").Total

            ' Current taxable days exclude absences; DiasGravAC is the same count from month
            ' accumulations and serves only as part of the projection divisor.
            DiasGrav = DiasGrav - mConcepto.Item("DAUS").Total

            DiasGravAC = mManuales.Item("DVIG").AcumuladoMensual + mManuales.Item("SEPD").AcumuladoMensual + mManuales.Item("DPEND").AcumuladoMensual + mManuales.Item("DVAC").AcumuladoMensual + mManuales.Item("DIASC").AcumuladoMensual
            DiasGravAC = DiasGravAC - mManuales.Item("DAUS").AcumuladoMensual

            'ISR de Gravados = Perc + PartesVariables + FondoAhorr -Vales - PSGrav - AtrasosGrav - ImssGrav

            If mConcepto.Item("PGR1").Total + mConcepto.Item("PSGR").Total > 0 Then

                If mPer.IsMesFin Then
                    ' At month end the base is the real month income, accumulated plus current,
                    ' with no projection; with zero or negative current days it is 0.
                    mPGR1 = IIf(DiasGrav > 0, mManuales.Item("PGR1").AcumuladoMensual + mConcepto.Item("PGR1").Total + mManuales.Item("PSGR").AcumuladoMensual + mConcepto.Item("PSGR").Total, 0)

                Else
                    ' Outside month end, the month's taxable income is projected. Accumulated
                    ' plus current income is divided by accumulated plus current taxable days and
                    ' multiplied by DiasProyecta. For example, (10000 + 5000) / 30 × 30.4 = 15200.
                    ' With zero or negative days the base is 0.
                    mPGR1 = IIf(DiasGrav > 0, ((mManuales.Item("PGR1").AcumuladoMensual + mConcepto.Item("PGR1").Total + mManuales.Item("PSGR").AcumuladoMensual + mConcepto.Item("PSGR").Total) / (DiasGrav + DiasGravAC)) * DiasProyecta, 0)
                End If
                ' A non-zero capture on PGR1 replaces both the concept total and the base, and is
                ' taken as a monthly figure without projection.
                If mConcepto.Item("PGR1").Cap1 <> 0 Then
                    mConcepto.Item("PGR1").Total = mConcepto.Item("PGR1").Cap1
                    mPGR1 = mConcepto.Item("PGR1").Total
                ElseIf mConcepto.Item("PGR1").Cap2 <> 0 Then
                    mConcepto.Item("PGR1").Total = mConcepto.Item("PGR1").Cap2
                    mPGR1 = mConcepto.Item("PGR1").Total
                ElseIf mConcepto.Item("PGR1").Cap3 <> 0 Then
                    mConcepto.Item("PGR1").Total = mConcepto.Item("PGR1").Cap3
                    mPGR1 = mConcepto.Item("PGR1").Total
                End If


                ' Table lookups by base: the row from 113 gives the tariff, and the row from 115
                ' gives the CuotaFija used as the credit.
                PGR1_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
                Call CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
                ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)

                LimiteInferior = PGR1_.LimiteInferior
                CuotaFija = PGR1_.CuotaFija
                Excedente = PGR1_.Excedente / 100
                BajoLimite = mPGR1 - LimiteInferior

                ' Tariff: the excess over the lower limit times the marginal percentage, plus the
                ' fixed fee. Example: base 15200, limit 10000, 20% and fee 800 give 5200 × 0.20 +
                ' 800 = 1840.
                ImpSeptimo113 = (BajoLimite * Excedente) + CuotaFija

                '*************USAR DIRECTO EL CALCULO.***********************
                If mPer.IsMesFin Then
                    ' At month end, subtracting the month's accumulated IMP1 leaves the tax still
                    ' due this period, which can be negative. Otherwise the projected tax is
                    ' reduced to the current days, e.g. 1840 / 30.4 × 15 ≈ 907.89.
                    ImpSeptimo113 = ImpSeptimo113 - mManuales.Item("IMP1").AcumuladoMensual
                Else
                    ImpSeptimo113 = (ImpSeptimo113 / DiasProyecta) * DiasGrav
                End If

                mConcepto.Item("IMP1").Total = ImpSeptimo113

                If mConcepto.Item("IMP1").Capturado Then
                    mConcepto.Item("IMP1").Total = mConcepto.Item("IMP1").Cap1
                End If

                ' SUBS is always set to 0 here; the credit is carried in CRED instead.
                mSubsidio = 0
                mConcepto.Item("SUBS").Total = mSubsidio


                Subsidio115 = ISPT.CuotaFija
                ' The credit follows the same split: at month end the accumulated CRED is removed
                ' and the remainder is prorated by current taxable days over period days;
                ' otherwise it is scaled by current days over DiasProyecta.
                If mPer.IsMesFin Then
                    Subsidio115 = Subsidio115 - mManuales.Item("CRED").AcumuladoMensual
                    Subsidio115 = (Subsidio115 / mPer.Dias) * DiasGrav

                Else
                    Subsidio115 = (Subsidio115 / DiasProyecta) * DiasGrav
                End If
                mConcepto.Item("CRED").Total = Subsidio115

                If mConcepto.Item("CRED").Capturado Then
                    mConcepto.Item("CRED").Total = mConcepto.Item("CRED").Cap1
                End If

            Else

                'No hay Calculo Retencion
                mConcepto.Item("IMP1").Total = 0
                mConcepto.Item("SUBS").Total = 0
                mConcepto.Item("CRED").Total = 0
            End If

            ' A positive net goes to 51, and a negative net goes to 51A as a negative value; a net
            ' of exactly zero leaves both as they were.
            TotalRetencion = mConcepto.Item("IMP1").Total - mConcepto.Item("CRED").Total

            If TotalRetencion > 0 Then
                mConcepto.Item("51").Total = TotalRetencion
                mConcepto.Item("51A").Total = 0
            ElseIf TotalRetencion < 0 Then
                mConcepto.Item("51").Total = 0
                mConcepto.Item("51A").Total = TotalRetencion
            End If

            'Cuando hay Devolucion de ISR -----------------------------------------------------------------------------------------
            If mPer.IsMesFin And mConcepto.Item("PERC").Total > 0 Then

                ' Refund handling applies only at month end with perceptions. DiasAjust counts
                ' current and accumulated valid, SEPD, pending and vacation days minus absences
                ' and disability days, with DINCAP taken as its absolute value whatever its sign.
                Dim Dias_Mes As Integer = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                Dim DiasAjust As Double = 0

                DiasAjust += mConcepto.Item("DVIG").Total + mConcepto.Item("SEPD").Total + mConcepto.Item("DPEND").Total + mConcepto.Item("DVAC").Total
                DiasAjust = DiasAjust - (mConcepto.Item("DAUS").Total + (IIf(mConcepto.Item("DINCAP").Total < 0, mConcepto.Item("DINCAP").Total * -1, mConcepto.Item("DINCAP").Total)))

                DiasAjust += mManuales.Item("DVIG").AcumuladoMensual + mManuales.Item("SEPD").AcumuladoMensual + mManuales.Item("DPEND").AcumuladoMensual + mManuales.Item("DVAC").AcumuladoMensual
                DiasAjust = DiasAjust - (mManuales.Item("DAUS").AcumuladoMensual + (IIf(mManuales.Item("DINCAP").AcumuladoMensual < 0, mManuales.Item("DINCAP").AcumuladoMensual * -1, mManuales.Item("DINCAP").AcumuladoMensual)))

                'Aplica Devolucion de ISPT
                If mTrab.Aplica_Dev_ISR = True And mConcepto.Item("IMP1").Total < 0 Then
                    ' For workers with Aplica_Dev_ISR, a negative IMP1 becomes a positive refund
                    ' in 800, 51 is cleared, and 51A is the current credit prorated by DiasAjust
                    ' over calendar month days, then negated.
                    mConcepto.Item("800").Total = mConcepto.Item("IMP1").Total * -1
                    mConcepto.Item("51").Total = 0
                    mConcepto.Item("51A").Total = mConcepto.Item("CRED").Total / Dias_Mes * DiasAjust * -1
                    If mConcepto.Item("PERC").Total <= 0 Then
                        mConcepto.Item("IMP1").Total = 0
                        mConcepto.Item("CRED").Total = 0
                        mConcepto.Item("800").Total = 0
                    End If

                    'no aplica devolucion 51A
                ElseIf mTrab.Aplica_Dev_ISR = False And mConcepto.Item("IMP1").Total < 0 Then
                    ' Without refund rights, a negative IMP1 clears tax, credit, 51 and 51A, so
                    ' neither a refund nor a balance is reported.
                    mConcepto.Item("IMP1").Total = 0
                    mConcepto.Item("CRED").Total = 0
                    mConcepto.Item("51").Total = 0
                    mConcepto.Item("51A").Total = 0
                End If
            End If

            'Si hay captura
            If mConcepto.Item("51").Capturado Then
                ' Captures win over all computed values. 51A is checked after 51, so when both are
                ' captured 51A keeps its Cap1 and 51 ends at 0.
                mConcepto.Item("51").Total = mConcepto.Item("51").Cap1
                mConcepto.Item("51A").Total = 0

            End If
            If mConcepto.Item("51A").Capturado Then
                mConcepto.Item("51").Total = 0
                mConcepto.Item("51A").Total = mConcepto.Item("51A").Cap1


            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the monthly tax across the payroll runs left in the month. The current PGR1 is
    ''' multiplied by the remaining runs and added to the month's accumulated PGR1, and the month
    ''' tax and credit are computed on that base. Amounts already accumulated are subtracted, and
    ''' the remainder is divided evenly over the remaining runs.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc = Nothing
        Try
            mTrab = mTRABAJADOR
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mManuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim PGR1_ As CLS_TABLAS_IMPUESTOS
            Dim ISPT As CLS_TABLAS_IMPUESTOS

            Dim TotalRetencion As Double
            Dim mPGR1 As Double
            ' Remaining runs including the current one; e.g. 4 runs in the month with the current
            ' being run 2 leaves 3.
            Dim SecuenciasMes As Integer = mPer.SecuenciasMes - mPer.SecuenciaActual + 1

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim BajoLimite As Double
            Dim ImpSeptimo113 As Double
            Dim CredSeptimoEnero114 As Double

            ' Zero or negative counts are forced to 1, so the later divisions always have a
            ' positive divisor.
            If SecuenciasMes <= 0 Then SecuenciasMes = 1
            ' A captured PGR1 is taken as the full monthly base. Otherwise, for example, current
            ' 5000 × 3 remaining + 5000 accumulated = 20000.
            If mConcepto.Item("PGR1").Capturado Then
                mConcepto.Item("PGR1").Total = mConcepto.Item("PGR1").Cap1
                mPGR1 = mConcepto.Item("PGR1").Total
            Else
                mPGR1 = (mConcepto.Item("PGR1").Total * SecuenciasMes) + mManuales.Item("PGR1").AcumuladoMensual
            End If

            'Revisa si Existe retencion
            If mConcepto.Item("PGR1").Total > 0 Then
                ' The check above uses the current PGR1 total, so with no current taxable income
                ' nothing is withheld, even if the month has accumulations.
                PGR1_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
                Call CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
                ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)


                If mConcepto.Item("IMP1").Capturado Then
                    mConcepto.Item("IMP1").Total = mConcepto.Item("IMP1").Cap1
                Else
                    LimiteInferior = PGR1_.LimiteInferior
                    CuotaFija = PGR1_.CuotaFija
                    Excedente = PGR1_.Excedente / 100
                    BajoLimite = mPGR1 - LimiteInferior
                    ImpSeptimo113 = (BajoLimite * Excedente) + CuotaFija

                    ' Month tax minus the tax already accumulated this month; the credit below is
                    ' handled the same way with the accumulated CRED.
                    mConcepto.Item("IMP1").Total = ImpSeptimo113 - mManuales.Item("IMP1").AcumuladoMensual

                End If
                If mConcepto.Item("CRED").Capturado Then
                    mConcepto.Item("CRED").Total = mConcepto.Item("CRED").Cap1
                Else

                    CredSeptimoEnero114 = ISPT.CuotaFija
                    mConcepto.Item("CRED").Total = CredSeptimoEnero114 - mManuales.Item("CRED").AcumuladoMensual


                End If

                'Revisa si Existe Deduccion por ISPT
                mConcepto.Item("IMP1").Total = mConcepto.Item("IMP1").Total / SecuenciasMes
                ' Both IMP1 and CRED, captured or computed, are divided by the remaining runs;
                ' e.g. a remaining tax of 1200 over 3 runs gives 400 now.
                mConcepto.Item("CRED").Total = mConcepto.Item("CRED").Total / SecuenciasMes
            Else

                'No hay Calculo Retencion
                mConcepto.Item("IMP1").Total = 0
                mConcepto.Item("CRED").Total = 0
                mConcepto.Item("SUBS").Total = 0
            End If

            TotalRetencion = mConcepto.Item("IMP1").Total - mConcepto.Item("CRED").Total

            If TotalRetencion > 0 Then
                mConcepto.Item("51").Total = TotalRetencion
                mConcepto.Item("51A").Total = 0
            ElseIf TotalRetencion < 0 Then
                mConcepto.Item("51").Total = 0
                mConcepto.Item("51A").Total = TotalRetencion
            End If

            'Si hay captura
            If mConcepto.Item("51").Capturado Then
                ' Captured 51 or 51A use the first non-zero of Cap1 to Cap3 and clear the other
                ' concept. If the flag is set but all captures are zero, the computed value stays
                ' and only the other concept is cleared. 51A is checked last, so it wins when both
                ' are captured.
                If mConcepto.Item("51").Cap1 <> 0 Then
                    mConcepto.Item("51").Total = mConcepto.Item("51").Cap1
                ElseIf mConcepto.Item("51").Cap2 <> 0 Then
                    mConcepto.Item("51").Total = mConcepto.Item("51").Cap2
                ElseIf mConcepto.Item("51").Cap3 <> 0 Then
                    mConcepto.Item("51").Total = mConcepto.Item("51").Cap3
                End If
                mConcepto.Item("51A").Total = 0

            End If
            If mConcepto.Item("51A").Capturado Then
                If mConcepto.Item("51A").Cap1 <> 0 Then
                    mConcepto.Item("51A").Total = mConcepto.Item("51A").Cap1
                ElseIf mConcepto.Item("51A").Cap2 <> 0 Then
                    mConcepto.Item("51A").Total = mConcepto.Item("51A").Cap2
                ElseIf mConcepto.Item("51A").Cap3 <> 0 Then
                    mConcepto.Item("51A").Total = mConcepto.Item("51A").Cap3
                End If


                mConcepto.Item("51").Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region
#End Region


End Class
