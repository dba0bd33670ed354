' Computes special payroll concepts for one worker and period: the perceptions 45A, 46, 50, 56B
' and 890Z, the adjustment deduction 590Z, and several ways of computing income tax withholding
' (51 to withhold, 51A in favour, 51B under rule 86). Every method reads and writes entries of the
' shared concept collection by code, usually setting Total, Exento and Gravado. Captured values
' (Capturado, Cap1 to Cap3) override what is computed. Order matters: 50 and 56B add their totals
' into PGR1, which the tax methods read as the taxable base, so they must run first. The rule-86
' methods read totals of other concepts that must already be computed. Every method catches its
' own errors and shows them in a message box, which can leave partial values behind; only
' d_51_ISPT_ rethrows afterwards.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.PRONOMINA.CLASSES

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

#Region "d/p_: Conceptos Especiales Calculados"

    ''' <summary>
    ''' Concept 45A is either the captured Cap1 or, for periods whose category begins with "M", 10%
    ''' of the daily salary times the payable days. Either way it is capped at a daily reference
    ''' amount times the same days and is fully taxable. Example: SueldoDiario 500 and 13 days gives
    ''' 650; with a daily reference of 100 the cap is 1300, so 650 stands.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim pANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pPeriodo As CLS_PERIODO = mPERIODO

                ' Reset first, so that a period that is neither captured nor "M" ends at zero
                ' instead of keeping an earlier total.
                .Item("45A").Total = 0
                ' Runs before SueldoDiario is read further down, so any worker data it loads is in
                ' place for the computation.
                pTRABAJADOR.LoadKardexBasico()
                Dim DiasDelMes As Double = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
                Dim DiasTotales As Double
                Dim DiasTotalesAcumulado As Double

                DiasTotales = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                DiasTotales -= mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                DiasTotalesAcumulado = pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DPEND").AcumuladoMensual
                DiasTotalesAcumulado -= pANUALES.Item("DAUS").AcumuladoMensual + pANUALES.Item("DIASO").AcumuladoMensual

                ' Picks the daily UMA when AplicaUma is exactly "SI", otherwise the minimum-wage
                ' parameter, and scales it by the same days as the amount. IIf evaluates both
                ' arguments before choosing.
                Dim LimitabonoFaltas As Double = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasTotales
                If mCONCEPTOS.Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else
                    ' Compares only the first character of the period category.
                    If Mid(pPeriodo.Categoria, 1, 1) = "M" Then
                        .Item("45A").Total = pTRABAJADOR.SueldoDiario * DiasTotales * 0.1
                    End If
                End If
                ' The cap also applies to a captured Cap1, so a capture above the limit is cut
                ' down.
                If .Item("45A").Total > LimitabonoFaltas Then .Item("45A").Total = LimitabonoFaltas

                ' No exempt part, so the whole capped total becomes Gravado.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does nothing unless the Subsidio_Incap parameter is nonzero. The first nonzero capture picks
    ''' the formula: Cap1 days at 40% of the daily salary, Cap2 days at the full daily salary, or
    ''' Cap3 as a direct amount. Example: SueldoDiario 400 and Cap1 3 gives 480. With no capture,
    ''' Total keeps whatever it held before.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap Then
                    If .Item("46").Cap1 Then
                        .Item("46").Total = pTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 Then
                        .Item("46").Total = pTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Parameter value 1 makes the subsidy fully taxable and 2 makes it fully
                    ' exempt. Any other nonzero value computes Total but leaves Exento and Gravado
                    ' untouched.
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
    ''' The first nonzero of Cap1, Cap2 or Cap3 becomes the total. If none is set, the existing
    ''' Total is kept and still added to PGR1 below.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Adds into the taxable base PGR1 that the tax methods read, so this must run
                ' before them. Running it twice in one calculation adds the amount twice.
                .Item("PGR1").Total += .Item("50").Total

                ' Fully taxable: Exento is forced to zero, so Gravado equals Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 50: the first nonzero capture sets the total, which is added to PGR1
    ''' and treated as fully taxable. It has the same ordering requirement: it runs before the tax
    ''' methods and only once per calculation.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Accumulates into PGR1 rather than assigning, so earlier contributions to the
                ' base are kept.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value sets 890Z, taken from Cap1. Otherwise the total is left as it was.
    ''' d_51x_REGLAMENTO_86_ reads this capture to suppress its overtime tax.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction counterpart of 890Z: Cap1 is used only when 590Z is marked captured.
    ''' d_51x_REGLAMENTO_86_ also checks it.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B, the tax on concepts 08A, 31 (net of EX31) and 31A whose Reglamento is 86. For
    ''' each such concept, a monthly share of the amount is added to the monthly salary and the
    ''' schedule tax is recomputed. The extra tax divided by that share gives an equivalent rate,
    ''' which is then applied to the full amount. A captured 51B replaces all of this with Cap1.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pc As CLS_COLLECTION_CONCEPTOS
        Dim DiasdelMes As Double
        Dim SalarioDiario As Double
        Dim Reglamento86 As Double
        Dim Reglamento86EX As Double
        Dim Importe As Double
        Dim Dias86 As Double
        Dim SD86 As Double
        Dim ISpt86 As Double
        Dim DiferenciaIsr As Double
        Dim TasaEquivalente As Double
        Dim Impuesto As Double
        Dim ImpuestoA As Double
        Dim ISRReglamento113ObjNoSub As New CLS_IMPUESTOS
        Dim ISRReglamento113ObjNoSub86 As New CLS_IMPUESTOS
        Dim ISRReglamentoIsrPTU As New CLS_IMPUESTOS
        Try
            pc = mCONCEPTOS
            DiasdelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly salary, 30 times the daily salary, despite the variable name. It is the base
            ' against which each extra tax is measured.
            SalarioDiario = mTRABAJADOR.SueldoDiario * 30
            Reglamento86 = 0
            ImpuestoA = 0

            ' Baseline tax on salary alone. It is computed even when 51B is captured, and every
            ' concept below subtracts it.
            ISRReglamento113ObjNoSub.CalculoReglamento113SinSubsEmp_(SalarioDiario)

            If pc.Item("51B").Capturado Then
                pc.Item("51B").Total = pc.Item("51B").Cap1
            Else

                If pc.Item("08A").Reglamento = 86 Then
                    Reglamento86EX = pc.Item("08A").Total
                    ' Monthly share of an annual amount. Example: 3650 / 365 × 30.4 = 304, so the
                    ' tax is recomputed on salary + 304.
                    Dias86 = Reglamento86EX / 365 * 30.4
                    SD86 = SalarioDiario + Dias86
                    ISRReglamento113ObjNoSub86.CalculoReglamento113SinSubsEmp_(SD86)
                    ISpt86 = ISRReglamento113ObjNoSub86.ISPT - ISRReglamento113ObjNoSub.ISPT
                    If Dias86 Then
                        TasaEquivalente = (ISpt86 / Dias86)
                        ImpuestoA = Reglamento86EX * TasaEquivalente
                    Else
                        ImpuestoA = 0
                    End If
                Else
                    ImpuestoA = 0
                End If

                If pc.Item("31").Reglamento = 86 Then
                    ' Only the part of 31 above the exempt amount EX31 is taxed.
                    Reglamento86EX = pc.Item("31").Total - pc.Item("EX31").Total
                    Dias86 = Reglamento86EX / 365 * 30.4
                    SD86 = SalarioDiario + Dias86
                    ' The same object is reused for each concept. Each call recomputes ISPT before
                    ' it is read, so earlier concepts do not leak into later ones.
                    ISRReglamento113ObjNoSub86.CalculoReglamento113SinSubsEmp_(SD86)
                    ISpt86 = ISRReglamento113ObjNoSub86.ISPT - ISRReglamento113ObjNoSub.ISPT
                    If Dias86 Then
                        TasaEquivalente = (ISpt86 / Dias86)
                        Reglamento86 += Reglamento86EX * TasaEquivalente
                    Else
                        Reglamento86 += 0
                    End If
                Else
                    Reglamento86 += 0
                End If

                If pc.Item("31A").Reglamento = 86 Then
                    Reglamento86EX = pc.Item("31A").Total
                    Dias86 = Reglamento86EX / 365 * 30.4
                    SD86 = SalarioDiario + Dias86
                    ISRReglamento113ObjNoSub86.CalculoReglamento113SinSubsEmp_(SD86)
                    ISpt86 = ISRReglamento113ObjNoSub86.ISPT - ISRReglamento113ObjNoSub.ISPT
                    If Dias86 Then
                        TasaEquivalente = (ISpt86 / Dias86)
                        Reglamento86 += Reglamento86EX * TasaEquivalente
                    Else
                        Reglamento86 += 0
                    End If
                Else
                    Reglamento86 += 0
                End If
                ' Sum of the three contributions, never below zero.
                pc.Item("51B").Total = Reglamento86 + ImpuestoA
                If pc.Item("51B").Total < 0 Then pc.Item("51B").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole table-based tax to CalculaISRNominaSegunTabla and only adds the error
    ''' message.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Monthly tax with a month-end adjustment. Mid-month, the month's taxable income is projected
    ''' from the days worked and the tax is prorated back to those days. At month end, the real
    ''' monthly total is taxed and what was already withheld is subtracted. The net of tax (IMP1)
    ''' and employment credit (CRED) goes to 51 when positive and to 51A when negative, followed by
    ''' a month-end refund adjustment and manual captures.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            pTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim pc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPeriodo As CLS_PERIODO = mPERIODO
                Dim pAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim dias As Double = gPARAMS02.DiasProyecta
                Dim ISPT_Acumulado As Double
                Dim CreditoSalarioAcumulado As Double
                Dim ImporteLimiteInferior As Double
                Dim ImporteCuotaFija As Double
                Dim ImporteExcedente As Double
                Dim ImporteExcedenteTotal As Double
                Dim ImporteCreditoSalarioTotal As Double
                Dim ISPT_Mes As Double
                Dim CS_Mes As Double
                Dim BaseMes As Double
                Dim DiasCal As Double
                Dim DiasGravablesIMSS As Double
                Dim Tcreditos As CLS_TABLAS_IMPUESTOS

                ' Days that count in this period: validity, separation, pending, vacation and
                ' DIASC days, minus absences.
                DiasCal = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasCal -= .Item("DAUS").Total

                DiasGravablesIMSS = pAnuales.Item("DVIG").AcumuladoMensual + pAnuales.Item("SEPD").AcumuladoMensual + pAnuales.Item("DPEND").AcumuladoMensual + pAnuales.Item("DVAC").AcumuladoMensual + pAnuales.Item("DIASC").AcumuladoMensual
                DiasGravablesIMSS -= pAnuales.Item("DAUS").AcumuladoMensual

                ' With no taxable perceptions, IMP1, SUBS and CRED are zeroed in the Else branch,
                ' and the zero difference then leaves 51 and 51A as they were.
                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then

                    ' Month-end base is the accumulated monthly income plus this period. Example
                    ' mid-month: accumulated 0, current 7500, DiasCal 15 and DiasProyecta 30.4
                    ' gives 7500/15×30.4 = 15200. When DiasCal is not positive, the base is zero.
                    If pPeriodo.IsMesFin Then
                        BaseMes = IIf(DiasCal > 0, (pAnuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + pAnuales.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                    Else
                        BaseMes = IIf(DiasCal > 0, (((pAnuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + pAnuales.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DiasCal) * dias), 0)
                    End If

                    ' A capture on PGR1 becomes the monthly base directly, without the per-day
                    ' projection above.
                    If .Item("PGR1").Cap1 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        BaseMes = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        BaseMes = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        BaseMes = .Item("PGR1").Total
                    End If

                    Dim tISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMes)
                    Dim tSUBS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMes)
                    Tcreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMes)

                    ImporteLimiteInferior = tISR.LimiteInferior
                    ImporteCuotaFija = tISR.CuotaFija
                    ImporteExcedente = tISR.Excedente / 100

                    ' Schedule tax: (base − lower limit) × rate% + fixed fee. Example: base 15200,
                    ' lower limit 10000, rate 20 and fee 1000 gives 2040.
                    ImporteExcedenteTotal = (BaseMes - ImporteLimiteInferior) * ImporteExcedente + ImporteCuotaFija

                    ' At month end, tax already withheld this month is subtracted. Mid-month, the
                    ' projected monthly tax is scaled to the period's days, e.g. 2040/30.4×15 ≈
                    ' 1006.6.
                    If pPeriodo.IsMesFin Then
                        ISPT_Mes = ImporteExcedenteTotal - pAnuales.Item("IMP1").AcumuladoMensual
                    Else
                        ISPT_Mes = ImporteExcedenteTotal / dias * DiasCal
                    End If
                    .Item("IMP1").Total = ISPT_Mes
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    .Item("SUBS").Total = 0


                    ' Employment credit is the fixed fee of table 115 for the same base. At month
                    ' end, the credit already granted is removed, the remainder is spread per
                    ' period day and multiplied by the days worked. Mid-month it is prorated like
                    ' the tax.
                    ImporteCreditoSalarioTotal = Tcreditos.CuotaFija

                    If pPeriodo.IsMesFin Then
                        ImporteCreditoSalarioTotal = ImporteCreditoSalarioTotal - pAnuales.Item("CRED").AcumuladoMensual
                        ImporteCreditoSalarioTotal /= pPeriodo.Dias
                        ImporteCreditoSalarioTotal = ImporteCreditoSalarioTotal * DiasCal
                    Else
                        ImporteCreditoSalarioTotal = ImporteCreditoSalarioTotal / dias * DiasCal
                    End If
                    .Item("CRED").Total = ImporteCreditoSalarioTotal
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If


                ' When the difference is exactly zero, neither branch runs, so 51 and 51A keep
                ' their earlier values.
                Dim Dif As Double = .Item("IMP1").Total - .Item("CRED").Total


                If Dif > 0 Then
                    ' Isr  general
                    .Item("51").Total = Dif
                    .Item("51A").Total = 0
                ElseIf Dif < 0 Then
                    ' ISR a favor sin cargar al recibo
                    .Item("51").Total = 0
                    .Item("51A").Total = Dif
                End If

                'Retención desde el 3er al 22 mayo de 2014 por aplicación de dias a favos
                If pPeriodo.IsMesFin And .Item("PERC").Total > 0 Then
                    ' DiasMes is the calendar length of the period's month. DiasCalculo is days in
                    ' the month so far, current plus accumulated, less absences and incapacity
                    ' days. Incapacity is taken as an absolute value whatever its sign.
                    Dim DiasMes As Integer = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
                    Dim DiasCalculo As Double = 0

                    DiasCalculo += (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total)
                    DiasCalculo = DiasCalculo - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    DiasCalculo += (pAnuales.Item("DVIG").AcumuladoMensual + pAnuales.Item("SEPD").AcumuladoMensual + pAnuales.Item("DPEND").AcumuladoMensual + pAnuales.Item("DVAC").AcumuladoMensual)
                    DiasCalculo = DiasCalculo - (pAnuales.Item("DAUS").AcumuladoMensual + IIf(pAnuales.Item("DINCAP").AcumuladoMensual < 0, pAnuales.Item("DINCAP").AcumuladoMensual * -1, pAnuales.Item("DINCAP").AcumuladoMensual))


                    ' For workers with Aplica_Dev_ISR and a negative month-end tax, the excess
                    ' becomes the positive concept 800, and 51A gets the credit prorated to days
                    ' worked. Example: CRED 300, DiasMes 30 and DiasCalculo 28 gives 51A = −280.
                    If pTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / DiasMes * DiasCalculo) * -1

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not pTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captures override everything above. 51A is checked last, so if both are
                ' captured, 51A keeps Cap1 and 51 ends at zero.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With
        Catch ex As Exception
            ' After showing the message, the exception is rethrown, so the caller sees the
            ' failure. This is the only method in the region that does so.
            MessageBox.Show("d_51_ISR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Spreads the remaining monthly tax evenly over the periods still left in the month. The base
    ''' is this period's PGR1 repeated for the remaining periods plus what was already earned. The
    ''' tax and credit already applied this month are subtracted, and the balances are divided by
    ''' the periods remaining.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTrabajador As CLS_TRABAJADORc
        Try
            pTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim pc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPeriodo As CLS_PERIODO = mPERIODO
                Dim pAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim ImporteLimiteInferior As Double
                Dim ImporteCuotaFija As Double
                Dim ImporteExcedente As Double
                Dim ImporteExcedenteTotal As Double
                Dim ImporteCreditoSalarioTotal As Double
                Dim ISPT_Mes As Double
                Dim CS_Mes As Double
                Dim BaseMes As Double
                Dim Dif As Double
                Dim tISR As CLS_TABLAS_IMPUESTOS
                Dim tSUBS As CLS_TABLAS_IMPUESTOS
                Dim Tcreditos As CLS_TABLAS_IMPUESTOS
                ' Remaining periods including the current one, forced to at least 1 to avoid
                ' dividing by zero. Example: SecuenciasMes 4 and SecuenciaActual 2 gives 3.
                Dim DiasProyectados As Integer = pPeriodo.SecuenciasMes - pPeriodo.SecuenciaActual + 1
                If DiasProyectados <= 0 Then DiasProyectados = 1

                ' A captured PGR1 is taken as the full monthly base. Otherwise, e.g. PGR1 3000
                ' over 3 periods plus 3000 accumulated gives 12000.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseMes = .Item("PGR1").Total
                Else
                    BaseMes = ((.Item("PGR1").Total * DiasProyectados) + pAnuales.Item("PGR1").AcumuladoMensual)
                End If

                ' Tested after the capture, so a captured positive PGR1 enables the tax even when
                ' the computed one was zero.
                If .Item("PGR1").Total > 0 Then


                    tISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMes)
                    tSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMes)
                    Tcreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMes)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        ImporteLimiteInferior = tISR.LimiteInferior
                        ImporteCuotaFija = tISR.CuotaFija
                        ImporteExcedente = tISR.Excedente / 100
                        ImporteExcedenteTotal = (BaseMes - ImporteLimiteInferior) * ImporteExcedente + ImporteCuotaFija
                        ' Monthly schedule tax minus tax already withheld this month. This is the
                        ' balance still owed.
                        .Item("IMP1").Total = ImporteExcedenteTotal - pAnuales.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ImporteCreditoSalarioTotal = Tcreditos.CuotaFija
                        .Item("CRED").Total = ImporteCreditoSalarioTotal - pAnuales.Item("CRED").AcumuladoMensual
                    End If
                    ' Both IMP1 and CRED are divided by the remaining periods, including captured
                    ' values, so a capture is treated as a monthly balance too.
                    .Item("IMP1").Total /= DiasProyectados
                    .Item("CRED").Total /= DiasProyectados

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' A zero difference leaves 51 and 51A unchanged, as in d_51_ISPT_.
                Dif = .Item("IMP1").Total - .Item("CRED").Total
                If Dif > 0 Then
                    ' Isr  general
                    .Item("51").Total = Dif
                    .Item("51A").Total = 0
                ElseIf Dif < 0 Then
                    ' ISR a favor sin cargar al recibo
                    .Item("51").Total = 0
                    .Item("51A").Total = Dif
                End If

                ' The first nonzero of Cap1 to Cap3 wins. A captured 51 zeroes 51A, and a captured
                ' 51A, applied afterwards, zeroes 51.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax with a separate subsidy. The period's taxable income is scaled to a month of 30.4166
    ''' days, and tax, subsidy and credit come from tables 113, 114 and 115. Each is scaled back to
    ''' the period's days, and the withholding is IMP1 minus SUBS and CRED.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTrabajador As CLS_TRABAJADORc
        Try
            pTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim pc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPeriodo As CLS_PERIODO = mPERIODO
                Dim dias As Double = gPARAMS02.DiasProyecta
                ' Overwrites the parameter just read, so the projection always uses 30.4166 days.
                dias = 30.4166
                Dim ImporteLimiteInferior As Double
                Dim ImporteCuotaFija As Double
                Dim ImporteExcedente As Double
                Dim ImporteExcedenteTotal As Double
                Dim ImporteLimiteInferiorSub As Double
                Dim ImporteCuotaFijaSub As Double
                Dim ImporteExcedenteSub As Double
                Dim CreditoSalarioAcumulado As Double
                Dim ImporteCreditoSalarioTotal As Double
                Dim CS_Mes As Double
                Dim DifCredito As Double
                Dim DiasMes As Double
                Dim BaseMes As Double
                Dim ImporteSub As Double
                Dim DifSubsidio As Double
                Dim DifNoSub As Double
                Dim Dif As Double
                Dim tISR As CLS_TABLAS_IMPUESTOS
                Dim tSUBS As CLS_TABLAS_IMPUESTOS
                Dim Tcreditos As CLS_TABLAS_IMPUESTOS


                ' If DNOM plus DPEND is zero, the monthly base is taken as zero.
                DiasMes = .Item("DNOM").Total + .Item("DPEND").Total
                ' Example: PGR1 7000 over 15 days gives 7000/15×30.4166 ≈ 14194.
                BaseMes = IIf(DiasMes > 0, (.Item("PGR1").Total / DiasMes) * dias, 0)
                ' A captured PGR1 replaces the total, but it is still treated as the period amount
                ' and scaled to a month the same way.
                If .Item("PGR1").Cap1 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseMes = IIf(DiasMes > 0, (.Item("PGR1").Total / DiasMes) * dias, 0)
                ElseIf .Item("PGR1").Cap2 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    BaseMes = IIf(DiasMes > 0, (.Item("PGR1").Total / DiasMes) * dias, 0)
                ElseIf .Item("PGR1").Cap3 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    BaseMes = IIf(DiasMes > 0, (.Item("PGR1").Total / DiasMes) * dias, 0)
                End If

                tISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMes)
                tSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMes)
                Tcreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMes)

                ImporteLimiteInferior = tISR.LimiteInferior
                ImporteCuotaFija = tISR.CuotaFija
                ImporteExcedente = tISR.Excedente / 100
                ImporteExcedenteTotal = (BaseMes - ImporteLimiteInferior) * ImporteExcedente + ImporteCuotaFija
                ' Monthly tax scaled back to the period's DNOM+DPEND days.
                .Item("IMP1").Total = (ImporteExcedenteTotal) / dias * DiasMes

                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                ImporteLimiteInferiorSub = tSUBS.LimiteInferior
                ImporteCuotaFijaSub = tSUBS.CuotaFija
                ImporteExcedenteSub = tSUBS.Excedente / 100
                ' The subsidy term uses the tax table rate times the subsidy table rate, plus the
                ' subsidy fee. FactorSubcidio then splits it: SUBS receives the factored part and
                ' SUBN the rest. Example: with a factor of 0.5 they are equal halves.
                ImporteSub = ((BaseMes - ImporteLimiteInferiorSub) * ImporteExcedente * ImporteExcedenteSub + ImporteCuotaFijaSub) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = ImporteSub / dias * DiasMes
                .Item("SUBN").Total = ((BaseMes - ImporteLimiteInferiorSub) * ImporteExcedente * ImporteExcedenteSub + ImporteCuotaFijaSub - ImporteSub) / dias * DiasMes


                ImporteCreditoSalarioTotal = Tcreditos.CuotaFija
                .Item("CRED").Total = ImporteCreditoSalarioTotal / dias * DiasMes
                ' CRED captures are taken whenever a Cap value is nonzero, without checking
                ' Capturado.
                If .Item("CRED").Cap1 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Unlike the other tax methods, a zero difference goes to the Else branch and sets
                ' both 51 and 51A to zero.
                Dif = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If Dif > 0 Then
                    ' Isr  general
                    .Item("51").Total = Dif
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = Dif
                End If

                ' A 51 capture needs the Capturado flag and does not clear 51A.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                ' The 51A captures apply whenever a Cap value is nonzero, whatever Capturado says,
                ' and leave 51 as computed.
                If .Item("51A").Cap1 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B for concepts 30 and 21 (each net of its exempt counterpart) and 29 when their
    ''' Reglamento is 86. It uses the same equivalent-rate method as d_51x_REGLAMENTO_86_PTU_ with a
    ''' 30-day share. In special periods that are not Especial2, it then clears the ordinary tax
    ''' concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pc As CLS_COLLECTION_CONCEPTOS
        Dim SalarioDiario As Double
        Dim Reglamento86EX As Double
        Dim Reglamento86Primas As Double
        Dim Reglamento86Vales As Double
        Dim Reglamento86TQ As Double
        Dim Importe As Double
        Dim Dias86 As Double
        Dim SD86 As Double
        Dim ISpt86 As Double
        Dim DiferenciaIsr As Double
        Dim TasaEquivalente As Double
        Dim Impuesto As Double
        Dim ISRReglamento113ObjNoSub As New CLS_IMPUESTOS
        Dim ISRReglamento113ObjNoSub86 As New CLS_IMPUESTOS
        Dim ISRReglamentoIsrPTU As New CLS_IMPUESTOS
        Dim DiasReg86 As Integer
        Try
            pc = mCONCEPTOS
            Reglamento86TQ = 0
            Reglamento86Primas = 0
            Reglamento86Vales = 0
            DiasReg86 = 30
            ' Monthly salary at 30 days, the baseline against which each extra tax is measured.
            SalarioDiario = mTRABAJADOR.SueldoDiario * DiasReg86

            ISRReglamento113ObjNoSub.CalculoReglamento113SinSubsEmp_(SalarioDiario)

            If pc.Item("30").Reglamento = 86 Then ' Tiempo Extra Dobles
                If pc.Item("51B").Capturado Then
                    Reglamento86Primas = pc.Item("51B").Cap1
                Else
                    Reglamento86EX = pc.Item("30").Total - pc.Item("EX30").Total
                    ' Monthly share over 30 days. Example: 7300 / 365 × 30 = 600, so the tax is
                    ' recomputed on salary + 600.
                    Dias86 = Reglamento86EX / 365 * DiasReg86
                    SD86 = SalarioDiario + Dias86
                    ISRReglamento113ObjNoSub86.CalculoReglamento113SinSubsEmp_(SD86)
                    ISpt86 = ISRReglamento113ObjNoSub86.ISPT - ISRReglamento113ObjNoSub.ISPT
                    If Dias86 Then
                        TasaEquivalente = (ISpt86 / Dias86)
                        Reglamento86Primas = Reglamento86EX * TasaEquivalente
                    Else
                        Reglamento86Primas = 0
                    End If

                    ' A nonzero captured adjustment in 890Z or 590Z drops the concept-30 tax to
                    ' zero.
                    If (pc.Item("890Z").Capturado Or pc.Item("590Z").Capturado) And _
                        (pc.Item("890Z").Cap1 <> 0 Or pc.Item("590Z").Cap1 <> 0) Then
                        Reglamento86Primas = 0
                    End If
                End If
            Else
                Reglamento86Primas = 0
            End If

            If pc.Item("21").Reglamento = 86 Then ' Tiempo Extra Dobles
                Reglamento86EX = pc.Item("21").Total - pc.Item("EX21").Total
                Dias86 = Reglamento86EX / 365 * DiasReg86
                SD86 = SalarioDiario + Dias86
                ' Concepts 21 and 29 share this object. Each call recomputes ISPT before it is
                ' read.
                ISRReglamentoIsrPTU.CalculoReglamento113SinSubsEmp_(SD86)
                ISpt86 = ISRReglamentoIsrPTU.ISPT - ISRReglamento113ObjNoSub.ISPT
                If Dias86 Then
                    TasaEquivalente = (ISpt86 / Dias86)
                    Reglamento86Vales = Reglamento86EX * TasaEquivalente
                Else
                    Reglamento86Vales = 0
                End If
            Else
                Reglamento86Vales = 0
            End If

            If pc.Item("29").Reglamento = 86 Then ' Ajuste vacaciones
                Reglamento86EX = pc.Item("29").Total
                Dias86 = Reglamento86EX / 365 * DiasReg86
                SD86 = SalarioDiario + Dias86
                ISRReglamentoIsrPTU.CalculoReglamento113SinSubsEmp_(SD86)
                ISpt86 = ISRReglamentoIsrPTU.ISPT - ISRReglamento113ObjNoSub.ISPT
                If Dias86 Then
                    TasaEquivalente = (ISpt86 / Dias86)
                    Reglamento86TQ = Reglamento86EX * TasaEquivalente
                Else
                    Reglamento86TQ = 0
                End If
            Else
                Reglamento86TQ = 0
            End If
            ' A capture on 51B overrides the sum. Otherwise the sum of the three parts is floored
            ' at zero.
            If pc.Item("51B").Capturado Then
                pc.Item("51B").Total = pc.Item("51B").Cap1
            Else
                pc.Item("51B").Total = Reglamento86Primas + Reglamento86Vales + Reglamento86TQ
                If pc.Item("51B").Total < 0 Then pc.Item("51B").Total = 0
            End If

            ' In special periods that are not Especial2, the ordinary withholding, in-favour
            ' amount, tax and credit are zeroed. This must run after the ordinary tax methods for
            ' the zeroing to remain.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                pc.Item("51A").Total = 0
                pc.Item("51").Total = 0
                pc.Item("IMP1").Total = 0
                pc.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
