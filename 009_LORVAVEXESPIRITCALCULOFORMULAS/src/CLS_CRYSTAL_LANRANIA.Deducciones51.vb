' Computes withholding-tax concepts for one worker's pay period. Each method reads and writes
' entries of a CLS_COLLECTION_CONCEPTOS keyed by concept code, and all take the same worker,
' period and concept collection. d_51_ISPT_SA_ projects the period's taxable pay to a 30.4166-day
' month, applies three rate tables, scales each result back, and splits the net between 51 and
' 51A. The regulation-86 and regulation-79 methods instead start from a salary built from
' SueldoDiario and use CLS_IMPUESTOS runs to tax extra payments or to derive an effective rate.
' Most other methods copy a captured amount into Total and zero Exento and Gravado. Some methods
' read totals that others write, such as 51J feeding 51F, so the caller's order of calls shapes
' the result; each method catches exceptions, shows them in a MessageBox and leaves earlier writes
' in place.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LANRANIA
#Region " Formulas Importantes "

    Implements I_FORMULARIO
    ''' <summary>
    ''' Takes PGR1, or its first nonzero captured override, as taxable pay for the days in DNOM plus
    ''' DPEND. It projects that pay to a monthly figure, applies the tariff, subsidy and credit
    ''' tables, scales each result back by the same day ratio, and nets them into 51 or 51A. It is
    ''' Overridable, so a derived class can replace the whole calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vImporteFinal As Double
                Dim vLimiteInferior As Double
                Dim vCuotaFija As Double
                Dim vPorcExcedente As Double
                Dim vImpMarginal As Double
                Dim vTasaSubsidio As Double
                Dim vLimiteInferiorSubs As Double
                Dim vCuotaFijaSubs As Double
                Dim vPorcExcedenteSubs As Double
                Dim vSubsidioCalc As Double
                Dim vISPTPagarMes As Double
                Dim vImporteGravadoCal As Double
                'Determina cuantos dias se calcula la retencion...
                '****************************************************************************
                ' 5.-Determinar el Importe Gravado de calculo por la Frecuencia de Pago...
                '****************************************************************************
                Dim vDiasfrecuencia As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
                ' Every projection and every scale-back below uses this same month length, so
                ' dividing by it and multiplying by the day count exactly reverses the earlier
                ' scaling.
                vDiasfrecuencia = 30.4166

                ' The DNOM and DPEND totals together serve as the period's day count. This sum is
                ' the divisor for the monthly projection and the multiplier that returns each
                ' monthly amount to the period.
                Dim vImporteGravadoMes = .Item("DNOM").Total + .Item("DPEND").Total
                ' Example: PGR1 of 6000 over DNOM+DPEND of 15 gives 6000 / 15 * 30.4166 =
                ' 12166.64, the amount looked up in the tables. If DNOM+DPEND is zero, Double
                ' division yields Infinity or NaN here, and the amount is reset to zero below.
                vImporteGravadoCal = (.Item("PGR1").Total / vImporteGravadoMes) * vDiasfrecuencia

                '19 Barra Lateral.  El importe que resulte de restar a PG7 el concepto No detalle Pas.
                'también se debe aplicar en el Mensual en un recibo especial de Neto Ajustado e
                'Importe Gravado.
                If .Item("PGR1").Cap1 <> 0 Then
                    ' A nonzero Cap1 replaces the PGR1 Total itself, not just the local figure, so
                    ' any later reader of PGR1 sees the override. Cap2 is consulted only when Cap1
                    ' is zero, and Cap3 only when both are zero.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    vImporteGravadoCal = (.Item("PGR1").Total / vImporteGravadoMes) * vDiasfrecuencia
                    'NO Se restan concetos marcados con SL ni DNP
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    vImporteGravadoCal = (.Item("PGR1").Total / vImporteGravadoMes) * vDiasfrecuencia
                    'NO Se restan conceptos marcados solo SL
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    vImporteGravadoCal = (.Item("PGR1").Total / vImporteGravadoMes) * vDiasfrecuencia
                    'NO Resta nada...
                End If
                ' With no days, the table lookups run on zero rather than on Infinity or NaN.
                ' Every scaled-back amount below is then multiplied by zero.
                If vImporteGravadoMes = 0 Then vImporteGravadoCal = 0

                ' All three lookups receive the same projected monthly amount. The returned rows
                ' supply LimiteInferior, CuotaFija and Excedente for the formulas below.
                Dim mTablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vImporteGravadoCal)
                Dim mTablaSubs As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vImporteGravadoCal)
                Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vImporteGravadoCal)

                '****************************************************************************
                ' 6.-Calcula el Impuesto sobre el Gravado para la frecuencia.
                '****************************************************************************
                vLimiteInferior = mTablaISPT.LimiteInferior
                vCuotaFija = mTablaISPT.CuotaFija
                ' Excedente is held as a percentage, so it is divided by 100 to get a rate.
                vPorcExcedente = mTablaISPT.Excedente / 100
                ' Marginal formula: (amount minus lower limit) times rate, plus fixed fee.
                ' Example: 12166.64 with limit 10000, rate 20% and fee 1000 gives 2166.64 × 0.2 +
                ' 1000 = 1433.33.
                vImporteFinal = ((vImporteGravadoCal - vLimiteInferior) * vPorcExcedente) + vCuotaFija
                ' Scales the monthly tax back to the period. Example: 1433.33 / 30.4166 × 15 ≈
                ' 706.85.
                .Item("IMP1").Total = (vImporteFinal / vDiasfrecuencia) * vImporteGravadoMes

                '20 Barra Lateral.  Contra-Recibo por Neto Ajustado e Importe Gravado
                'Valores Estimados en Obligatorios de REFORMA FISCAL VENEZUELA 2016-2018.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                Else
                    'NO FORMULARIO para una tabla de valores tradicionales...
                End If

                '****************************************************************************
                ' 7.-Calcula el Impuesto sobre el Gravado para la frecuencia.
                '****************************************************************************
                vLimiteInferiorSubs = mTablaSubs.LimiteInferior
                vCuotaFijaSubs = mTablaSubs.CuotaFija
                vPorcExcedenteSubs = mTablaSubs.Excedente / 100

                ' The excess over the subsidy table's lower limit is multiplied by both the
                ' tax-table rate vPorcExcedente and the subsidy rate. The subsidy fixed fee is
                ' added, then the whole is scaled by gPARAMS02.FactorSubcidio. SUBN below receives
                ' the part removed by that factor.
                vSubsidioCalc = ((((vImporteGravadoCal - vLimiteInferiorSubs) * vPorcExcedente * vPorcExcedenteSubs) + vCuotaFijaSubs) * MOD_GLOBAL.gPARAMS02.FactorSubcidio)
                ' SUBS has no capture override in this method, unlike IMP1 and CRED, so its
                ' computed value enters the net at step 8 unchanged.
                .Item("SUBS").Total = (vSubsidioCalc / vDiasfrecuencia) * vImporteGravadoMes

                'CALCULO DEL SUBSIDIO NO OTORGADO
                .Item("SUBN").Total = ((((vImporteGravadoCal - vLimiteInferiorSubs) * vPorcExcedente * vPorcExcedenteSubs) + vCuotaFijaSubs) - (vSubsidioCalc)) / vDiasfrecuencia * vImporteGravadoMes

                '21 Barra Lateral.  Contra-Recibo por Neto Ajustado e Importe Gravado
                '21 Se opta por lo mas viable, el subsidio no se proyecta puesto que genera resultados
                'vagos.
                'Valores Estimados en Obligatorios de REFORMA FISCAL VENEZUELA 2016-2018.


                '****************************************************************************
                ' 7.-Calcula el Impuesto sobre el Gravado para la frecuencia.
                '****************************************************************************
                vCuotaFija = mTablaCredito.CuotaFija
                ' The credit uses only the credit table's fixed fee, with no marginal part, scaled
                ' by the same day ratio. Any nonzero capture then replaces it, whether or not CRED
                ' is flagged Capturado.
                .Item("CRED").Total = vCuotaFija / vDiasfrecuencia * vImporteGravadoMes
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                '****************************************************************************
                ' 8.-Calcula el Impuesto a Pagar menos el Subsidio a Pagar.
                '****************************************************************************
                vISPTPagarMes = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' A positive net goes to 51 and a zero or negative net goes to 51A, with the other
                ' concept set to zero. Example: IMP1 700, SUBS 150 and CRED 100 give 450 in 51;
                ' IMP1 200 with the same deductions gives −50 in 51A.
                If vISPTPagarMes > 0 Then
                    .Item("51").Total = vISPTPagarMes
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = vISPTPagarMes
                End If


                ' 51 accepts an override only when flagged Capturado. 51A below takes any nonzero
                ' capture, so a captured 51A can leave both concepts nonzero.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                ' This replaces the computed non-positive net with the first nonzero capture,
                ' without checking the Capturado flag.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            ' The worker's Clave is included so the failing employee can be identified. Steps
            ' after the failure are not run.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds 51B from extra payments whose concept has Reglamento 86. For each payment it spreads
    ''' the amount as a 30-day share of a 365-day year and compares the tax on base salary plus that
    ''' share with the tax on the base alone. It then applies that per-unit difference to the whole
    ''' payment and sums the results.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vNOMINA As CLS_COLLECTION_CONCEPTOS
        Dim vISPT_Nom_We_Uno As Double
        Dim vISPT_Nom_We_Dos As Double
        Dim vISPT_Nom_Me_Dos As Double
        Dim vISPT_Nom_Me_Tres As Double
        Dim vISPT_FINIQ As Double
        Dim vISPT_ULTNOM As Double
        Dim vISPT_VACpro As Double
        Dim vISPT_P1 As Double
        Dim vIgrav1 As Double
        Dim vIgrav2 As Double
        Dim vAplicable As Double
        Dim vISPT_Tot As Double
        Dim vISPT_VACpen As Double

        Dim mPERIODOS_NOMINA As Integer
        Dim vDias_vaca As Double = 0
        Dim vIMSS1 As Double = 0
        Dim vConcepto08A As Double = 0
        Dim vConcepto30ac As Double = 0

        'Forzamos que siempre se haga como el BUCLE IF
        Dim vISPT1 As New CLS_IMPUESTOS  'DIAS y LIQ.ANTES 
        ' vISPT2 serves only the severance section. vISPT3 is reused by the vacation and 08A
        ' sections, and each section reads ISPT right after its own call.
        Dim vISPT2 As New CLS_IMPUESTOS  'DIAS y LIQ.DESPUES 
        Dim vISPT3 As New CLS_IMPUESTOS  'DIAS DESPUES

        'AVP = VACACIONES PAGADAS 
        'PV = VACACIONES PENDIENTES DE PAGO
        'AIMS = AGUINALDO PROPORCIONAL IMSS  'EXCEPTO FINIQUITO
        'AFI = AGUINALDO FINIQUITO
        'VACP = VACACIONES POR CALCULAR (GRAVADO 30 Y EXENTO 30)
        'IMSS = IMSS POR COMPENSAR A FAVOR
        'PTU = PTU RELACIONADA

        Try

            'Dimensionar Formas para TRABAJAR
            vNOMINA = mCONCEPTOS

            ' These start at zero, so any section whose concept lacks Reglamento 86 adds nothing
            ' to 51B.
            vISPT_FINIQ = 0
            vISPT_VACpro = 0
            vISPT_VACpen = 0

            '24/02/2017 PARA 5 DIAS DE LA SEMANA. SE CALCULA UN SUELDO MENSUAL Y SE DEBE DE CALCULAR TODO EN MENSUAL***************
            mPERIODOS_NOMINA = 30

            ' The base monthly salary is SueldoDiario × 30. vISPT1's ISPT for it is the baseline
            ' subtracted in every section below.
            vISPT_ULTNOM = mTRABAJADOR.SueldoDiario * mPERIODOS_NOMINA
            vISPT1.CalculoReglamento113SinSubsEmp_(vISPT_ULTNOM)

            'finiquito
            If vNOMINA.Item("30").Reglamento = 86 Then

                ' A captured 51B skips the severance calculation and takes Cap1 directly, even
                ' when Cap1 is zero.
                If vNOMINA.Item("51B").Capturado Then
                    vISPT_FINIQ = vNOMINA.Item("51B").Cap1

                Else
                    ' Concept 30's taxable part is its total minus the exempt EX30, turned into a
                    ' monthly share. Example: 36500 taxable gives 36500 / 365 × 30 = 3000 added to
                    ' the base salary.
                    vIgrav1 = (vNOMINA.Item("30").Total - vNOMINA.Item("EX30").Total)
                    vConcepto30ac = vIgrav1 / 365 * mPERIODOS_NOMINA
                    vIgrav2 = vISPT_ULTNOM + vConcepto30ac
                    vISPT2.CalculoReglamento113SinSubsEmp_(vIgrav2)
                    vISPT_P1 = (vISPT2.ISPT - vISPT1.ISPT)

                    ' The zero check avoids dividing by zero. Example: if the base pays 1500 and
                    ' base plus 3000 pays 2100, the rate is 600 / 3000 = 0.2, so the severance tax
                    ' is 36500 × 0.2 = 7300.
                    If vConcepto30ac <> 0 Then
                        vAplicable = (vISPT_P1 / vConcepto30ac)
                        vISPT_FINIQ = (vIgrav1 * vAplicable)
                    Else
                        vISPT_FINIQ = 0
                    End If

                    'Caso Especial:
                    If (vNOMINA.Item("890Z").Capturado Or vNOMINA.Item("590Z").Capturado) And (vNOMINA.Item("890Z").Cap1 <> 0 Or vNOMINA.Item("590Z").Cap1 <> 0) Then
                        ' Severance tax is dropped when either 890Z or 590Z is flagged and either
                        ' one has a nonzero Cap1; the flag and the amount need not come from the
                        ' same concept.
                        vISPT_FINIQ = 0
                    End If

                End If

            Else
                vISPT_FINIQ = 0
            End If



            'VACACIONES PORCALCULAR******

            If vNOMINA.Item("21").Reglamento = 86 Then
                ' Vacation concept 21 uses the same projection as severance, with its exempt part
                ' EX21 subtracted first.
                vIMSS1 = vNOMINA.Item("21").Total - vNOMINA.Item("EX21").Total
                vDias_vaca = vIMSS1 / 365 * mPERIODOS_NOMINA
                vIgrav2 = vISPT_ULTNOM + vDias_vaca
                vISPT3.CalculoReglamento113SinSubsEmp_(vIgrav2)
                vISPT_P1 = (vISPT3.ISPT - vISPT1.ISPT)

                If vDias_vaca <> 0 Then
                    vAplicable = (vISPT_P1 / vDias_vaca)
                    vISPT_VACpen = (vIMSS1 * vAplicable)
                Else
                    vISPT_VACpen = 0
                End If
            Else
                vISPT_VACpen = 0
            End If


            'VACACIONES PAGADAS******'AVP

            If vNOMINA.Item("29").Reglamento = 86 Then
                ' Concept 29 is taken whole, with no exempt amount subtracted, unlike 30 and 21.
                vIMSS1 = vNOMINA.Item("29").Total
                vDias_vaca = vIMSS1 / 365 * mPERIODOS_NOMINA
                vIgrav2 = vISPT_ULTNOM + vDias_vaca
                vISPT3.CalculoReglamento113SinSubsEmp_(vIgrav2)
                vISPT_P1 = (vISPT3.ISPT - vISPT1.ISPT)

                If vDias_vaca <> 0 Then
                    vAplicable = (vISPT_P1 / vDias_vaca)
                    vISPT_VACpro = (vIMSS1 * vAplicable)
                Else
                    vISPT_VACpro = 0
                End If
            Else
                vISPT_VACpro = 0
            End If

            'AGUINALDO PAGADO**************AFI
            If vNOMINA.Item("08A").Reglamento = 86 Then
                ' Concept 08A is also taken whole, and its share of tax goes to vConcepto08A.
                vIMSS1 = vNOMINA.Item("08A").Total
                vDias_vaca = vIMSS1 / 365 * mPERIODOS_NOMINA
                vIgrav2 = vISPT_ULTNOM + vDias_vaca
                vISPT3.CalculoReglamento113SinSubsEmp_(vIgrav2)
                vISPT_P1 = (vISPT3.ISPT - vISPT1.ISPT)

                If vDias_vaca <> 0 Then
                    vAplicable = (vISPT_P1 / vDias_vaca)
                    vConcepto08A = (vIMSS1 * vAplicable)

                Else
                    vConcepto08A = 0

                End If
            Else
                vConcepto08A = 0
            End If
            'Revisamos si el Concepto 51B está capturado
            If vNOMINA.Item("51B").Capturado Then
                ' A captured 51B again takes Cap1, so all four computed parts are ignored.
                vNOMINA.Item("51B").Total = vNOMINA.Item("51B").Cap1
            Else
                ' The four partial taxes are added, and a negative sum is clamped to zero, so 51B
                ' is not negative unless captured.
                vNOMINA.Item("51B").Total = vISPT_FINIQ + vISPT_VACpen + vISPT_VACpro + vConcepto08A
                If vNOMINA.Item("51B").Total < 0 Then
                    vNOMINA.Item("51B").Total = 0
                End If
            End If

            'para revisar los finiquitos de especial
            If mPERIODO.IsEspecial And (Not mPERIODO.IsEspecial2) Then
                ' For periods that are IsEspecial but not IsEspecial2, the regular tax concepts
                ' are zeroed so that only 51B carries tax. This only holds if those concepts were
                ' computed before this method runs.
                vNOMINA.Item("51A").Total = 0
                vNOMINA.Item("51").Total = 0
                vNOMINA.Item("IMP1").Total = 0
                vNOMINA.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_LANRANIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Produces 51C from an effective rate: the tax on SueldoDiario times the days in the month of
    ''' FechaInicial, divided by that pay, applied to the PGR3 total. A captured 51C skips this and
    ''' takes its first nonzero capture, or zero if all captures are zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '*********************************************************************************************************************************
        '*********************************************************************************************************************************
        Dim vNORMAL As Integer
        Dim vTasaEfectivaN As Double = 0
        Dim vISPT_Nom_Tot As Double = 0
        Dim vISPT_Nom_We_Uno As Double = 0
        Dim vISPT_Nom_Me_Dos As Double = 0

        Dim vISPT_APLIC_ESTIMADO As Double = 0
        Dim vISPT1 As New CLS_IMPUESTOS  'DIAS y LIQ.ANTES 

        Dim TaslaISPTTR As Double = 0
        Dim vPercepcionesGrav As Double
        Dim vIsptProyecOrdinario As Double

        Try
            'MAPEO DE LAS TABAS DE ISPT
            Dim vConceptoISPTOrd As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

            If vConceptoISPTOrd.Capturado Then
                'Es que viene del Periodo de No Forme...
                If vConceptoISPTOrd.Cap1 <> 0 Then
                    vConceptoISPTOrd.Total = vConceptoISPTOrd.Cap1
                ElseIf vConceptoISPTOrd.Cap2 <> 0 Then
                    vConceptoISPTOrd.Total = vConceptoISPTOrd.Cap2
                ElseIf vConceptoISPTOrd.Cap3 <> 0 Then
                    vConceptoISPTOrd.Total = vConceptoISPTOrd.Cap3
                Else
                    vConceptoISPTOrd.Total = 0
                End If
            Else
                'Dimensionar Formas para TRABAJAR'
                '*********************************************************************************************************************************
                vNORMAL = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Example: 500 daily in a 31-day month gives 15500 of monthly pay.
                vPercepcionesGrav = mTRABAJADOR.SueldoDiario * vNORMAL

                vISPT1.CalculoReglamento113SinSubsEmp_(vPercepcionesGrav)
                ' Example: tax of 1550 on 15500 gives a rate of 0.10, so a PGR3 of 8000 projects
                ' 800.
                TaslaISPTTR = vISPT1.ISPT / vPercepcionesGrav
                vIsptProyecOrdinario = mCONCEPTOS.Item("PGR3").Total * TaslaISPTTR

                'isptproyecordinario esta marcado como un valor positivo, 
                'pero cuando es un saldo a favor genera valores erroneos, por eso los dejaba pasar y aparecia en el resuk 15/01/2018
                'por tal motivo validamos que solo genere percepcion a favor el isptproyecordinario  
                If vIsptProyecOrdinario < 0 Then
                    ' Example: a projection of −120 puts 120 in 800 and leaves 51C at 0, so 51C
                    ' carries no negative value from this path.
                    mCONCEPTOS.Item("800").Total = vIsptProyecOrdinario * -1
                    vConceptoISPTOrd.Total = 0
                Else
                    vConceptoISPTOrd.Total = vIsptProyecOrdinario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Ajuste de ISPT "

#Region " Saldos a Favor "


    ''' <summary>
    ''' Moves a captured 51D Cap1 into another concept according to its sign: a negative amount
    ''' becomes a positive 890Z total, and a positive amount goes to 590Z. Cap2 and Cap3 are never
    ''' read, only cleared.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim vConceptoISPTAcumulado = .Item("51D")
                If vConceptoISPTAcumulado.Capturado Then
                    If vConceptoISPTAcumulado.Cap1 <> 0 Then
                        If vConceptoISPTAcumulado.Cap1 < 0 Then
                            'Manda una percepcion
                            .Item("890Z").Total = vConceptoISPTAcumulado.Cap1 * (-1)

                        ElseIf vConceptoISPTAcumulado.Cap1 > 0 Then
                            .Item("590Z").Total = vConceptoISPTAcumulado.Cap1

                        End If

                    End If
                    ' Clearing runs whenever 51D is flagged, even when Cap1 is zero. A later
                    ' d_51D_ISR_AJUSTE_ANUAL_ then finds Capturado False and keeps this zero
                    ' Total.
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
    ''' Sets 51B to its first nonzero capture, in Cap1, Cap2, Cap3 order, without checking
    ''' Capturado. If all are zero, the existing Total is kept, such as one set by
    ''' d_51x_REGLAMENTO_86_.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '****************************************************************************
                ' 17.-AJUSTE AL ISPT EN EL MES DE DICIEMBRE DE RECIBOS COMPLEMENTARIOS DE 
                '     - FINIQUITOS, - VACACIONES, - AGUINALDOS.
                '****************************************************************************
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

#End Region

#Region " Crédito al salario "
    ''' <summary>
    ''' A captured 51C takes Cap1, or zero. Otherwise it draws on mSALDOS entries for concept 51C,
    ''' adding each entry's Descuento while the balance exceeds it, or the whole Saldo when it does
    ''' not.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                'Es que viene del Periodo de No Forme...
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else

                ' With no balances collection, 51C keeps whatever Total it already held.
                If mSALDOS IsNot Nothing Then

                    Dim vSALDOS As CLS_SALDOS
                    Dim vSaldoIni As Double
                    For Each vSALDOS In mSALDOS

                        If vSALDOS.ClaveConcepto = "51C" Then

                            ' Example: Saldo 500 with Descuento 200 adds 200 and leaves 300 as
                            ' Saldo; Saldo 150 with Descuento 200 adds 150 and leaves 0. Total
                            ' accumulates on top of its prior value.
                            vSaldoIni = vSALDOS.Saldo - vSALDOS.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(vSaldoIni > 0, vSALDOS.Descuento, vSALDOS.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(vSaldoIni > 0, vSaldoIni, 0)

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Cuadro de Movimientos "

    ''' <summary>
    ''' Applies the same Cap1, Cap2, Cap3 precedence as d_51B_AJUSTE_ISPT_ to 51E. Nothing is
    ''' computed here, and all-zero captures leave Total unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '******************************************************************************
                ' 22.-AJUSTE AL SUBSIDIO CALCULADO EN LA QUINCENA ANTERIOR.
                '******************************************************************************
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

#Region " Saldos del IMSS "

    ''' <summary>
    ''' When 51B is flagged, Cap1 replaces Total even if zero, with no fallback to Cap2 or Cap3.
    ''' Exento and Gravado are zeroed whether or not a capture exists.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern for 51C: a flagged capture's Cap1 becomes Total, and Exento and
    ''' Gravado are zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern for 51D. If d_51D_AjusteAnualIspt ran first, the flag is already
    ''' False and Total stays at the zero set there.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern for 51E. This overrides whatever d_51E_ComplementoSubsidioEmpleo
    ''' set only when 51E is flagged.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51G to 10% of the 01A total, with no capture override. Example: 01A of 20000 gives
    ''' 2000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim vISR As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = vISR

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flagged-Cap1 pattern for 51H, zeroing Exento and Gravado.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flagged-Cap1 pattern for 51I, zeroing Exento and Gravado.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, 51J is 16% of 01A stored as a negative amount. Example: 20000
                ' gives −3200. d_51F_IVA_RETENIDO_ reads this Total, so 51J must be set first.
                If .Item("51J").Capturado Then .Item("51J").Total = .Item("51J").Cap1 Else .Item("51J").Total = .Item("01A").Total * 0.16 * -1 '16%
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, 51F is two thirds of 51J with the sign flipped, making the
                ' negative 51J positive. Example: −3200 / 3 × 2 × −1 ≈ 2133.33.
                If .Item("51F").Capturado Then .Item("51F").Total = .Item("51F").Cap1 Else .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


#End Region

#End Region


End Class
