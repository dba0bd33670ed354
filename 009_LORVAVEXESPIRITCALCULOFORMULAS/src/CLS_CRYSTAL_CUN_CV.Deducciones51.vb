' Computes payroll tax concepts keyed by codes such as 51, 51A to 51J, IMP1, SUBS, SUBN and CRED,
' reading and writing Total, Exento, Gravado and the captured values Cap1 to Cap3 on items of the
' shared mCONCEPTOS collection. A recurring rule lets captured values win over computed ones: the
' first nonzero of Cap1, Cap2 and Cap3 replaces Total, sometimes only when Capturado is set. The
' projection method scales a period's taxable amount up to a month, looks up three tax tables, and
' scales the results back down to the period. The regulation 86 and regulation 79 methods instead
' derive a rate from CalculoReglamento113SinSubsEmp_ on a monthly salary. Because the methods
' share items, call order matters: d_51F_IVA_RETENIDO_ reads the 51J total that
' d_51J_IVA_CAUSADO_HONORARIOS_ writes, and d_51x_REGLAMENTO_86_ zeroes totals that d_51_ISPT_SA_
' writes. Every method catches its own exceptions and shows them in a message box without
' rethrowing, so totals written before a failure stay in place.
Option Explicit On
Option Strict Off

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CALCULO
Imports LORVAVEX.ESPIRIT.BD.COMUN

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Passes every argument unchanged to CalculaISRNominaIncisoCMixto and only adds error
    ''' handling: a failure is reported with this method's name as prefix and is not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

            'ISR Nominas   CICloS Temporlaes
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the period's taxable amount PGR1 to a monthly figure and applies the monthly tax,
    ''' subsidy and credit tables to it. Each result is scaled back by the daily base, and the net
    ''' is split into 51 when positive or 51A otherwise. Results land in IMP1, SUBS, SUBN, CRED, 51
    ''' and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc

        Try
            ' Kept in its own variable so the catch block can name the employee by Clave in the
            ' error message.
            mTrab = mTRABAJADOR
            With mCONCEPTOS
                Dim LimiteInferior, CuotaFija, Excedente As Double
                Dim LimiteInferiorSUBS, CuotaFijaSUBS, ExcedenteSUBS As Double
                Dim CuotaFijaCREDITO As Double

                Dim TotalIsptMen As Double
                Dim SUBS As Double
                Dim IsptAjusteAnual As Double
                Dim factor As Double
                Dim factor30 As Double
                Dim SalBaseCotizacionDiario As Double

                Dim TablaMes As CLS_TABLAS_IMPUESTOS
                Dim TablaSubs As CLS_TABLAS_IMPUESTOS
                Dim TablaCredito As CLS_TABLAS_IMPUESTOS
                factor30 = gPARAMS02.DiasProyecta
                ' From here on factor30 is 30.4166, the month length used both to project the
                ' period amount up and to scale the monthly results back down.
                factor30 = 30.4166

                ' Example: a PGR1 total of 3000, with DNOM plus DPEND summing to 15, gives factor
                ' = 3000 / 15 * 30.4166 = 6083.32, the monthly projection that selects the table
                ' rows.
                SalBaseCotizacionDiario = .Item("DNOM").Total + .Item("DPEND").Total
                ' A zero daily base does not throw, because Double division gives Infinity or NaN,
                ' so the factor is set to zero before the table lookups in that case.
                factor = .Item("PGR1").Total / SalBaseCotizacionDiario * factor30

                ' A captured PGR1 value replaces the period amount, taking the first nonzero of
                ' Cap1, Cap2 and Cap3 without checking Capturado. It is written back into
                ' PGR1.Total, so later readers of that concept see the override, and the factor is
                ' recomputed from it.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    factor = .Item("PGR1").Total / SalBaseCotizacionDiario * factor30
                Else
                    If .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        factor = .Item("PGR1").Total / SalBaseCotizacionDiario * factor30
                    Else
                        If .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            factor = .Item("PGR1").Total / SalBaseCotizacionDiario * factor30
                        End If
                    End If
                End If
                If SalBaseCotizacionDiario = 0 Then factor = 0
                ' All three tables are looked up with the same projected factor. LimiteInferior,
                ' CuotaFija and Excedente are read from the first two, and only CuotaFija from the
                ' third.
                TablaMes = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(factor)
                TablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(factor)
                TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(factor)
                With TablaMes
                    LimiteInferior = .LimiteInferior
                    CuotaFija = .CuotaFija
                    ' Excedente arrives as a percent, hence the division by 100. Continuing the
                    ' example with LimiteInferior 5000, CuotaFija 300 and Excedente 10, the
                    ' monthly tax is (6083.32 - 5000) * 0.10 + 300 = 408.33.
                    Excedente = .Excedente / 100
                    TotalIsptMen = (factor - LimiteInferior) * Excedente + CuotaFija
                End With

                ' Scales the monthly tax back to the period: 408.33 / 30.4166 * 15 gives about
                ' 201.37 for IMP1.
                .Item("IMP1").Total = TotalIsptMen / factor30 * SalBaseCotizacionDiario

                ' Unlike PGR1 and CRED, IMP1 takes a captured value only when Capturado is set,
                ' again choosing the first nonzero of Cap1, Cap2 and Cap3.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        If .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        Else
                            If .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If
                    End If
                End If

                'AUMENTA CREDITO MENSUAL
                With TablaSubs
                    LimiteInferiorSUBS = .LimiteInferior
                    CuotaFijaSUBS = .CuotaFija
                    ExcedenteSUBS = .Excedente / 100
                    ' The subsidy multiplies the excess over the subsidy table's lower limit by
                    ' both percentages, Excedente from the monthly table and ExcedenteSUBS, then
                    ' adds CuotaFijaSUBS and applies gPARAMS02.FactorSubcidio to the sum.
                    SUBS = ((factor - LimiteInferiorSUBS) * Excedente * ExcedenteSUBS + CuotaFijaSUBS) * gPARAMS02.FactorSubcidio
                End With

                .Item("SUBS").Total = SUBS / factor30 * SalBaseCotizacionDiario
                ' SUBN gets the part of the same amount that FactorSubcidio left out, scaled the
                ' same way, so SUBS plus SUBN equals the full amount before the factor. With a
                ' full amount of 100 and a factor of 0.8, SUBS gets 80 and SUBN 20 before period
                ' scaling.
                .Item("SUBN").Total = ((factor - LimiteInferiorSUBS) * Excedente * ExcedenteSUBS + CuotaFijaSUBS - SUBS) / factor30 * SalBaseCotizacionDiario

                With TablaCredito
                    CuotaFijaCREDITO = .CuotaFija
                End With

                'TOTAL DE ISR A RETENER
                .Item("CRED").Total = CuotaFijaCREDITO / factor30 * SalBaseCotizacionDiario

                ' CRED is the credit table's fixed quota scaled to the period. Like PGR1, it is
                ' overridden by the first nonzero captured value with no Capturado check.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    If .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    Else
                        If .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    End If
                End If

                ' The net uses the totals as they stand after overrides, so a captured IMP1 or
                ' CRED changes the result. Example: IMP1 200, SUBS 150 and CRED 80 give -30.
                TotalIsptMen = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                IsptAjusteAnual = TotalIsptMen
                ' A positive net goes to 51 and clears 51A. A zero or negative net clears 51 and
                ' stores the net, still negative, in 51A, so -30 leaves 51 at 0 and 51A at -30.
                If IsptAjusteAnual > 0 Then
                    .Item("51").Total = IsptAjusteAnual
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = IsptAjusteAnual
                End If

                ' 51 takes a captured value only when Capturado is set, while 51A below takes the
                ' first nonzero Cap regardless of Capturado.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    Else
                        If .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        Else
                            If .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                    End If
                End If

                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                Else
                    If .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    Else
                        If .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            ' The error message carries the employee key and is not rethrown, so any concepts
            ' written before the failure keep their values.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B from up to three components, each used only when its concept's Reglamento is
    ''' 86: concept 30 less EX30, concept 21 less EX21, and concept 29. For each, a thirty-day share
    ''' of the amount is added to thirty days of daily salary. The extra tax divided by that share
    ''' gives a rate, which is applied to the whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISPTPRIMADOMINICAL, ISPTSUELDO, ISPTIND, ISPTPTU As Double
        Dim gSD30 As Double
        Dim gSD30DEL1, gSD30DEL1Prov, gISPT_30DEL1 As Double
        Dim AnualSobre30, AnualSobre30Prov As Double
        Dim Prima, PrimaProv As Double
        Dim Prov1, Prov2 As Double
        Dim DiasaAnual As Integer
        ' Separate tax objects keep the salary-only result in IMPUESTO valid while the others are
        ' recalculated with each component added.
        Dim IMPUESTO As New CLS_IMPUESTOS
        Dim IMPUESTO30 As New CLS_IMPUESTOS
        Dim IMPUESTO30x1 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                ISPTPRIMADOMINICAL = 0
                ISPTSUELDO = 0
                ISPTIND = 0
                ISPTPTU = 0

                DiasaAnual = 30
                gSD30 = mTRABAJADOR.SueldoDiario * DiasaAnual
                ' Tax on thirty days of salary alone. Each component subtracts this ISPT from the
                ' tax on salary plus its share, so the difference is the tax that share adds.
                IMPUESTO.CalculoReglamento113SinSubsEmp_(gSD30)


                'INDEMNIZACION
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B skips this calculation; its Cap1 also becomes the 51B total
                    ' at the end of the method.
                    If .Item("51B").Capturado Then
                        ISPTIND = .Item("51B").Cap1
                    Else
                        AnualSobre30 = .Item("30").Total - .Item("EX30").Total
                        ' Worked example: with AnualSobre30 at 36500, the share is 36500 / 365 *
                        ' 30 = 3000. If the tax rises from 200 to 650 when the share is added, the
                        ' rate is 450 / 3000 = 0.15 and ISPTIND is 36500 * 0.15 = 5475.
                        Prima = AnualSobre30 / 365 * DiasaAnual
                        gSD30DEL1 = gSD30 + Prima
                        IMPUESTO30.CalculoReglamento113SinSubsEmp_(gSD30DEL1)

                        gISPT_30DEL1 = IMPUESTO30.ISPT - IMPUESTO.ISPT
                        ' A zero share would divide by zero, so the component is set to zero
                        ' instead.
                        If Prima <> 0 Then
                            Prov1 = (gISPT_30DEL1 / Prima)
                            ISPTIND = AnualSobre30 * Prov1
                        Else
                            ISPTIND = 0
                        End If

                        '05/03/2007
                        'SI SE CAPTURA EL ISR DE PRIM DOMINICAL Y 
                        'GRAVADO PRIMA DOMINICAL LIQUIDACION.. SE CONFIAMOS 
                        'LA 30 GRAVADA DE INDEMNIZACIONES DE PERIODOS ANTERIORES
                        'CON LA PRIMA DOMINICAL DE LIQUIDACION DEL RETROACTIVO
                        'EN OTRAS PALABRAS EL RETRO SOLO PRODUCE ISR DE INDEMNIZACIONES SI NO SE
                        'CAPTURO ISR DE PRIMA DOMINICAL
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then ISPTIND = 0

                    End If
                Else
                    ISPTIND = 0
                End If

                'PTU
                If .Item("21").Reglamento = 86 Then
                    AnualSobre30Prov = .Item("21").Total - .Item("EX21").Total
                    PrimaProv = AnualSobre30Prov / 365 * DiasaAnual
                    gSD30DEL1Prov = gSD30 + PrimaProv
                    ' IMPUESTO30x1 and gISPT_30DEL1 are reused by the concept 29 block below. Each
                    ' block recalculates before it reads ISPT, so the two results do not mix.
                    IMPUESTO30x1.CalculoReglamento113SinSubsEmp_(gSD30DEL1Prov)

                    gISPT_30DEL1 = IMPUESTO30x1.ISPT - IMPUESTO.ISPT
                    If PrimaProv <> 0 Then
                        Prov2 = (gISPT_30DEL1 / PrimaProv)
                        ISPTPTU = AnualSobre30Prov * Prov2
                    Else
                        ISPTPTU = 0
                    End If
                Else
                    ISPTPTU = 0
                End If

                'SUELDO AUSENTISMO
                If .Item("29").Reglamento = 86 Then
                    ' Unlike the concept 30 and 21 components, this one subtracts no exempt
                    ' concept and uses the whole 29 total.
                    AnualSobre30Prov = .Item("29").Total
                    PrimaProv = AnualSobre30Prov / 365 * DiasaAnual
                    gSD30DEL1Prov = gSD30 + PrimaProv
                    IMPUESTO30x1.CalculoReglamento113SinSubsEmp_(gSD30DEL1Prov)

                    gISPT_30DEL1 = IMPUESTO30x1.ISPT - IMPUESTO.ISPT
                    If PrimaProv <> 0 Then
                        Prov2 = (gISPT_30DEL1 / PrimaProv)
                        ISPTSUELDO = AnualSobre30Prov * Prov2
                    Else
                        ISPTSUELDO = 0
                    End If
                Else
                    ISPTSUELDO = 0
                End If
                'SUMA AJUSTE MENSUAL
                If .Item("51B").Capturado Then
                    ' A captured 51B uses Cap1 directly, even when it is zero, and discards all
                    ' the computed components.
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' A negative sum is clamped to zero, so a computed 51B is never negative.
                    .Item("51B").Total = ISPTIND + ISPTPTU + ISPTSUELDO + ISPTPRIMADOMINICAL
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' In periods that are IsEspecial but not IsEspecial2, 51A, 51, IMP1 and CRED are
                ' zeroed. This only clears values already present, so a later run of d_51_ISPT_SA_
                ' would write them again.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CUN_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C either from captured values or by applying to the PGR3 total the effective tax rate
    ''' on a calendar month of salary. A negative product is moved, as a positive amount, to concept
    ''' 800.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DiasMes As Integer
        Dim SueldoMes As Double
        Dim tasaAfectacion As Double = 0
        Dim TotalAfectado As Double
        Dim IMPUESTO As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS.Item("51C")
                ' When captured, the first nonzero of Cap1, Cap2 and Cap3 wins, and all three
                ' being zero gives 0 rather than keeping the old total.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' The month length comes from the period's start date, so a period starting in
                    ' a 31-day month uses 31 days of salary.
                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMes = mTRABAJADOR.SueldoDiario * DiasMes
                    IMPUESTO.CalculoReglamento113SinSubsEmp_(SueldoMes)
                    ' The effective rate on a month's salary, for example 1500 ISR on 15000, is
                    ' 0.1. A zero salary leaves the rate at zero.
                    If SueldoMes <> 0 Then tasaAfectacion = IMPUESTO.ISPT / SueldoMes
                    TotalAfectado = mCONCEPTOS.Item("PGR3").Total * tasaAfectacion
                    ' Example: a rate of 0.1 with PGR3 at 2000 sets 51C to 200. With PGR3 at -2000
                    ' the product is -200, so 800 gets 200 and 51C is set to 0. Concept 800 is
                    ' written only in the negative case and is otherwise left unchanged.
                    If TotalAfectado < 0 Then
                        mCONCEPTOS.Item("800").Total = TotalAfectado * -1
                        .Total = 0
                    Else
                        .Total = TotalAfectado
                    End If

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount into 890Z or 590Z by its sign, then resets 51D completely, so
    ''' the amount moves only once and 51D contributes nothing afterwards.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conce As CLS_CONCEPTO

        Try
            Conce = mCONCEPTOS.Item("51D")
            If Conce.Capturado Then

                If Conce.Cap1 <> 0 Then
                    ' A negative Cap1 goes to 890Z as a positive amount, so -250 becomes 250,
                    ' while a positive one goes to 590Z unchanged; only the matching concept is
                    ' written.
                    If Conce.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = Conce.Cap1 * -1
                    ElseIf Conce.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = Conce.Cap1
                    End If
                End If

                ' Clearing Capturado as well as the values means a later call here, or to
                ' d_51D_ISR_AJUSTE_ANUAL_, finds 51D not captured and leaves its total at zero.
                mCONCEPTOS.Item("51D").Cap1 = 0 : mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0 : mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0 : mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51B with the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; when
    ''' all three are zero the existing total is kept.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    Else
                        If .Item("51B").Cap3 <> 0 Then
                            .Item("51B").Total = .Item("51B").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1 or zero. Otherwise each balance record with ClaveConcepto 51C adds
    ''' one instalment to the 51C total and updates the remaining balance.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '---MONTOS A AJUSTAR
        Dim mINFONAVIT As CLS_SALDOS
        Dim SI As Double

        Try
            '*** CREDITO AL SALARIO
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Without a balance collection, the method returns and leaves 51C as it was.
                If mSALDOS Is Nothing Then Exit Function
                For Each mINFONAVIT In mSALDOS
                    If mINFONAVIT.ClaveConcepto = "51C" Then
                        '--- QUITA ULTIMO MONTO
                        SI = mINFONAVIT.Saldo - mINFONAVIT.Descuento
                        ' The total accumulates with += over every matching record and onto
                        ' whatever it already held. Saldo is overwritten each time, so with
                        ' several matching records the concept keeps the balance of the last one.
                        mCONCEPTOS.Item("51C").Total += IIf(SI > 0, mINFONAVIT.Descuento, mINFONAVIT.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(SI > 0, SI, 0)
                    End If
                Next

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51E with the first nonzero captured value, checking Cap1, then Cap2, then Cap3,
    ''' without looking at Capturado; if all are zero the existing total is kept.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )

        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                Else
                    If .Item("51E").Cap2 <> 0 Then
                        .Item("51E").Total = .Item("51E").Cap2
                    Else
                        If .Item("51E").Cap3 <> 0 Then
                            .Item("51E").Total = .Item("51E").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 even when it is zero, an uncaptured one keeps its total, and
    ''' Exento and Gravado are always cleared. The next five methods apply the same rule to 51C,
    ''' 51D, 51E, 51H and 51I.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' 51C is also written by d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_. For a captured 51C
    ''' this method sets Cap1 whatever they chose, and an uncaptured total from them is kept.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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

    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' For 51E this is stricter than d_51E_ComplementoSubsidioEmpleo: a captured Cap1 of zero sets
    ''' the total to zero here instead of falling through to Cap2 and Cap3.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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

    ''' <summary>
    ''' Withholds a flat 10 percent of the 01A total with no captured override, so 10000 gives 1000.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim totalHonorarios, retISR As Double
        Try
            With mCONCEPTOS
                totalHonorarios = .Item("01A").Total
                retISR = totalHonorarios * 0.1
                .Item("51G").Total = retISR
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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

    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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

    ''' <summary>
    ''' An uncaptured 51J is 16 percent of 01A stored as a negative amount, so 10000 gives -1600.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' An uncaptured 51F is two thirds of 51J with the sign flipped, so it depends on
    ''' d_51J_IVA_CAUSADO_HONORARIOS_ having set 51J first; a 51J of -1600 gives 1066.67.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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



End Class
