' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concept collection keyed by string codes; each entry holds captured inputs (Capturado, Cap1 to
' Cap3) and computed Total, Exento and Gravado values. The routines share state only through those
' entries: p_50_AJUSTE_SUELDOS_NETOS_ adds into PGR1, which the ISR routines use as their taxable
' base, d_53_VALES_DESPENSA_ keeps 53 and 45 in step, and d_51D_AjusteAnualIspt moves a captured
' 51D into 890Z or 590Z. The ISR routines look up tax table rows for a base amount, derive IMP1
' and CRED, and put their difference into 51 as a charge or into 51A as a negative amount, with
' captured values overriding computed ones. Each routine catches its own exceptions and shows them
' in a message box instead of passing them to the caller.
Imports System.Data.SqlClient
Imports MINETRA.FORM.CONTROLES


Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

    'INCAPACIDADES------------
    Function p_46_SUBSIDIO_POR_INCAP_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
       )

        ' Runs only when gPARAMS02.Subsidio_Incap is nonzero. The first nonzero capture among
        ' Cap1, Cap2 and Cap3 picks the formula, and if all three are zero the Total keeps
        ' whatever value it already had.
        Try
            With mCONCEPTOS
                '46 = SUBSIDIO POR INCAPACIDADES  
                If gPARAMS02.Subsidio_Incap <> 0 Then 'Subísidio para el empleado
                    If .Item("46").Cap1 <> 0 Then
                        ' Cap1 is multiplied by 40 percent of the daily wage: with SueldoDiario
                        ' 500 and Cap1 3 the Total is 500 * 0.4 * 3 = 600.
                        .Item("46").Total = (mTRABAJADOR.SueldoDiario) * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        ' Cap2 uses the full daily wage, so the same inputs give 500 * 3 = 1500.
                        .Item("46").Total = (mTRABAJADOR.SueldoDiario) * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        ' Cap3 is taken as a fixed amount with no wage factor.
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' A setting of 1 puts the whole Total in Gravado and a setting of 2 puts it in
                    ' Exento; any other nonzero setting computes the Total but leaves Exento and
                    ' Gravado unchanged.
                    If gPARAMS02.Subsidio_Incap = 1 Then 'No Exento
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then 'Exento
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is reported and then dropped, so any values already written before the
            ' failure stay in the collection.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try

    End Function


    '----------------------------------------------------------------------------------------------------

    '1)Calculos preiviso
    Function p_890Z_AJUSTE_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )

        ' Total is replaced by Cap1 only when the entry is flagged as captured; otherwise it keeps
        ' the Total set elsewhere, for example by d_51D_AjusteAnualIspt.
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try

    End Function

    Function d_590Z_AJUSTE_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )

        ' Mirrors p_890Z_AJUSTE_ for 590Z, which d_51D_AjusteAnualIspt fills when a captured 51D
        ' is positive.
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try

    End Function

    'Ajuste a los sueldos netos
    Function p_50_AJUSTE_SUELDOS_NETOS_(
   ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
   )

        ' The first nonzero capture among Cap1, Cap2 and Cap3 becomes the Total; if all are zero
        ' the existing Total is kept.
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' The adjustment is added into PGR1 with +=, so calling this twice counts it
                ' twice. d_51_ISPT_ and d_51_ISPT_Proyecta see it only if this runs before them.
                .Item("PGR1").Total += .Item("50").Total

                ' The whole adjustment is taxable: Exento is forced to zero so Gravado equals
                ' Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try

    End Function

    'VALES DE DESPENSA
    Function d_53_VALES_DESPENSA_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      )

        ' When captured, Cap1 sets both 53 and 45 so the two agree; otherwise 53 copies whatever
        ' 45 already holds, which means 45 must be computed before this runs.
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try

    End Function

    'ISR +++++++++++++++++++++++++++++++++++++++++++++++++
    Public Overridable Function d_51_ISPT_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
      )

        ' Computes the period ISR from PGR1: it builds a monthly base, either cumulative at month
        ' end or projected from the days worked, looks up tax and credit in the tables, and scales
        ' them back to the period. It then writes the net into 51 or 51A, may apply a month-end
        ' return using 800, and lets captured 51 or 51A values have the final word.
        Dim aTrabajador As CLS_TRABAJADORc
        Try
            aTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim _Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _Periodo As CLS_PERIODO = mPERIODO
                Dim _Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim _DiasProyecta As Double
                Dim _LimiteInferior, _CuotaFija, _Excedente, _PorcentajeExcedente As Double
                Dim _ImpuestoMarginal As Double
                Dim _Isr As Double
                Dim _Diferencial As Double
                Dim _DiasIntegrados, _DiasIntegradosAnteriores, _DiasIntegradosPeriodos, ProporciondeDiasIntegrados As Double
                Dim mTabla As CLS_TABLAS_IMPUESTOS
                Dim mTabla115 As CLS_TABLAS_IMPUESTOS
                'Inicializo Variables
                'Inicia Nuevo ISR
                '// El código para calcular el ISR de nóminas


                _DiasProyecta = gPARAMS02.DiasProyecta + 0
                'Dias Integrales

                _DiasIntegrados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                ' Integrated days for this period are DVIG + SEPD + DPEND + DVAC + DIASC minus
                ' DAUS; for example 15 + 0 + 0 + 0 + 0 - 2 = 13.
                _DiasIntegrados -= .Item("DAUS").Total

                _DiasIntegradosAnteriores = _Anuales.Item("DVIG").AcumuladoMensual + _Anuales.Item("SEPD").AcumuladoMensual + _Anuales.Item("DPEND").AcumuladoMensual + _Anuales.Item("DVAC").AcumuladoMensual + _Anuales.Item("DIASC").AcumuladoMensual
                _DiasIntegradosAnteriores -= _Anuales.Item("DAUS").AcumuladoMensual

                'Se calcula el impuesto el objetivo es tener un valor negativo
                If .Item("PGR1").Total > 0 Then 'Si tenemos un monto positivo, empezamos a calcular
                    '1) Proporción de días integrados en el perido \ periodos anteriores _ acumulado anteriores + Actual
                    If _Periodo.IsMesFin = True Then
                        ' At month end the base is the month's cumulative taxable income, meaning
                        ' accumulated PGR1 and PSGR plus this period's, with no projection; it is
                        ' zero when there are no integrated days.
                        ProporciondeDiasIntegrados = IIf(_DiasIntegrados > 0, (_Anuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + _Anuales.Item("PSGR").AcumuladoMensual), 0)
                    Else 'Para otros periodo especial , etc.
                        ' In other periods the cumulative income is turned into a daily rate and
                        ' projected to DiasProyecta days: 5000 over 15 days with DiasProyecta 30.4
                        ' gives 5000 / 15 * 30.4 = 10133.33. IIf evaluates both branches, so the
                        ' Double division also runs when the day count is zero, yielding Infinity
                        ' or NaN that is then discarded.
                        ProporciondeDiasIntegrados = IIf(_DiasIntegrados > 0, (_Anuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + _Anuales.Item("PSGR").AcumuladoMensual) / _DiasIntegrados * _DiasProyecta, 0)
                    End If
                    ' A captured PGR1 replaces both the Total and the tax base with its first
                    ' nonzero capture, which bypasses the proration above.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ProporciondeDiasIntegrados = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        ProporciondeDiasIntegrados = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        ProporciondeDiasIntegrados = .Item("PGR1").Total
                    End If

                    ' The 113 row supplies the lower limit, fixed fee and excess rate for the
                    ' base; the 115 row's CuotaFija is used below as the credit.
                    mTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProporciondeDiasIntegrados)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProporciondeDiasIntegrados)
                    mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProporciondeDiasIntegrados)
                    'Manejo limites
                    _LimiteInferior = mTabla.LimiteInferior
                    _CuotaFija = mTabla.CuotaFija
                    ' The excess rate is stored as a percentage and is converted to a fraction
                    ' here.
                    _Excedente = mTabla.Excedente / 100
                    ''------------------------------------------------------------------------------------------------------------------------
                    _ImpuestoMarginal = (ProporciondeDiasIntegrados - _LimiteInferior) * _Excedente + _CuotaFija
                    If _Periodo.IsMesFin = True Then
                        ' At month end, tax already withheld earlier in the month (accumulated
                        ' IMP1) is subtracted, leaving only this period's share.
                        _ImpuestoMarginal = _ImpuestoMarginal - _Anuales.Item("IMP1").AcumuladoMensual
                    Else 'es un periodo especial
                        ' In other periods the projected monthly tax is scaled back to the days
                        ' worked: 1028.48 / 30.4 * 15 = 507.47.
                        _ImpuestoMarginal = _ImpuestoMarginal / _DiasProyecta * _DiasIntegrados
                    End If
                    .Item("IMP1").Total = _ImpuestoMarginal
                    ' A captured IMP1 overrides the computed tax, but it is applied after scaling,
                    ' so Cap1 must already be a period amount.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    ' This routine never computes SUBS; it is always cleared on this path.
                    .Item("SUBS").Total = 0

                    'Otro Credito
                    _Diferencial = mTabla115.CuotaFija
                    ' At month end the table credit minus the credit already given is prorated by
                    ' the period's days: (400 - 200) / 15 * 15 = 200.
                    If _Periodo.IsMesFin = True Then
                        _Diferencial = _Diferencial - _Anuales.Item("CRED").AcumuladoMensual
                        _Diferencial = _Diferencial / _Periodo.Dias * _DiasIntegrados
                    Else 'es un periodo especial
                        ' In other periods the monthly credit is scaled like the tax, by
                        ' integrated days over DiasProyecta.
                        _Diferencial = _Diferencial / _DiasProyecta * _DiasIntegrados
                    End If
                    .Item("CRED").Total = _Diferencial
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If

                Else
                    ' With no positive PGR1 the tax, subsidy and credit are all zero, so _Isr
                    ' below is zero.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive net goes to 51 as a charge, for example 507.47 - 200 = 307.47, and a
                ' negative net is stored as-is, still negative, in 51A. When the net is exactly
                ' zero neither entry is written, so both keep their earlier values.
                _Isr = .Item("IMP1").Total - .Item("CRED").Total
                If _Isr > 0 Then
                    '//51 es un cargo
                    .Item("51").Total = _Isr
                    .Item("51A").Total = 0
                ElseIf _Isr < 0 Then
                    '// 51A es el devuelto de ISR 
                    .Item("51").Total = 0
                    .Item("51A").Total = _Isr
                End If

                'Inicia la devolucion de ISR en periodos cortos
                If _Periodo.IsMesFin = True And .Item("PERC").Total > 0 Then

                    ' The month-end return block runs only when PERC is positive; DiasMes is the
                    ' calendar length of the month of FechaInicial.
                    Dim DiasMes As Integer = Date.DaysInMonth(Year(_Periodo.FechaInicial), Month(_Periodo.FechaInicial))
                    Dim DiasLaborados As Double = 0
                    DiasLaborados += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    ' Days worked are the same day concepts without DIASC, minus absences and the
                    ' absolute value of DINCAP whatever its sign, followed by the same sum over
                    ' the annual accumulated values.
                    DiasLaborados -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                    DiasLaborados += _Anuales.Item("DVIG").AcumuladoMensual + _Anuales.Item("SEPD").AcumuladoMensual + _Anuales.Item("DPEND").AcumuladoMensual + _Anuales.Item("DVAC").AcumuladoMensual
                    DiasLaborados -= _Anuales.Item("DAUS").AcumuladoMensual + IIf(_Anuales.Item("DINCAP").AcumuladoMensual < 0, _Anuales.Item("DINCAP").AcumuladoMensual * -1, _Anuales.Item("DINCAP").AcumuladoMensual)

                    ' For workers flagged Aplica_Dev_ISR with a negative IMP1, the negated IMP1
                    ' goes to 800, 51 is cleared, and 51A becomes minus the credit prorated by
                    ' days worked: CRED 300, DiasMes 30 and 30 days give -300.
                    If aTrabajador.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1 'Saldo a favor
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / DiasMes * DiasLaborados * -1)
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not aTrabajador.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captured 51 or 51A values override the computed ones and clear the opposite
                ' entry. The 51A check runs last, so if both are captured 51A wins and 51 is zero.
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
            ' The worker's Clave is added to the message to identify which worker failed.
            MessageBox.Show("d_51_ISR_ (" + aTrabajador.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's ISR from this period's PGR1. It multiplies PGR1 by the periods still
    ''' remaining, adds what has already accumulated, takes the tax and credit still owed for the
    ''' month, and spreads them evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
      )

        Dim aTrabajador As CLS_TRABAJADORc
        Try
            aTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim _Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _Periodo As CLS_PERIODO = mPERIODO
                Dim _Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim _LimiteInferior, _CuotaFija, _Excedente, _PorcentajeExcedente As Double
                Dim _ImpuestoMarginal As Double
                Dim _Isr As Double
                Dim _Diferencial As Double
                Dim _DiasIntegrados, _DiasIntegradosAnteriores, _DiasIntegradosPeriodos, ProporciondeDiasIntegrados As Double
                Dim mTabla As CLS_TABLAS_IMPUESTOS
                Dim mTabla115 As CLS_TABLAS_IMPUESTOS
                'Inicializo Variables
                'Inicia Nuevo ISR
                '// El código para calcular el ISR de nóminas

                Dim Secuencia As Integer
                ' Remaining periods include the current one: SecuenciasMes 4 and SecuenciaActual 2
                ' give 3. The clamp to at least 1 also keeps the later divisions by Secuencia
                ' nonzero.
                Secuencia = _Periodo.SecuenciasMes - _Periodo.SecuenciaActual + 1
                If Secuencia <= 0 Then Secuencia = 1

                ' A captured PGR1 Cap1 is used directly as the monthly base; otherwise the base is
                ' Total * Secuencia + accumulated, so 3000 * 3 + 3000 = 12000.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    _DiasIntegradosPeriodos = .Item("PGR1").Total
                Else
                    _DiasIntegradosPeriodos = (.Item("PGR1").Total) * Secuencia + _Anuales.Item("PGR1").AcumuladoMensual
                End If


                ' The gate tests this period's PGR1 Total, not the projected base.
                If .Item("PGR1").Total > 0 Then 'Si tenemos un monto positivo, empezamos a calcular
                    '1) Proporción de días integrados en el perido \ periodos anteriores _ acumulado anteriores + Actual

                    ProporciondeDiasIntegrados = _DiasIntegradosPeriodos

                    mTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProporciondeDiasIntegrados)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProporciondeDiasIntegrados)
                    mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProporciondeDiasIntegrados)
                    'Manejo limites
                    'Se calcula el impuesto el objetivo es tener un valor negativo
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        _LimiteInferior = mTabla.LimiteInferior
                        _CuotaFija = mTabla.CuotaFija
                        _Excedente = mTabla.Excedente / 100
                        ''------------------------------------------------------------------------------------------------------------------------
                        _ImpuestoMarginal = (ProporciondeDiasIntegrados - _LimiteInferior) * _Excedente + _CuotaFija

                        ' Monthly tax minus the IMP1 already accumulated is the tax still owed for
                        ' the month.
                        .Item("IMP1").Total = _ImpuestoMarginal - _Anuales.Item("IMP1").AcumuladoMensual

                    End If

                    'Otro Credito
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        _Diferencial = mTabla115.CuotaFija
                        ' The credit still owed is the table credit minus CRED already
                        ' accumulated.
                        .Item("CRED").Total = _Diferencial - _Anuales.Item("CRED").AcumuladoMensual
                    End If

                    ' What is still owed is spread evenly over the remaining periods, for example
                    ' 900 / 3 = 300. Captured IMP1 or CRED values are divided as well, so their
                    ' Cap1 must hold the remaining monthly amount.
                    .Item("IMP1").Total = .Item("IMP1").Total / Secuencia
                    .Item("CRED").Total = .Item("CRED").Total / Secuencia

                Else
                    ' With no positive PGR1 the result is zero, and in that case 51 and 51A keep
                    ' their earlier values.
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                _Isr = .Item("IMP1").Total - .Item("CRED").Total
                If _Isr > 0 Then
                    '//51 es un cargo
                    .Item("51").Total = _Isr
                    .Item("51A").Total = 0
                ElseIf _Isr < 0 Then
                    '// 51A es el devuelto de ISR 
                    .Item("51").Total = 0
                    .Item("51A").Total = _Isr
                End If

                ' A captured 51 takes its first nonzero capture and clears 51A. If all three
                ' captures are zero the computed 51 stays but 51A is still cleared. The 51A check
                ' runs afterwards, so it wins if both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + aTrabajador.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole computation, including the Operacion argument, to
    ''' CalculaISRNominaIncisoCMixto; this wrapper only reports its errors.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(
   ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal Operacion As String
     )

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla, which receives no annual accumulated collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      )

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS) '21/ENERO/22 Se modifico variable firma (Ya que el procedimiento ya calcula los campos total, cap1, cap2 y cap3 de los conceptos de percepcion.)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try

    End Function


    ''Nivel 3)Calculos Finiquito
    '------
    'Devolucion del ISR del Reglamento Articulo 148 - 142
    Function d_51B_ISR_RLISR_ART_148142_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
       )

        ' A captured Cap1 becomes the Total, and Exento and Gravado are zeroed on every call
        ' whether or not the entry is captured.
        Try
            With mCONCEPTOS

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If

                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try


    End Function
    'Devolucion del ISR del Reglamento Articulo 198 (Indemnizaciones)
    Function d_51C_ISR_INDEM_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
      )

        ' Same pattern for 51C: a captured Cap1 sets the Total and the taxable split is always
        ' zeroed.
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try

    End Function

    Function d_51D_ISR_AJUSTE_ANUAL_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        )

        ' Same pattern for 51D; d_51D_AjusteAnualIspt handles a captured 51D differently by moving
        ' it into 890Z or 590Z.
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try

    End Function
    '-------------

    '  * Formula para calcular el Impuesto Articulo 86 del Reglamento
    ' * en los conceptos 51b y 51c
    Function d_51x_REGLAMENTO_86_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      )

        ' Builds 51B from three parts, one for each of concepts 30, 21 and 29 marked Reglamento
        ' 86. Each part comes from the tax on 30 days of wage compared with the tax on that wage
        ' plus a 30/365 share of the concept; the extra tax divided by the share gives a rate,
        ' which is then applied to the full concept amount.
        Dim mISR As New CLS_IMPUESTOS
        Dim subsidioAnual As New CLS_IMPUESTOS
        Dim salDev_INDEM As New CLS_IMPUESTOS
        Dim I30_1 As Double
        Dim I30_2 As Double


        Dim D_Anuales As Double
        Dim D_Anuales_MasD30 As Double
        Dim isrAnuales As Double
        Dim isrAnualesMasD30 As Double
        Dim isrDifDevol As Double
        Dim devol_D30 As Double
        Dim tasaEfect As Double
        Dim devol_gx As Double
        Dim devol_g As Double
        Dim dias30 As Integer
        Dim devISR_INDEM As Double

        Try
            With mCONCEPTOS
                dias30 = 30
                ' The reference income is 30 days of wage, for example 500 * 30 = 15000; mISR then
                ' holds the tax on that income alone.
                I30_1 = mTRABAJADOR.SueldoDiario * dias30

                'tabla tipo 113
                'calculos 30
                mISR.CalculoReglamento113SinSubsEmp_(I30_1)

                '79/ISRSaldoDevol / Para saber si aplica algun salario diario (Salario Diario * 30)-- Use diasDev
                If .Item("30").Reglamento = 86 Then 'Si aplico el impuesto 30 de forma especial

                    ' A captured 51B skips this computation and uses its Cap1 as the concept 30
                    ' part.
                    If .Item("51B").Capturado Then 'Si el valor fue capturado
                        devol_D30 = .Item("51B").Cap1
                    Else
                        '1)Determinar valor 30 Anuales a aplicar tasa / 365 / 30 o 15 
                        D_Anuales = (.Item("30").Total - .Item("EX30").Total)
                        ' The taxable part of 30 is turned into a 30-day share: (100000 - 20000) /
                        ' 365 * 30 = 6575.34, added to 15000 to give 21575.34.
                        D_Anuales = (D_Anuales / 365) * dias30

                        'Sumar el Importe D30 anuales + Ingreso por Servicio
                        I30_2 = I30_1 + D_Anuales

                        'Calcular el ISR
                        subsidioAnual.CalculoReglamento113SinSubsEmp_(I30_2)

                        ' The difference is the extra tax caused only by adding the share.
                        isrDifDevol = subsidioAnual.ISPT - mISR.ISPT

                        If D_Anuales <> 0 Then
                            ' If the extra tax is 1400, the rate is 1400 / 6575.34 ≈ 0.2129, and
                            ' applied to the full 80000 it gives about 17033. The zero check above
                            ' avoids dividing by zero when the concept nets to nothing.
                            tasaEfect = isrDifDevol / D_Anuales
                            devol_D30 = (.Item("30").Total - .Item("EX30").Total) * tasaEfect
                        Else
                            devol_D30 = 0
                        End If

                        'Si en el finiquito se paga la PTU o el Complemento ya no se aplica la 51B, 87
                        If (.Item("890Z").Capturado = True Or .Item("590Z").Capturado = True) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            devol_D30 = 0
                        End If
                    End If

                Else
                    devol_D30 = 0
                End If

                'Ahora validar el articulo 21 honorarios
                If .Item("21").Reglamento = 86 Then

                    ' Concept 21 uses the same method net of EX21, and reuses salDev_INDEM for the
                    ' combined tax.
                    D_Anuales = .Item("21").Total - .Item("EX21").Total
                    D_Anuales = (D_Anuales / 365) * dias30

                    'Sumar el Importe D30 anuales + Ingreso por Servicio
                    I30_2 = I30_1 + D_Anuales

                    'Calcular el ISR
                    salDev_INDEM.CalculoReglamento113SinSubsEmp_(I30_2)

                    isrDifDevol = salDev_INDEM.ISPT - mISR.ISPT

                    'Valor en efectivo
                    If D_Anuales <> 0 Then
                        tasaEfect = isrDifDevol / D_Anuales
                        devol_g = (.Item("21").Total - .Item("EX21").Total) * tasaEfect
                    Else
                        devol_g = 0
                    End If

                Else
                    devol_g = 0
                End If

                If .Item("29").Reglamento = 86 Then

                    ' Concept 29 uses its full Total with no exempt amount subtracted, and its
                    ' rate is applied to that full Total.
                    D_Anuales = .Item("29").Total
                    D_Anuales = (D_Anuales / 365) * dias30

                    'Sumar el Importe D30 anuales + Ingreso por Servicio
                    I30_2 = I30_1 + D_Anuales

                    'Calcular el ISR
                    salDev_INDEM.CalculoReglamento113SinSubsEmp_(I30_2)
                    isrDifDevol = salDev_INDEM.ISPT - mISR.ISPT

                    'Valor en efectivo
                    If D_Anuales <> 0 Then
                        tasaEfect = isrDifDevol / D_Anuales
                        devol_gx = .Item("29").Total * tasaEfect
                    Else
                        devol_gx = 0
                    End If
                Else
                    devol_gx = 0
                End If
                'END-Ahora validar el articulo 21 honorarios


                'Sumamos todas las devoluciones  
                If .Item("51B").Capturado Then
                    ' A captured 51B wins; otherwise the three parts are summed and a negative sum
                    ' is floored at zero.
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = (devol_D30 + devol_g + devol_gx)

                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' In special periods without IsEspecial2, the regular withholding entries 51, 51A,
                ' IMP1 and CRED are cleared.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0

                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function

    'End-Calculos de Finiquito

    Function d_51D_AjusteAnualIspt(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'ISPT
        Try
            ' The sign of a captured 51D routes it: a negative Cap1 becomes a positive 890Z Total
            ' (-250 gives 250), and a positive Cap1 becomes the 590Z Total. 51D is then fully
            ' reset and uncaptured, so it is not applied itself and a second call does nothing. A
            ' zero Cap1 only resets it.
            Dim C51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If C51D.Capturado Then
                If C51D.Cap1 <> 0 Then
                    If C51D.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = C51D.Cap1 * (-1)
                    ElseIf C51D.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = C51D.Cap1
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
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

End Class
