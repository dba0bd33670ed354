' Payroll formulas for one worker's period: each routine reads and writes entries of the concepts
' collection by key, and a captured amount in Cap1, Cap2 or Cap3 usually overrides the calculated
' Total, with the first nonzero capture winning. Earning routines add their taxable part into the
' PGR1 accumulator, which d_51_ISPT_ and d_51_ISPT_SegunTabla later read as the tax base, so those
' earnings must run first within a calculation. The regulation routines take CLS_IMPUESTOS tax
' amounts on a monthly salary, turn them into a rate and apply it to profit-share or PGR3 amounts,
' writing 51B or 51C. None of the functions returns a value; errors are shown in a message box and
' swallowed, so totals set before the failure stay as they were. Option Strict Off lets the Object
' results of IIf and DataRow fields be assigned to Double by implicit conversion.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO
#Region "FONDO AHORRO"
    ''' <summary>
    ''' Capture-only concept: when 44A is not captured its Total is left exactly as it came in, and
    ''' no accumulator such as PGR1 or EXEN is touched.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then   'SIEMPRE ENTRAN CAPTURAS
                    ' Cap1, Cap2 and Cap3 are tried in that order and the first nonzero one
                    ' becomes the Total; a captured concept with all three at zero ends with Total
                    ' 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, the amount is the annual accumulation of concept 54 minus half of the
    ''' current Total of concept 71, for example 12000 - 3000 / 2 = 10500. If 71 is calculated by
    ''' another routine, that routine has to run before this one in the same calculation.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then   'SIEMPRE ENTRAN CAPTURAS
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
                    ' Only AcumuladoAnual of 54 is used, so amounts of 54 in the current period
                    ' count only if they are already included in that accumulator.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same fallback formula as concept 43, so both concepts get the same amount unless
    ''' one of them is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then   'SIEMPRE ENTRAN CAPTURAS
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region
#Region "VALES DE DESPENSA"
    'SE CAPTURA EL IMPORTE DEL VALE DE DESPENSA
    'SE CALCULA CON UN LIMITE IMPLICITO
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Whole days of the period (DVIG plus DVAC), used below as the multiplier of the daily
        ' minimum wage for the exempt limit.
        Dim vDiasBase As Integer
        Dim LimiteExento As Double
        Dim ValesDespensa As Double = 0
        Try
            ' Only the innermost With (mCONCEPTOS) is the target of the leading-dot references
            ' below; the outer two blocks add nothing.
            With mPERIODO
            With mTRABAJADOR
            With mCONCEPTOS
                vDiasBase = .Item("DVIG").Total + .Item("DVAC").Total
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' The first limit is an absolute cap on the voucher amount: 15.2 times the minimum
                ' wage, rounded to a whole number. With a minimum wage of 100 the cap is 1520.
                LimiteExento = SalarioMinimo * 15.2
                LimiteExento = Math.Round(LimiteExento, 0)   'El exento tiene que ser un numero redondo para despues comparar con la parte exenta sin redondear
                If .Item("45").Capturado Then
                    'Siempre entra capturado
                    ValesDespensa = .Item("45").Cap1
                Else
                    Dim rowsC As DataRow()
                    ' Takes the worker's row from the global extra-data table; doubling single
                    ' quotes keeps a key that contains an apostrophe inside the quoted literal of
                    ' the filter expression. Only the first matching row is used.
                    rowsC = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If rowsC.Length > 0 Then
                        ' The stored value is a per-day amount: a null field counts as 0, and the
                        ' value is multiplied by the DVIG plus DVAC days. Example: 60 per day over
                        ' 30 days gives 1800, which the cap then cuts to 1520.
                        ValesDespensa = IIf(Not IsDBNull(rowsC(0)("vales_despensa")), rowsC(0)("vales_despensa"), 0)
                        ValesDespensa *= (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total)
                    End If
                End If
                If ValesDespensa > LimiteExento Then
                    ValesDespensa = LimiteExento
                End If
                'REDONDEAR AL SIGUIENTE ENTERO si es necesario
                If ValesDespensa - Fix(CDec(ValesDespensa)) > 0.5 Then
                    ValesDespensa = Fix(CDec(ValesDespensa)) + 1
                Else
                    ValesDespensa = Fix(CDec(ValesDespensa))
                End If
                mCONCEPTOS.Item("45").Total = ValesDespensa
                ' The second limit is for the exempt part and depends on the days: minimum wage
                ' times vDiasBase. With 100 and 30 days it is 3000, so a 1520 voucher is fully
                ' exempt; with 7 days it is 700, so 700 is exempt and 820 is taxable.
                LimiteExento = SalarioMinimo * vDiasBase
                Dim ValeDespensaExento As Double
                ValeDespensaExento = IIf(mCONCEPTOS.Item("45").Total <= LimiteExento, mCONCEPTOS.Item("45").Total, LimiteExento)
                mCONCEPTOS.Item("EX49").Total = ValeDespensaExento
                ' Both accumulators are increased with +=, so this routine must run once per
                ' calculation, after EXEN and PGR1 have been reset; a second call adds the amounts
                ' again.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total
                mCONCEPTOS.Item("45").Exento = ValeDespensaExento
                mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
            End With
            End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
#Region "SUBSIDIO POR INCAPACIDAD"
    ''' <summary>
    ''' Cap1 is multiplied by 40 percent of the daily salary, for example 250 * 0.40 * 3 = 300; Cap2
    ''' or Cap3 are taken as final amounts.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'As Double
        Try
            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.40 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                .Item("PGR1").Total += .Item("46").Total
                ' The whole amount is treated as taxable, so Gravado always equals Total here.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "AJUSTE SUELDOS NETOS"
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'As Double
        Try
            ' Captured amounts go straight into Total in order Cap1, Cap2, Cap3; with none set,
            ' the incoming Total is kept and still added to the PGR1 taxable base.
            With mCONCEPTOS
                'AL GRAVADO
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REGLAMENTO 86 PTU"
    ''' <summary>
    ''' Variant that reads the profit share from concept 31 and its exempt part EX31, uses the
    ''' calendar days of the month in which the period starts, and prorates with 30.4.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '= sueldo base
        '+ P.T.U
        '= BASE1
        '%REGLAMENTO = BASE1 / 365 * 30.4
        '+ sueldo base
        '= BASE2
        '- ISPT 1R
        ' % = ISPT CALCULADO CON BASE2 - ISPT 1R / BASE1 / 365 * 30.4
        'PTU SIN EXCENTO X % = BASE 1 * %
        'PTU SIN EXCENTO X % - el total de ISPT ya calculado = ISPT a cobrar
        Dim vBase1 As Double
        Dim vSumaBase1, vvTotalPTU, vBase2, vISPTRestaTotal, vTasaReglamento, vISPT_X_Reglamento As Double
        Dim vDiasDelMes As Integer
        Dim vImpuestoPrimeraTabla As New CLS_IMPUESTOS
        Dim vImpuestoSegundoSegunTabla As New CLS_IMPUESTOS
        Dim vImpuestoDiferencia As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' Example: a period starting in June gives 30 days, so a daily salary of 200 makes
                ' a monthly base of 6000, whose tax without employment subsidy becomes the
                ' reference amount.
                vDiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                vBase1 = mTRABAJADOR.SueldoDiario * vDiasDelMes
                vImpuestoPrimeraTabla.CalculoReglamento113SinSubsEmp_(vBase1)
                If .Item("31").Reglamento = 86 Then
                    vSumaBase1 = .Item("31").Total - .Item("EX31").Total
                    ' The taxable profit share is prorated to one month: 36500 / 365 * 30.4 =
                    ' 3040, and this is added to the monthly base to form the second base of 9040.
                    vvTotalPTU = (vSumaBase1 / 365) * 30.4
                    vBase2 = vBase1 + vvTotalPTU
                    vImpuestoSegundoSegunTabla.CalculoReglamento113SinSubsEmp_(vBase2)
                    vISPTRestaTotal = vImpuestoSegundoSegunTabla.ISPT - vImpuestoPrimeraTabla.ISPT
                    If vvTotalPTU <> 0 Then
                        ' The rate is the extra tax caused by the monthly share divided by that
                        ' share, then applied to the whole taxable share: with an extra tax of 300
                        ' on 3040 the rate is about 0.0987, and 36500 times that gives about 3602.
                        vTasaReglamento = vISPTRestaTotal / vvTotalPTU
                        vISPT_X_Reglamento = vSumaBase1 * vTasaReglamento
                    Else
                        vISPT_X_Reglamento = 0
                        'El error ocurre cuando remas el ejercicio de PTU hacia atras
                        'Solo en la nomina de Noviembre, por lo tanto se controlara para no generar ISPT
                        'sin necesidad
                    End If
                Else
                    vISPT_X_Reglamento = 0
                End If
                ' Overwrites 51B on every call, even with 0 when concept 31 is not under
                ' regulation 86, so any earlier capture placed in 51B.Total is lost unless
                ' d_51B_AJUSTE_ISPT_ runs afterwards.
                .Item("51B").Total = vISPT_X_Reglamento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISR"
    ''' <summary>
    ''' Progressive tax for the period, worked on a monthly equivalent: the taxable base is divided
    ''' by the days it covers, scaled to 30.4166 days, looked up in the tax tables, and the monthly
    ''' tax and subsidy are then scaled back to the days of the period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vListaTablaImpuestosPeriodo, vListaTablaImpuestosAplicada, vListaTablaImpuestosCredito As CLS_TABLAS_IMPUESTOS
        Dim vLimiteInferior, vCuotaFija, vExcedentes, vPorcentajeExcede As Double
        Dim vISPT, vImpuestoDeTablaAntes As Double
        Dim vSubsidio As Double
        Dim vDiasBase As Double
        Dim vBase As Double
        Dim vImpuestoCalculado As Double
        Dim vDiasCreditoAplicado As Double

        '--------------------NO HAY ABOLSO EN ESTE CALCULO-----------------------
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' DPEND days are counted with DVIG and DVAC here, unlike the vouchers routine,
                    ' which uses only DVIG and DVAC.
                    vDiasBase = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    ' Days already taxed earlier in the same month, taken from the monthly
                    ' accumulators; they are only used when the period is not the first of its
                    ' month.
                    vDiasCreditoAplicado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    If mPERIODO.IsMesInicio Then
                        If vDiasBase > 0 Then
                            vBase = .Item("PGR1").Total
                            ' vImpuestoDeTablaAntes holds the monthly-equivalent base, not a tax.
                            ' Example: PGR1 of 1400 over 7 days gives 1400 / 7 * 30.4166 =
                            ' 6083.32.
                            vImpuestoDeTablaAntes = vBase / vDiasBase * 30.4166
                        Else
                            vImpuestoDeTablaAntes = 0
                        End If
                    Else
                        ' Later periods of the month recompute on everything taxed so far: 1400
                        ' now plus 1400 accumulated over 7 + 7 days again gives a monthly
                        ' equivalent of 6083.32.
                        vBase = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        If vDiasBase + vDiasCreditoAplicado <> 0 Then
                            vImpuestoDeTablaAntes = vBase / (vDiasBase + vDiasCreditoAplicado)
                            vImpuestoDeTablaAntes *= 30.4166
                        Else
                            vImpuestoDeTablaAntes = 0
                        End If
                    End If

                    ' A captured PGR1 replaces the base and recomputes the monthly equivalent from
                    ' the current days only, without the monthly accumulation, even when the
                    ' period is not the first of the month.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        vImpuestoDeTablaAntes = IIf(vDiasBase > 0, .Item("PGR1").Total / vDiasBase * 30.4166, 0)
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        vImpuestoDeTablaAntes = IIf(vDiasBase > 0, .Item("PGR1").Total / vDiasBase * 30.4166, 0)
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        vImpuestoDeTablaAntes = IIf(vDiasBase > 0, .Item("PGR1").Total / vDiasBase * 30.4166, 0)
                    End If
                    '---------------------OBTIENE TABLA---------------------------
                    vListaTablaImpuestosPeriodo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vImpuestoDeTablaAntes)
                    vListaTablaImpuestosAplicada = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vImpuestoDeTablaAntes)
                    vListaTablaImpuestosCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vImpuestoDeTablaAntes)
                    vLimiteInferior = vListaTablaImpuestosPeriodo.LimiteInferior
                    vCuotaFija = vListaTablaImpuestosPeriodo.CuotaFija
                    vExcedentes = vListaTablaImpuestosPeriodo.Excedente
                    vPorcentajeExcede = vExcedentes / 100

                    ' Marginal formula: (base - lower limit) times the rate, plus the fixed fee.
                    ' With base 6083.32, lower limit 5000, 10 percent and fee 300, the monthly tax
                    ' is 1083.32 * 0.10 + 300 = 408.33.
                    vImpuestoCalculado = (((vImpuestoDeTablaAntes - vLimiteInferior) * vPorcentajeExcede) + vCuotaFija)
                    'OBTENER ISPT DE CALCULO
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = ((vImpuestoCalculado / 30.4166) * vDiasBase)
                    Else
                        ' The monthly tax is scaled to all days taxed so far in the month, and the
                        ' tax already withheld (accumulated IMP1) is subtracted, so IMP1 is only
                        ' the part still due; it can be negative if earlier periods withheld more.
                        .Item("IMP1").Total = (((vImpuestoCalculado / 30.4166) * (vDiasBase + vDiasCreditoAplicado)) - mANUALES.Item("IMP1").AcumuladoMensual)
                    End If

                    ' A captured IMP1 replaces the calculated tax, but only when the concept is
                    ' flagged as captured and one of its captures is nonzero.
                    If .Item("IMP1").Capturado Then
                        If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    '-------------------------------------------------------------

                    .Item("SUBS").Total = 0
                    .Item("SUBN").Total = 0

                    '---------------------------------------------------------
                    'INICIO SUBSIDIO AL PAGO
                    vSubsidio = vListaTablaImpuestosCredito.CuotaFija
                    If mPERIODO.IsMesInicio Then
                        .Item("CRED").Total = (vSubsidio / 30.4166) * vDiasBase
                    Else
                        ' Same scaling as the tax: the monthly subsidy from table 115 is spread
                        ' over all days taxed in the month, minus the CRED already applied in
                        ' earlier periods.
                        .Item("CRED").Total = (vSubsidio / 30.4166) * (vDiasBase + vDiasCreditoAplicado) - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' A nonzero CRED capture overrides the subsidy without checking the Capturado
                    ' flag, unlike IMP1.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    'FIN SUBSIDIO AL PAGO
                    'OBTIENE EL DEFINITIVO 

                    vISPT = (.Item("IMP1").Total - .Item("CRED").Total)
                    If vISPT > 0 Then
                        .Item("51").Total = vISPT
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = vISPT
                    End If
                    ' When the tax still due is negative, its absolute value goes to concept 800
                    ' and both 51 and 51A are cleared, whatever the subsidy gave.
                    If .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                    '----------------------ISPT A FAVOR-------------------------------
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    '---------------------------------------------
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Simpler tax path: the whole PGR1 of the period goes to CLS_IMPUESTOS with the period's table
    ''' name, without monthly scaling or accumulators, and tax and subsidy become IMP1 and CRED.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vImpuestoDeTablaAntes, vSubsidio, vISPT As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim vBase As Double = .Item("PGR1").Total
                    vImpuestoDeTablaAntes = 0
                    vSubsidio = 0
                    ' A zero or negative PGR1 skips both lookups, so IMP1 and CRED end at 0.
                    If vBase > 0 Then
                        vImpuestoDeTablaAntes = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, vBase)
                        vSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, vBase)
                    End If
                    .Item("IMP1").Total = vImpuestoDeTablaAntes
                    .Item("CRED").Total = vSubsidio
                    vISPT = (.Item("IMP1").Total - .Item("CRED").Total)
                    ' When tax exactly equals subsidy, both 51 and 51A end at 0.
                    If vISPT > 0 Then
                        .Item("51").Total = vISPT
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = vISPT
                    End If
                    ' A captured 51 clears 51A and takes the first nonzero capture; if all
                    ' captures are zero, 51 keeps its calculated value.
                    If .Item("51").Capturado = True Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' This check runs last, so when both 51 and 51A are flagged as captured, 51
                    ' ends at 0 and only 51A keeps a value.
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                    '--------------------------------------------------------------------------------------------------------
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant that handles two profit-share concepts, 30 and 21, each with its own exempt concept,
    ''' using a fixed 30-day month both for the monthly base and for prorating the share; the two
    ''' results are added into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '= sueldo base
        '+ P.T.U
        '= BASE1
        '%REGLAMENTO = BASE1 / 365 * 30
        '+ sueldo base
        '= BASE2
        '- ISPT 1R
        ' % = ISPT CALCULADO CON BASE2 - ISPT 1R / BASE1 / 365 * 30
        'PTU SIN EXCENTO X % = BASE 1 * %
        'PTU SIN EXCENTO X % - el total de ISPT ya calculado = ISPT a cobrar
        Dim vBase1 As Double
        Dim vISPTRestaTotal, vTasaReglamento As Double
        Dim vDiasDelMes As Integer
        Dim vImpuestoPrimeraTabla As New CLS_IMPUESTOS

        Dim vSumaBase1_30 As Double
        Dim vvTotalPTU_30 As Double
        Dim vBase2_30 As Double
        Dim vISPT_X_Reglamento_30 As Double
        Dim vImpuestoSegundoSegunTabla_30 As New CLS_IMPUESTOS

        Dim vSumaBase1_21 As Double
        Dim vvTotalPTU_21 As Double
        Dim vBase2_21 As Double
        Dim vISPT_X_Reglamento_21 As Double
        Dim vImpuestoSegundoSegunTabla_21 As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS

                ' A fixed 30 days: a daily salary of 200 always gives a base of 6000, whatever
                ' month the period falls in.
                vDiasDelMes = 30
                vBase1 = mTRABAJADOR.SueldoDiario * vDiasDelMes
                vImpuestoPrimeraTabla.CalculoReglamento113SinSubsEmp_(vBase1)


                If .Item("30").Reglamento = 86 Then
                    ' For concept 30, a captured 51B or else a captured 51D supplies the amount
                    ' directly from its Cap1, skipping the calculation; concept 21 has no such
                    ' override.
                    If .Item("51B").Capturado Then

                        vISPT_X_Reglamento_30 = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then

                        vISPT_X_Reglamento_30 = .Item("51D").Cap1
                    Else
                        vSumaBase1_30 = .Item("30").Total - .Item("EX30").Total
                        ' Example: a taxable share of 36500 gives 36500 / 365 * 30 = 3000 per
                        ' month, added to the 6000 base before the second tax calculation.
                        vvTotalPTU_30 = (vSumaBase1_30 / 365) * vDiasDelMes
                        vBase2_30 = vBase1 + vvTotalPTU_30
                        vImpuestoSegundoSegunTabla_30.CalculoReglamento113SinSubsEmp_(vBase2_30)
                        vISPTRestaTotal = vImpuestoSegundoSegunTabla_30.ISPT - vImpuestoPrimeraTabla.ISPT
                        If vvTotalPTU_30 <> 0 Then
                            vTasaReglamento = vISPTRestaTotal / vvTotalPTU_30
                            vISPT_X_Reglamento_30 = vSumaBase1_30 * vTasaReglamento
                        Else
                            vISPT_X_Reglamento_30 = 0
                            'El error ocurre cuando remas el ejercicio de PTU hacia atras
                            'Solo en la nomina de Noviembre, por lo tanto se controlara para no generar ISPT
                            'sin necesidad
                        End If
                    End If
                Else
                    vISPT_X_Reglamento_30 = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    ' Same calculation for concept 21, reusing the tax on the same salary-only
                    ' base and the shared vISPTRestaTotal and vTasaReglamento variables, which are
                    ' overwritten here.
                    vSumaBase1_21 = .Item("21").Total - .Item("EX21").Total
                    vvTotalPTU_21 = (vSumaBase1_21 / 365) * vDiasDelMes
                    vBase2_21 = vBase1 + vvTotalPTU_21
                    vImpuestoSegundoSegunTabla_21.CalculoReglamento113SinSubsEmp_(vBase2_21)
                    vISPTRestaTotal = vImpuestoSegundoSegunTabla_21.ISPT - vImpuestoPrimeraTabla.ISPT
                    If vvTotalPTU_21 <> 0 Then
                        vTasaReglamento = vISPTRestaTotal / vvTotalPTU_21
                        vISPT_X_Reglamento_21 = vSumaBase1_21 * vTasaReglamento
                    Else
                        vISPT_X_Reglamento_21 = 0
                        'El error ocurre cuando remas el ejercicio de PTU hacia atras
                        'Solo en la nomina de Noviembre, por lo tanto se controlara para no generar ISPT
                        'sin necesidad
                    End If
                Else
                    vISPT_X_Reglamento_21 = 0
                End If
                ' 51B is overwritten with the sum of both parts, so the earlier value of 51B.Total
                ' is not kept, though a captured Cap1 may already have been carried in through
                ' concept 30.
                .Item("51B").Total = vISPT_X_Reglamento_30 + vISPT_X_Reglamento_21


                ' In a period flagged IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared, leaving 51B as the only tax of that period; this only holds if the
                ' regular tax routine ran before this one.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The rate is the tax on one month of salary divided by that salary, then applied to PGR3. For
    ''' example, 300 * 31 = 9300 with a tax of 930 gives 10 percent, so a PGR3 of 5000 yields 500.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vDiasDelMes As Integer
        Dim vBase1, vISPT_X_Reglamento, vTasaReglamento As Double
        Dim vImpuestoConCompensado As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                vDiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                vBase1 = mTRABAJADOR.SueldoDiario * vDiasDelMes
                ' A zero daily salary skips the calculation and leaves 51C untouched, which also
                ' prevents the division by zero in the rate.
                If vBase1 > 0 Then
                    vImpuestoConCompensado.CalculoReglamento113_(vBase1)
                    vTasaReglamento = vImpuestoConCompensado.ISPT / vBase1
                    vISPT_X_Reglamento = .Item("PGR3").Total * vTasaReglamento
                    .Item("51C").Total = vISPT_X_Reglamento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D takes Cap1 only while Cap3 is zero; any nonzero Cap3 forces the Total to 0.01
    ''' and ignores Cap1. An uncaptured 51D is not touched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then   'SIEMPRE ENTRAN CAPTURAS
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'As Double
        ''-------------------NO HAY ABOLSO EN ESTE CALCULO-----------------------
        Try
            ' Captures override 51B in order Cap1, Cap2, Cap3; with none set, 51B keeps the value
            ' written by a regulation routine, so this must run after them for a capture to
            ' prevail.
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
    ''' A captured 51C uses only Cap1, with 0 when Cap1 is zero; otherwise the amount comes from the
    ''' worker's balance rows for 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) 'As Double
        '-------------------NO HAY ABOLSO EN ESTE CALCULO-----------------------
        Dim vCalculo As Double
        Dim Item As CLS_SALDOS
        Try
            'detectar si el trabajdor en la tabla de subsidio tiene mas 1,000.12
            'entonces el credito sera hasta el limite por ejemplo si tiene saldo de
            ' 1005.34 entonces el credito sera 1000 y su saldo disminuira a 5.34
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Without a balance collection nothing is written, so 51C keeps its incoming
                ' Total.
                If mSALDOS Is Nothing Then
                    Exit Function
                End If
                For Each Item In mSALDOS
                    With Item
                        If Item.ClaveConcepto = "51C" Then
                            ' Each 51C balance row contributes at most its Descuento amount: a
                            ' balance of 800 with a limit of 1000 adds 800 and leaves 0, and a
                            ' balance equal to the limit also adds the whole balance and leaves 0.
                            vCalculo = Item.Saldo - Item.Descuento
                            'Existe un maximo de este subsidio segun su tabla 
                            mCONCEPTOS.Item("51C").Total += IIf(vCalculo > 0, Item.Descuento, Item.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(vCalculo > 0, vCalculo, 0)
                        End If
                    End With
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
