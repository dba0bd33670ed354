' Payroll concept calculations for one worker and period: each method reads and writes entries of
' a concept collection keyed by code strings, and an annual collection supplies month-to-date
' accumulations. Throughout, a captured entry (Capturado with Cap1) overrides the computed Total.
' p_45_ValesDespensa adds the taxable part of "45" into "PSGR", which the bracket-based methods
' d_51_ISPT_ and d_51_ISPT_Proyecta read, so it must run before them; d_53_VALES_DESPENSA_ mirrors
' "45" and also belongs after it. The d_51 methods fill "IMP1", "CRED", "51" and "51A", and
' d_51x_REGLAMENTO_86_ zeroes these in some special periods, so its effect depends on running
' after them. Each method catches its own exceptions and reports them in a message box, leaving in
' place any writes made before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.LOGIC

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

#Region " Abstractas "

#End Region

    ''' <summary>
    ''' Computes "45" from this period's days plus month-to-date days and caps it by a daily
    ''' reference times those days. It then takes an exempt part limited by the monthly allowance
    ''' left after "EX49". When the result is not positive nothing is written, so "45", "49", "EX49"
    ''' and "PSGR" keep their prior values. mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim vDiasTotal As Double = 0.0

            With mCONCEPTOS
                ' Days under "DINCAP", "DIAST" and "DIASM" are added on top of the base days
                ' computed below.
                Dim vDiasT_Incap As Double = (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total)

                vDiasTotal = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' "DIASO" offsets "DAUS" before the subtraction, so only the net absence count
                ' reduces the days; e.g. 3 under "DAUS" with 1 under "DIASO" removes 2 days.
                vDiasTotal = vDiasTotal - (.Item("DAUS").Total - .Item("DIASO").Total) ' 1.1.10.6
                vDiasTotal = vDiasTotal + vDiasT_Incap

                ' A worker hired inside the period gets calendar days from hire date to period
                ' end, inclusive, replacing the concept-based count; hired on the 10th with the
                ' period ending on the 15th gives 5 + 1 = 6.
                If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                    vDiasTotal = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                End If

            End With

            Dim vDiasAcumulado As Double = 0.0
            With mANUALES

                ' 1.1.10.6

                Dim vDiasT_Incap As Double = (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual)
                ' Same day formula as for the current period, applied to the monthly accumulations
                ' of the annual collection.
                vDiasAcumulado = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                vDiasAcumulado = vDiasAcumulado - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual) ' 1.1.10.6
                vDiasAcumulado = vDiasAcumulado + vDiasT_Incap
            End With

            ' This sum of "21" and "02R" (current totals plus monthly accumulations) is added to a
            ' salary amount in the formulas below, not to a day count.
            Dim vDiasPensIng As Double = mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02R").Total + mANUALES.Item("21").AcumuladoMensual + mANUALES.Item("02R").AcumuladoMensual

            Dim vDiasReal As Double = vDiasTotal + vDiasAcumulado
            ' Calendar days of the month the period starts in; category "S" uses this as its day
            ' count.
            Dim vDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' IIf evaluates both choices and returns Object, converted to Double on assignment.
            ' "45" separately decides which daily reference drives the cap (AplicaUma = "SI") and
            ' which drives the exempt allowance (Exento_UMA).
            Dim vUMADiaria As Double = (IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim vUMADiarioExento As Double = (IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            Dim vDiasCalc As Double = vUMADiaria * 30.0
            ' The cap is the daily reference times the real days; e.g. 100 a day over 15 days
            ' gives 100 * 30 / 30 * 15 = 1500.
            vDiasCalc = (vDiasCalc / 30.0) * vDiasReal ' UMA

            ' The monthly exempt allowance is 30 days of the exempt reference minus what "EX49"
            ' has already accumulated this month, floored at zero; e.g. 100 * 30 = 3000 less 2000
            ' accumulated leaves 1000.
            Dim vExentoAuxPermitido As Double = vUMADiarioExento * 30.0                   'Dias a calcular 
            vExentoAuxPermitido = vExentoAuxPermitido - mANUALES.Item("EX49").AcumuladoMensual
            vExentoAuxPermitido = IIf(vExentoAuxPermitido <= 0, 0, vExentoAuxPermitido)

            Dim vDespensa As Double = 0.0

            ' A captured amount is taken as is, without the day-based cap; only its exempt part is
            ' limited to the remaining allowance.
            If mCONCEPTOS("45").Capturado Then

                vDespensa = mCONCEPTOS("45").Cap1

                If vDespensa > vExentoAuxPermitido Then
                    vExentoAuxPermitido = vExentoAuxPermitido
                Else
                    vExentoAuxPermitido = vDespensa
                End If

            Else

                Dim vFactCreditoCp As Double = 0.0
                Dim vFactCreditoSp As Double = 0.0

                ' Category "C" is computed every period from the current days, and category "S"
                ' only in month-end periods over the whole month's calendar days; both exclude
                ' TipoFactor "CAD". Any other case leaves vDespensa at zero, so nothing is
                ' written.
                If (mTRABAJADOR.TipoFactor.Trim <> "CAD") And (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                    vFactCreditoCp = gPARAMS02.ValesDespensaCp
                    vDespensa = (mTRABAJADOR.SueldoDiario * vDiasTotal + vDiasPensIng) * vFactCreditoCp
                End If

                If (mPERIODO.IsMesFin) And (mTRABAJADOR.TipoFactor.Trim <> "CAD") And (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                    vFactCreditoSp = gPARAMS02.ValesDespensaSp
                    vDespensa = (mTRABAJADOR.SueldoDiario * vDiasMes + vDiasPensIng) * vFactCreditoSp
                End If

                ' E.g. salary 200 over 15 days with factor 0.1 gives 300. Against a cap of 1500 it
                ' stays 300, and with 1000 of allowance left it is fully exempt.
                If vDespensa > vDiasCalc Then vDespensa = vDiasCalc

                'Ternerio para el auxiliar 
                If vDespensa > vExentoAuxPermitido Then
                    vExentoAuxPermitido = vExentoAuxPermitido
                Else
                    vExentoAuxPermitido = vDespensa
                End If

            End If


            If vDespensa > 0 Then

                With mCONCEPTOS

                    ' "EX49" receives the exempt amount as well; its monthly accumulation in the
                    ' annual collection is what shrinks the allowance computed above.
                    .Item("45").Total = vDespensa
                    .Item("45").Exento = vExentoAuxPermitido

                    .Item("49").Total = vExentoAuxPermitido
                    .Item("49").Exento = vExentoAuxPermitido

                    .Item("EX49").Total = vExentoAuxPermitido

                    ' "PSGR" is incremented, not assigned, so running this method twice in one
                    ' calculation adds the taxable part twice; e.g. total 300 with 200 exempt adds
                    ' 100.
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)

                End With
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture replaces the "46" Total; otherwise the existing Total is kept. Either way the
    ''' entry is fully taxable: Exento is zeroed and Gravado equals Total.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If

                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The "890Z" Total follows its capture when present. d_51D_AjusteAnualIspt can also set this
    ''' Total without marking the entry captured, and such a value is left untouched here.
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
    ''' Same override rule for "590Z", which d_51D_AjusteAnualIspt fills from a positive "51D"
    ''' capture.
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
    ''' Same rule as "46": a captured value replaces Total, and the whole Total is then Gravado.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture on "53" overwrites both the "53" and "45" Totals, but not "45" Exento or "PSGR".
    ''' Without a capture, "53" copies "45", so the copy reflects the computed value only when this
    ''' runs after p_45_ValesDespensa.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Projects the month-to-date taxable base to DiasProyecta days and runs it through the bracket
    ''' tables. The result is reduced by tax accumulated this month and scaled back to this period's
    ''' days; the credit from the third table gets the same treatment. The net decides between "51"
    ''' and "51A", and month-end corrections and capture overrides are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLimiteInf1 As Double
            Dim vCuotaFija1 As Double
            Dim vExcedente1 As Double
            Dim vBruto1 As Double
            Dim vSubsidio2 As Double
            Dim vDiasTotales As Double
            Dim vActDias As Double
            Dim vDiasProyecta As Double = gPARAMS02.DiasProyecta
            Dim vDiasPeriodo As Double = 0.0


            With mCONCEPTOS

                ' Current-period days are "DVIG", "SEPD", "DPEND", "DVAC" and "DIASC" minus
                ' "DAUS". The same formula is applied to the monthly accumulations, and the sum is
                ' the projection divisor.
                vDiasTotales = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total)
                vDiasTotales = vDiasTotales - .Item("DAUS").Total

                ' suma Ini dies
                vActDias = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                vActDias = vActDias - mANUALES.Item("DAUS").AcumuladoMensual
                ' suma Fin dies

                vDiasPeriodo = vDiasTotales + vActDias

                ' Runs only when the current period has income under "PGR1" or "PSGR"; otherwise
                ' tax, subsidy and credit are zeroed.
                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then

                    ' Current "PSGR" is left out here and added after the projection, so it enters
                    ' the base at face value instead of being scaled.
                    vBruto1 = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual

                    ' Example: 5000 over 15 days with DiasProyecta 30 projects to 10000. A
                    ' zero vDiasPeriodo leaves the amount without projection.
                    If vDiasPeriodo <> 0 Then
                        vBruto1 = vBruto1 / vDiasPeriodo * vDiasProyecta
                    End If

                    ' A captured "PGR1" replaces the projected base outright, dropping both the
                    ' accumulations and the projection.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        vBruto1 = .Item("PGR1").Total
                    End If

                    vBruto1 = vBruto1 + .Item("PSGR").Total

                    Dim objTablaImpuestos76Y As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBruto1)
                    Dim objTablaImpuestos77Y As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBruto1)
                    Dim objTablaImpuestos78Y As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBruto1)

                    vLimiteInf1 = objTablaImpuestos76Y.LimiteInferior
                    vCuotaFija1 = objTablaImpuestos76Y.CuotaFija
                    ' Excedente is held as a percentage, hence the division by 100.
                    vExcedente1 = objTablaImpuestos76Y.Excedente / 100


                    ' Example: base 10000, lower limit 8000, rate 20 and fixed fee 500 give 2000 *
                    ' 0.2 + 500 = 900. Less 300 accumulated in "IMP1" that leaves 600, and with
                    ' DiasProyecta 30 over 15 current days, 600 / 30 * 15 = 300.
                    Dim ISPT22 As Double = (vBruto1 - vLimiteInf1) * vExcedente1 + vCuotaFija1
                    ISPT22 = ISPT22 - mANUALES.Item("IMP1").AcumuladoMensual ' valor acumulado
                    ISPT22 = ISPT22 / vDiasProyecta * vDiasTotales

                    .Item("IMP1").Total = ISPT22


                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0.0

                    ' The credit is the third table's fixed amount less the month's accumulated
                    ' "CRED", scaled to the current days like the tax.
                    vSubsidio2 = objTablaImpuestos78Y.CuotaFija
                    vSubsidio2 = vSubsidio2 - mANUALES.Item("CRED").AcumuladoMensual
                    vSubsidio2 = vSubsidio2 / vDiasProyecta * vDiasTotales

                    .Item("CRED").Total = vSubsidio2

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If

                Else

                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0

                End If


                Dim vISPTNeto As Double
                ' A net of exactly zero writes neither "51" nor "51A", so both keep their previous
                ' Totals. A negative net goes to "51A" as a negative number.
                vISPTNeto = .Item("IMP1").Total - .Item("CRED").Total
                If vISPTNeto > 0 Then
                    .Item("51").Total = vISPTNeto
                    .Item("51A").Total = 0
                ElseIf vISPTNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = vISPTNeto
                End If

                ' Month-end correction, run only when "PERC" is positive. Its day count omits
                ' "DIASC" and subtracts "DINCAP" by absolute value, for both the current period
                ' and the month's accumulations.
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                    Dim vDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    Dim vDiasFind = 0.0
                    With mCONCEPTOS
                        vDiasFind += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        vDiasFind -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)) '1.1.10.6
                    End With

                    With mANUALES
                        vDiasFind += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        vDiasFind -= (.Item("DAUS").AcumuladoMensual + IIf(.Item("DINCAP").AcumuladoMensual < 0, .Item("DINCAP").AcumuladoMensual * -1, .Item("DINCAP").AcumuladoMensual)) '1.1.10.6
                    End With

                    ' With Aplica_Dev_ISR set and a negative tax, the tax's absolute value goes to
                    ' "800". "51A" becomes the credit prorated over vDiasFind; e.g. a credit of
                    ' 300 in a 30-day month with 15 days gives -150.
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / vDiasMes * vDiasFind * -1)
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not (mTRABAJADOR.Aplica_Dev_ISR) And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                End If


                ' Captures are applied last. "51A" is checked after "51", so when both are
                ' captured "51A" prevails and "51" ends at zero.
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
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' vDias counts the periods left in the month including this one, floored at 1; e.g. 4
    ''' sequences with the current one at 2 gives 3. The current "PGR1" times vDias, plus the
    ''' month's accumulation, forms an estimated monthly base. The month's remaining tax and credit
    ''' are then divided evenly across those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLimiteInf1 As Double
            Dim vCuotaFija1 As Double
            Dim vExcedente1 As Double
            Dim vBruto1 As Double
            Dim vSubsidio2 As Double
            Dim vDias As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If vDias <= 0 Then vDias = 1

            With mCONCEPTOS
                ' A captured "PGR1" is taken as the full monthly base, with no multiplication and
                ' no accumulations added.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    vBruto1 = .Item("PGR1").Total
                Else
                    ' Example: current 1000 with vDias 3 and 1000 accumulated gives a base of
                    ' 4000.
                    vBruto1 = .Item("PGR1").Total * vDias + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                vBruto1 = vBruto1 + .Item("PSGR").Total

                Dim ISPT22 As Double
                ' The tables are consulted only when "PGR1" is positive; current "PSGR" alone does
                ' not produce tax here.
                If .Item("PGR1").Total > 0 Then
                    Dim objTablaImpuestos76Y As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBruto1)
                    Dim objTablaImpuestos77Y As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBruto1)
                    Dim objTablaImpuestos78Y As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBruto1)

                    ' Captured "IMP1" and "CRED" skip the table but are still divided by vDias
                    ' below, so a capture is read as the remaining monthly amount.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        vLimiteInf1 = objTablaImpuestos76Y.LimiteInferior
                        vCuotaFija1 = objTablaImpuestos76Y.CuotaFija
                        vExcedente1 = objTablaImpuestos76Y.Excedente / 100
                        ISPT22 = ((vBruto1 - vLimiteInf1) * vExcedente1) + vCuotaFija1
                        .Item("IMP1").Total = ISPT22 - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        vSubsidio2 = objTablaImpuestos78Y.CuotaFija
                        .Item("CRED").Total = vSubsidio2 - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Even spreading: e.g. 600 of remaining tax with vDias 3 gives 200 this
                    ' period.
                    .Item("IMP1").Total = (.Item("IMP1").Total / vDias)
                    .Item("CRED").Total = (.Item("CRED").Total / vDias)

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' Same split as d_51_ISPT_ (positive net to "51", negative to "51A", zero leaves
                ' both), but without the month-end correction.
                Dim vISPTNeto As Double
                vISPTNeto = .Item("IMP1").Total - .Item("CRED").Total
                If vISPTNeto > 0 Then
                    .Item("51").Total = vISPTNeto
                    .Item("51A").Total = 0
                ElseIf vISPTNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = vISPTNeto
                End If

                ' As in d_51_ISPT_, a captured "51A" is applied last and prevails over a captured
                ' "51".
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto and passes Operacion through
    ''' unchanged; this method adds only error reporting.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaSegunTabla, which receives no annual collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture replaces the "51C" Total; Exento and Gravado are zeroed whether or not it is
    ''' captured.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same pattern for "51D". If d_51D_AjusteAnualIspt runs first it clears the capture, and this
    ''' method then only zeroes the fields.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Handles "30", "21", "29" and "34A" when their Reglamento is 86. Each payment is taxed at an
    ''' effective rate: the extra tax from adding a monthly share (amount / 365 * 30) to a 30-day
    ''' salary, divided by that share. The results are summed into "51B" unless it is captured. For
    ''' special periods that are not IsEspecial2 the regular tax entries are cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim vAguinaldo2_Borr As Double
        Dim vAguinaldo4_Borr As Double
        Dim vsueldoactual As Double
        Dim vdias As Integer
        Dim vbasegravable As Double
        Dim vFactorAnual As Double
        Dim vSueldoTotal As Double
        Dim vISR As Double
        Dim vPTUISR As Double

        Dim objImpuestos113 As New CLS_IMPUESTOS
        Dim objImpuestos114 As New CLS_IMPUESTOS
        Dim objDIFIMPUESTOS As New CLS_IMPUESTOS

        Try
            mCON = mCONCEPTOS

            vdias = 30
            ' Base tax on 30 days of the daily salary; every later calculation subtracts this
            ' ISPT.
            vsueldoactual = mTRABAJADOR.SueldoDiario * vdias

            objImpuestos113.CalculoReglamento113SinSubsEmp_(vsueldoactual)

            'Dentro del Periodo funcionales
            If mCON.Item("30").Reglamento = 86 Then 'funcionales

                ' A captured "51B" is used directly; the same capture also sets the final "51B"
                ' Total below.
                If mCON.Item("51B").Capturado Then
                    vPTUISR = mCON.Item("51B").Cap1
                Else

                    ' Only the part of "30" above "EX30" is taxed; "21" likewise subtracts "EX21",
                    ' while "29" and "34A" use their full Total.
                    vAguinaldo2_Borr = (mCON.Item("30").Total - mCON.Item("EX30").Total)
                    vbasegravable = vAguinaldo2_Borr / 365 * vdias
                    vSueldoTotal = vsueldoactual + vbasegravable

                    objImpuestos114.CalculoReglamento113SinSubsEmp_(vSueldoTotal)

                    ' Example: amount 3650 gives a share of 3650 / 365 * 30 = 300. If the tax
                    ' rises from 1000 to 1060, the rate is 60 / 300 = 0.2, and the tax on the
                    ' payment is 3650 * 0.2 = 730.
                    vISR = objImpuestos114.ISPT - objImpuestos113.ISPT

                    ' A zero share would make the rate a division by zero, so the result is set to
                    ' zero instead.
                    If vbasegravable <> 0 Then
                        vFactorAnual = vISR / vbasegravable
                        vPTUISR = (vAguinaldo2_Borr * vFactorAnual)
                    Else
                        vPTUISR = 0
                    End If

                    ' A non-zero capture on "890Z" or "590Z" cancels the "30" portion.
                    If (mCON.Item("890Z").Capturado Or mCON.Item("590Z").Capturado) And (mCON.Item("890Z").Cap1 <> 0 Or mCON.Item("590Z").Cap1 <> 0) Then
                        vPTUISR = 0
                    End If

                End If
            Else
                vPTUISR = 0
            End If

            Dim vAguinaldoISR As Double

            If mCON.Item("21").Reglamento = 86 Then 'Agui

                vAguinaldo4_Borr = mCON.Item("21").Total - mCON.Item("EX21").Total
                vbasegravable = vAguinaldo4_Borr / 365 * vdias
                vSueldoTotal = vsueldoactual + vbasegravable

                ' objDIFIMPUESTOS is shared by "21", "29" and "34A", and its ISPT is read right
                ' after each calculation, so each call must stay paired with its read.
                objDIFIMPUESTOS.CalculoReglamento113SinSubsEmp_(vSueldoTotal)

                vISR = objDIFIMPUESTOS.ISPT - objImpuestos113.ISPT

                If vbasegravable <> 0 Then
                    vFactorAnual = vISR / vbasegravable
                    vAguinaldoISR = (vAguinaldo4_Borr * vFactorAnual)
                Else
                    vAguinaldoISR = 0
                End If
            Else
                vAguinaldoISR = 0
            End If


            Dim ValesISR As Double

            If mCON.Item("29").Reglamento = 86 Then 'ValesDes
                vAguinaldo4_Borr = mCON.Item("29").Total
                vbasegravable = vAguinaldo4_Borr / 365 * vdias
                vSueldoTotal = vsueldoactual + vbasegravable

                objDIFIMPUESTOS.CalculoReglamento113SinSubsEmp_(vSueldoTotal)

                vISR = objDIFIMPUESTOS.ISPT - objImpuestos113.ISPT

                If vbasegravable <> 0 Then
                    vFactorAnual = vISR / vbasegravable
                    ValesISR = (vAguinaldo4_Borr * vFactorAnual)
                Else
                    ValesISR = 0
                End If
            Else
                ValesISR = 0
            End If


            Dim VPV As Double
            If mCON.Item("34A").Reglamento = 86 Then 'VPV

                vAguinaldo4_Borr = mCON.Item("34A").Total
                vbasegravable = vAguinaldo4_Borr / 365 * vdias
                vSueldoTotal = vsueldoactual + vbasegravable

                objDIFIMPUESTOS.CalculoReglamento113SinSubsEmp_(vSueldoTotal)

                vISR = objDIFIMPUESTOS.ISPT - objImpuestos113.ISPT

                If vbasegravable <> 0 Then
                    vFactorAnual = vISR / vbasegravable
                    VPV = (vAguinaldo4_Borr * vFactorAnual)
                Else
                    VPV = 0
                End If
            Else
                VPV = 0
            End If

            If mCON.Item("51B").Capturado Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            Else
                mCON.Item("51B").Total = (vPTUISR + vAguinaldoISR + ValesISR + VPV)

                ' A negative computed sum is floored at zero; a captured value is taken as is.
                If mCON.Item("51B").Total < 0 Then
                    mCON.Item("51B").Total = 0
                End If
            End If

            ' Clears "51A", "51", "IMP1" and "CRED" when the period is special but not
            ' IsEspecial2.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON.Item("51A").Total = 0
                mCON.Item("51").Total = 0
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured "51D" into adjustment totals: a negative capture becomes a positive "890Z"
    ''' Total, a positive one a "590Z" Total, e.g. -250 gives 250 in "890Z". A zero capture writes
    ''' neither.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCAPTURA As CLS_CONCEPTO
            vCAPTURA = mCONCEPTOS.Item("51D")
            If vCAPTURA.Capturado Then
                If vCAPTURA.Cap1 <> 0 Then
                    If vCAPTURA.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = (vCAPTURA.Cap1 * -1)
                    ElseIf vCAPTURA.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = vCAPTURA.Cap1
                    End If
                End If
                ' The capture is then reset, Capturado included, so a second call does nothing and
                ' later methods see "51D" as not captured.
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

End Class
