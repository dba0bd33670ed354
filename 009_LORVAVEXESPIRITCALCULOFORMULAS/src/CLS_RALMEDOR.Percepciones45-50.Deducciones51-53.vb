' Computes individual pay concepts for one worker and one period, each function reading and
' writing entries of a shared concepts collection keyed by code strings such as "45", "51",
' "PGR1", "IMP1" and "CRED". The perception functions add their taxable part to the "PGR1"
' accumulator, and the tax functions later read "PGR1", so all perceptions must run before
' d_51_ISPT_ or d_51_ISPT_SegunTabla. d_53_VALES_DESPENSA_ copies the "45" total, so it belongs
' after p_45_ValesDespensa. Most concepts let a captured Cap1, Cap2 or Cap3 value override the
' computed one, with Cap1 checked first. Each function catches its own exception, shows it in a
' message box and returns with whatever it had already written to the collection.
Imports Espiritsanto

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the amount for concept "45" from the worker's daily salary and paid days, caps it,
    ''' rounds it to whole units and splits it into exempt and taxable parts. A failure part way
    ''' through leaves earlier writes in place.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            Dim oPeriodo = mPERIODO 'Mensual ó Quincenal
            oTrabajador = mTRABAJADOR 'Trabajador
            Dim oConceptos = mCONCEPTOS 'Conceptos
            Dim vDias As Integer
            Dim vSalarioMinimo As Double
            Dim vVales As Double
            Dim vLimite As Double
            Dim vLimEx As Double
            Dim vExentos As Double

            ' Paid days are the totals of "DVIG", "DVAC" and "02". For example, 13 + 0 + 2 gives
            ' 15 days, which feeds both the computed amount and the exempt limit below.
            vDias = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("02").Total
            vSalarioMinimo = GetSalarioMinimo_(oTrabajador, oPeriodo)   'sueldo_minimo
            ' Cap is 15.2 times the minimum salary rounded to a whole number, so a minimum of 100
            ' gives 1520.
            vLimite = vSalarioMinimo * 15.2
            vLimite = Math.Round(vLimite, 0)

            ' A captured concept uses Cap1 as it stands, and a zero Cap1 (false in the If) yields
            ' 0. Otherwise the rate depends on whether the worker type begins with "S".
            If oConceptos.Item("45").Capturado = True Then
                If oConceptos.Item("45").Cap1 Then
                    vVales = oConceptos.Item("45").Cap1
                Else
                    vVales = 0
                End If
            Else
                If Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    vVales = oTrabajador.SueldoDiario * vDias * gPARAMS02.ValesDespensaSp
                Else
                    vVales = oTrabajador.SueldoDiario * vDias * gPARAMS02.ValesDespensaCp
                End If
            End If

            ' The cap also limits a captured amount, so a Cap1 of 2000 with a 1520 cap becomes
            ' 1520.
            If vVales > vLimite Then vVales = vLimite


            ' Rounds half down: 300.6 becomes 301, but 300.5 stays 300 because only a fraction
            ' strictly above 0.5 rounds up.
            If vVales - Decimal.Truncate(vVales) > 0.5 Then
                vVales = Decimal.Truncate(vVales) + 1
            Else
                vVales = Decimal.Truncate(vVales)
            End If


            oConceptos.Item("45").Total = vVales


            ''''''''''''EXENTOS '''''''''''''''''''''
            vLimEx = vSalarioMinimo * vDias
            ' Exempt part is the smaller of the total and minimum salary times paid days. With a
            ' minimum of 100 and 15 days the limit is 1500, so a total of 301 is fully exempt and
            ' adds 0 to "PGR1".
            vExentos = IIf(oConceptos.Item("45").Total <= vLimEx, oConceptos.Item("45").Total, vLimEx)
            oConceptos.Item("EX49").Total = vExentos
            ' These lines add to "EXEN" and "PGR1" rather than set them, so running this function
            ' twice for the same collection counts the amounts twice.
            oConceptos.Item("EXEN").Total += oConceptos.Item("EX49").Total
            oConceptos.Item("PGR1").Total += oConceptos.Item("45").Total - oConceptos.Item("EX49").Total
            oConceptos.Item("49").Exento = vExentos
            oConceptos.Item("49").Gravado = oConceptos.Item("49").Total - oConceptos.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + oTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "46" from the first nonzero captured field and adds the whole amount to "PGR1"
    ''' as taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR

            ' Cap1 is multiplied by 40% of the daily salary, so Cap1 = 5 with a daily salary of
            ' 200 gives 400. Cap2 and Cap3 are taken as final amounts. If all three are zero,
            ' Total keeps whatever value it already had.
            If oConceptos.Item("46").Cap1 <> 0 Then
                oConceptos.Item("46").Total = oTrabajador.SueldoDiario * 0.4 * oConceptos.Item("46").Cap1
            ElseIf oConceptos.Item("46").Cap2 <> 0 Then
                oConceptos.Item("46").Total = oConceptos.Item("46").Cap2
            ElseIf oConceptos.Item("46").Cap3 <> 0 Then
                oConceptos.Item("46").Total = oConceptos.Item("46").Cap3
            End If

            oConceptos.Item("PGR1").Total += oConceptos.Item("46").Total
            oConceptos.Item("46").Exento = 0
            oConceptos.Item("46").Gravado = oConceptos.Item("46").Total - oConceptos.Item("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "50" from the first nonzero of Cap1, Cap2 or Cap3, leaving the existing Total
    ''' when all are zero. The full amount is added to "PGR1" and marked fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oConceptos = mCONCEPTOS

            If oConceptos.Item("50").Cap1 <> 0 Then
                oConceptos.Item("50").Total = oConceptos.Item("50").Cap1
            ElseIf oConceptos.Item("50").Cap2 <> 0 Then
                oConceptos.Item("50").Total = oConceptos.Item("50").Cap2
            ElseIf oConceptos.Item("50").Cap3 <> 0 Then
                oConceptos.Item("50").Total = oConceptos.Item("50").Cap3
            End If

            oConceptos.Item("PGR1").Total += oConceptos.Item("50").Total
            oConceptos.Item("50").Exento = 0

            oConceptos.Item("50").Gravado = oConceptos.Item("50").Total - oConceptos.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Computes the tax on the taxable part of concept "31" into "51B" when that concept is flagged
    ''' Reglamento 86. The rate is the extra tax that a prorated slice of the amount adds on top of
    ''' one month's salary.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim obj113 As New CLS_IMPUESTOS
        Dim obj113a As New CLS_IMPUESTOS
        Dim obj113b As New CLS_IMPUESTOS
        Try
            Dim oConceptos = mCONCEPTOS
            ' The month length comes from the period's start date, so a January period uses 31
            ' days and a February one uses 28 or 29.
            Dim vDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim vSueldoMes As Double = mTRABAJADOR.SueldoDiario * vDiasMes


            Dim vGravadoMensual As Double

            Dim vBaseMesCalendario As Double

            ' Baseline tax on the monthly salary alone. The run on the salary plus the slice is
            ' compared against it below.
            obj113.CalculoReglamento113SinSubsEmp_(vSueldoMes)


            If oConceptos.Item("31").Reglamento = 86 Then
                vGravadoMensual = oConceptos.Item("31").Total - oConceptos.Item("EX31").Total
                ' Spreads the taxable amount over 365 days and takes a 30.4-day slice. For
                ' example, 3650 taxable gives a slice of 304.
                vBaseMesCalendario = vGravadoMensual / 365 * 30.4
                Dim vBaseMesActual As Double = vSueldoMes + vBaseMesCalendario

                obj113a.CalculoReglamento113SinSubsEmp_(vBaseMesActual)

                ' Marginal tax of the slice. If ISPT(9604) minus ISPT(9300) is 30, the rate is 30
                ' / 304, and "51B" becomes 3650 × 30 / 304 ≈ 360.2.
                Dim vImpuestoMesCalendario As Double = obj113a.ISPT - obj113.ISPT
                ' A zero slice (no taxable amount) would divide by zero, so "51B" is set to 0
                ' instead.
                If vBaseMesCalendario <> 0 Then
                    Dim vTasaDif_ As Double = vImpuestoMesCalendario / vBaseMesCalendario
                    oConceptos.Item("51B").Total = vGravadoMensual * vTasaDif_
                Else
                    oConceptos.Item("51B").Total = 0
                End If


            Else
                oConceptos.Item("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax for the period directly from "PGR1" through the period's tax table, stores
    ''' the tax and subsidy, and splits their difference into "51" (positive) or "51A" (negative).
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            Dim oConceptos = mCONCEPTOS

            Dim vBaseMensual = oConceptos.Item("PGR1").Total
            Dim vImpuesto As Double = 0
            Dim vSubsidio As Double = 0

            ' When "PGR1" is zero or negative, both tax and subsidy stay 0.
            If vBaseMensual > 0 Then
                vImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, vBaseMensual)
                vSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, vBaseMensual)
            End If

            oConceptos.Item("IMP1").Total = vImpuesto
            oConceptos.Item("CRED").Total = vSubsidio
            Dim vImpuestoNeto As Double = oConceptos.Item("IMP1").Total - oConceptos.Item("CRED").Total

            ' A net of exactly zero matches neither branch, so "51" and "51A" keep the values they
            ' already held.
            If vImpuestoNeto > 0 Then
                oConceptos.Item("51").Total = vImpuestoNeto
                oConceptos.Item("51A").Total = 0
            ElseIf vImpuestoNeto < 0 Then
                oConceptos.Item("51").Total = 0
                oConceptos.Item("51A").Total = vImpuestoNeto
            End If


            ' A captured "51" clears "51A" and takes the first nonzero captured field. This block
            ' runs before the "51A" block, so when both are captured, "51A" wins and "51" ends at
            ' 0.
            If oConceptos.Item("51").Capturado = True Then
                oConceptos.Item("51A").Total = 0

                If oConceptos.Item("51").Cap1 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                ElseIf oConceptos.Item("51").Cap2 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap2
                ElseIf oConceptos.Item("51").Cap3 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap3
                End If
            End If


            If oConceptos.Item("51A").Capturado = True Then
                oConceptos.Item("51").Total = 0

                If oConceptos.Item("51A").Cap1 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                ElseIf oConceptos.Item("51A").Cap2 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap2
                ElseIf oConceptos.Item("51A").Cap3 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" + oTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period tax by turning taxable income into a 30.4166-day monthly base, applying
    ''' the bracket table, and prorating the result back to paid days. Outside the first period of
    ''' the month it uses month-to-date figures from mANUALES and subtracts the tax and credit
    ''' already accumulated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            Dim oConceptos = mCONCEPTOS
            Dim mPeriodo_ = mPERIODO

            Dim mManuales = mANUALES

            ' Current paid days are "DVIG" + "DVAC" + "DPEND", and vDiasPagoA holds the same three
            ' already accumulated this month.
            Dim vDiasPago = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total
            Dim vDiasPagoA = mManuales.Item("DVIG").AcumuladoMensual + mManuales.Item("DPEND").AcumuladoMensual + mManuales.Item("DVAC").AcumuladoMensual

            Dim vBase As Double  ' Base ISPT

            ' In the first period of the month only current income counts. For example, 3000 over
            ' 15 days gives a base of 3000 / 15 × 30.4166 ≈ 6083.32.
            If mPeriodo_.IsMesInicio = True Then
                If vDiasPago > 0 Then
                    vBase = oConceptos.Item("PGR1").Total / vDiasPago * 30.4166
                Else
                    vBase = 0
                End If
            Else
                ' Later periods average month-to-date income over month-to-date days. For example,
                ' 3000 now plus 3000 accumulated over 15 + 15 days gives 6000 / 30 × 30.4166 ≈
                ' 6083.32.
                vBase = oConceptos.Item("PGR1").Total + mManuales.Item("PGR1").AcumuladoMensual
                If vDiasPago + vDiasPagoA <> 0 Then
                    vBase = vBase / (vDiasPago + vDiasPagoA)
                    vBase = vBase * 30.4166
                Else
                    vBase = 0
                End If
            End If

            ' A captured "PGR1" replaces the income total, and the base is recomputed from current
            ' days only, even outside the first period of the month.
            If oConceptos.Item("PGR1").Cap1 <> 0 Then
                oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap1
                vBase = oConceptos.Item("PGR1").Total / vDiasPago * 30.4166
            ElseIf oConceptos.Item("PGR1").Cap2 <> 0 Then
                oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap2
                vBase = oConceptos.Item("PGR1").Total / vDiasPago * 30.4166
            ElseIf oConceptos.Item("PGR1").Cap3 <> 0 Then
                oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap3
                vBase = oConceptos.Item("PGR1").Total / vDiasPago * 30.4166
            End If

            ' sueldos_netos  
            Dim vTablaIsptSueldoBruto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBase)

            Dim vTablaIsptSueldoNeto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBase)

            Dim vTablaSubsidioGeneral = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBase)
            ' fin sueldos netos 
            Dim vLimiteInferior As Double = vTablaIsptSueldoBruto.LimiteInferior
            ' The bracket row is chosen by the monthly base. Excedente is stored as a percentage
            ' and divided by 100 here.
            Dim vCuotaFija As Double = vTablaIsptSueldoBruto.CuotaFija
            Dim vExcedente As Double = vTablaIsptSueldoBruto.Excedente / 100
            ' Tax is (base − lower limit) × rate + fixed fee. With a base of 6083.32, a limit of
            ' 5000, a rate of 10% and a fee of 300, this gives 108.33 + 300 = 408.33.
            Dim vIsisptLimInf As Double = (vBase - vLimiteInferior) * vExcedente
            Dim vIspt As Double = vIsisptLimInf + vCuotaFija

            If mPeriodo_.IsMesInicio = True Then
                oConceptos.Item("IMP1").Total = vIspt / 30.4166 * vDiasPago
            Else
                ' Prorates the monthly tax to month-to-date days and subtracts the tax already
                ' withheld this month, so the result can go negative when earlier periods withheld
                ' more.
                oConceptos.Item("IMP1").Total = (vIspt / 30.4166 * (vDiasPago + vDiasPagoA)) - mManuales.Item("IMP1").AcumuladoMensual
            End If

            ' A captured "IMP1" replaces the computed tax before the credit is netted against it.
            If oConceptos.Item("IMP1").Capturado Then
                If oConceptos.Item("IMP1").Cap1 <> 0 Then
                    oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
                ElseIf oConceptos.Item("IMP1").Cap2 <> 0 Then
                    oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap2
                ElseIf oConceptos.Item("IMP1").Cap3 <> 0 Then
                    oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap3
                End If
            End If

            oConceptos.Item("SUBS").Total = 0
            oConceptos.Item("SUBN").Total = 0

            ' The credit comes from the fixed fee of the subsidy-table row for the same base. It
            ' is prorated and has the accumulated amount subtracted, in the same way as the tax.
            Dim vCreditoMensual = vTablaSubsidioGeneral.CuotaFija



            If mPeriodo_.IsMesInicio = True Then
                oConceptos.Item("CRED").Total = vCreditoMensual / 30.4166 * vDiasPago
            Else
                oConceptos.Item("CRED").Total = vCreditoMensual / 30.4166 * (vDiasPago + vDiasPagoA) - mManuales.Item("CRED").AcumuladoMensual
            End If

            ' Any nonzero "CRED" cap field overrides the credit, whether or not the concept is
            ' flagged Capturado.
            If oConceptos.Item("CRED").Cap1 <> 0 Then
                oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
            ElseIf oConceptos.Item("CRED").Cap2 <> 0 Then
                oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap2
            ElseIf oConceptos.Item("CRED").Cap3 <> 0 Then
                oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap3
            End If

            Dim vNeto As Double = oConceptos.Item("IMP1").Total - oConceptos.Item("CRED").Total

            ' A zero or negative net puts the value in "51A", so a net of 0 sets both "51" and
            ' "51A" to 0.
            If vNeto > 0 Then
                oConceptos.Item("51").Total = vNeto
                oConceptos.Item("51A").Total = 0
            Else
                oConceptos.Item("51").Total = 0
                oConceptos.Item("51A").Total = vNeto
            End If


            ' When the month-to-date adjustment drives the tax below zero, the excess goes to
            ' "800" as a positive amount, and both "51" and "51A" are cleared.
            If oConceptos.Item("IMP1").Total < 0 Then
                oConceptos.Item("800").Total = oConceptos.Item("IMP1").Total * -1
                oConceptos.Item("51").Total = 0
                oConceptos.Item("51A").Total = 0
            End If


            ' These captures run after the clearing above, so a captured value still takes effect
            ' when "IMP1" is negative. Numeric cap fields in an If are true when nonzero.
            If oConceptos.Item("51").Capturado Then
                If oConceptos.Item("51").Cap1 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                ElseIf oConceptos.Item("51").Cap2 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap2
                ElseIf oConceptos.Item("51").Cap3 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap3
                End If
            End If

            ' "51A" cap fields apply whenever one is nonzero, with no Capturado check.
            If oConceptos.Item("51A").Cap1 Then
                oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
            ElseIf oConceptos.Item("51A").Cap2 Then
                oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap2
            ElseIf oConceptos.Item("51A").Cap3 Then
                oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + oTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts into "51B" the tax on concepts "30" and "21" when each is flagged Reglamento 86. Each
    ''' amount is taxed at the marginal rate that its 30-day slice adds over a fixed 30-day salary.
    ''' Both use the same baseline tax.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim obj113 As New CLS_IMPUESTOS
        Dim obj113a As New CLS_IMPUESTOS
        Dim obj113aPremio As New CLS_IMPUESTOS
        Try
            Dim oConceptos = mCONCEPTOS

            ' The month is fixed at 30 days, unlike the PTU variant, which uses the calendar month
            ' length.
            Dim vDiasMes As Integer = 30
            Dim vSueldoMes As Double = mTRABAJADOR.SueldoDiario * vDiasMes
            Dim vGravadoMensual As Double
            Dim vBaseMesCalendario As Double


            Dim vSueldoMesActual As Double
            Dim vTasaDif_aguinaldo As Double


            obj113.CalculoReglamento113SinSubsEmp_(vSueldoMes)

            If oConceptos.Item("30").Reglamento = 86 Then
                ' For concept "30", a captured "51B" or else a captured "51D" supplies Cap1
                ' directly as the tax, and the computed rate is skipped. These captures affect
                ' only the "30" part, and the "21" part is still added below.
                If oConceptos.Item("51B").Capturado Then
                    vSueldoMesActual = oConceptos.Item("51B").Cap1
                ElseIf oConceptos.Item("51D").Capturado Then
                    vSueldoMesActual = oConceptos.Item("51D").Cap1
                Else
                    vGravadoMensual = oConceptos.Item("30").Total - oConceptos.Item("EX30").Total
                    ' For example, 3650 taxable over 365 days × 30 gives a slice of 300. If that
                    ' slice raises ISPT by 27, the rate is 0.09 and the tax is 328.5.
                    vBaseMesCalendario = vGravadoMensual / 365 * vDiasMes
                    Dim vBaseMesActual As Double = vSueldoMes + vBaseMesCalendario

                    obj113a.CalculoReglamento113SinSubsEmp_(vBaseMesActual)

                    Dim vImpuestoMesCalendario As Double = obj113a.ISPT - obj113.ISPT
                    If vBaseMesCalendario <> 0 Then
                        vTasaDif_aguinaldo = vImpuestoMesCalendario / vBaseMesCalendario
                        vSueldoMesActual = vGravadoMensual * vTasaDif_aguinaldo
                    Else
                        vSueldoMesActual = 0
                    End If
                End If
            Else
                vSueldoMesActual = 0
            End If

            Dim vGravadoMensualPremio As Double
            Dim vBaseMesCalendarioPremio As Double

            Dim vSueldoMesActualPremio As Double
            Dim vTasaDif_aguinaldoPremio As Double
            If oConceptos.Item("21").Reglamento = 86 Then
                vGravadoMensualPremio = oConceptos.Item("21").Total - oConceptos.Item("EX21").Total
                vBaseMesCalendarioPremio = vGravadoMensualPremio / 365 * vDiasMes
                Dim vBaseMesActualPremio As Double = vSueldoMes + vBaseMesCalendarioPremio

                obj113aPremio.CalculoReglamento113SinSubsEmp_(vBaseMesActualPremio)

                Dim vImpuestoMesCalendarioPremio As Double = obj113aPremio.ISPT - obj113.ISPT
                If vBaseMesCalendarioPremio <> 0 Then
                    vTasaDif_aguinaldoPremio = vImpuestoMesCalendarioPremio / vBaseMesCalendarioPremio
                    vSueldoMesActualPremio = vGravadoMensualPremio * vTasaDif_aguinaldoPremio
                Else
                    vSueldoMesActualPremio = 0
                End If
            Else
                vSueldoMesActualPremio = 0
            End If


            ' Overwrites "51B" with the sum of both parts, so any value set earlier in the run is
            ' replaced.
            oConceptos.Item("51B").Total = vSueldoMesActual + vSueldoMesActualPremio

            ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts are
            ' zeroed, leaving "51B" as the only tax for the period.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                oConceptos.Item("51A").Total = 0
                oConceptos.Item("51").Total = 0
                oConceptos.Item("IMP1").Total = 0
                oConceptos.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "51C" to "PGR3" times the average tax rate of one calendar month's salary.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vTasaAntesDiferencia_agui As Double = 0
        Dim obj113 As New CLS_IMPUESTOS
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim vSueldoMes As Double = mTRABAJADOR.SueldoDiario * vDiasMes
            Dim vImpuestoAgui As Double

            ' A zero or negative monthly salary would divide by zero, so "51C" is then left
            ' unchanged. For example, a salary of 9000 with an ISPT of 900 gives a rate of 0.1, so
            ' a "PGR3" of 2000 yields 200.
            If vSueldoMes > 0 Then
                obj113.CalculoReglamento113_(vSueldoMes)
                vTasaAntesDiferencia_agui = obj113.ISPT / vSueldoMes
                vImpuestoAgui = oConceptos.Item("PGR3").Total * vTasaAntesDiferencia_agui
                oConceptos.Item("51C").Total = vImpuestoAgui
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RALMEDOR.d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "51D" only when captured: a zero Cap3 takes Cap1, and any nonzero Cap3 forces 0.01.
    ''' When not captured, Total is untouched.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides "51B" with the first nonzero cap field, regardless of the Capturado flag. When all
    ''' are zero, Total keeps the value computed by the Reglamento 86 functions.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS

            If oConceptos.Item("51B").Cap1 Then
                oConceptos.Item("51B").Total = oConceptos.Item("51B").Cap1
            ElseIf oConceptos.Item("51B").Cap2 Then
                oConceptos.Item("51B").Total = oConceptos.Item("51B").Cap2
            ElseIf oConceptos.Item("51B").Cap3 Then
                oConceptos.Item("51B").Total = oConceptos.Item("51B").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "51C" from a captured Cap1, or otherwise deducts from the outstanding balances for
    ''' "51C" in mSALDOS.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured concept with a zero Cap1 forces the total to 0 rather than falling
            ' through to the balances.
            If mCONCEPTOS.Item("51C").Capturado Then
                ' Part 2020/04/024
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    ' Part 2020/04/024
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                For Each oItem As CLS_SALDOS In mSALDOS
                    If oItem.ClaveConcepto = "51C" Then
                        ' Deducts the scheduled Descuento while the balance covers it, otherwise
                        ' the whole remaining balance. A balance of 500 with a discount of 200
                        ' adds 200 and leaves 300. A balance of 150 adds 150 and leaves 0.
                        Dim vNeto As Double = oItem.Saldo - oItem.Descuento
                        ' Total accumulates across several "51C" balance rows, but Saldo is
                        ' overwritten, so it ends holding only the last matching row's remainder.
                        mCONCEPTOS.Item("51C").Total += IIf(vNeto > 0, oItem.Descuento, oItem.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(vNeto > 0, vNeto, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "52" from the integrated daily salary as the sum of five rate-times-days
    ''' components. Rates and caps come from the most recent row of the rate table dated on or
    ''' before now, unless the concept is captured.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo = mPERIODO
            Dim oTrabajador = mTRABAJADOR
            Dim vSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            Dim vSalarioMinimo1 As Double = GetSalarioMinimo_(oTrabajador, oPeriodo)

            ' Primas y porcentaje IMSS
            Dim vPrimaSeguroCesantiaEdadVejez, vPrimaGastosMedicosPensionados, vPrimaEnfermedadProfesional, vPrimaGuarderias, vPrimaInvalidezVida As Double
            Dim vSbcImssTope25, vSbcImssTope4 As Integer
            Dim vExcedeTresSMG As Double
            Dim vCuotaEnfermedadProfesional, vCuotaInvalidezVida, vCuotaGuarderias As Double

            Dim vDias As Integer = oConceptos.Item("DVIG").Total

            With mCONCEPTOS.Item("52")
                ' Captured cap fields are checked in order Cap1, Cap2, Cap3, and the total is 0
                ' when all three are zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Workers whose integrated salary is below 1.0452 times SalarioMinimoDf get 0.
                    If oTrabajador.SueldoIntegrado < vSalarioMinimo * 1.0452 Then  ' Global
                        oConceptos.Item("52").Total = 0
                    Else
                        ' Dias Aguinaldo/Premio
                        Dim vTasaDiasAgPriPatronal = (oConceptos.Item("DVAC").Total * oConceptos.Item("21").Total + oConceptos.Item("30").Total) / 365

                        Dim vTasaDiasAgPriObr = (oConceptos.Item("10").Total + oConceptos.Item("19").Total + oConceptos.Item("18").Total + oConceptos.Item("17").Total + oConceptos.Item("45").Total) / oTrabajador.DiasTrabajados

                        Dim vSbdImss As Double = oTrabajador.SueldoIntegrado

                        ' Rows are filtered by comparing FECHA with the current time formatted as
                        ' text and sorted newest first. When no row matches, every rate and cap
                        ' stays 0.
                        Dim vPorcentajes = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" + CStr(Now()) + "'", "FECHA DESC")
                        If vPorcentajes.Length > 0 Then
                            Dim row As System.Data.DataRow
                            row = vPorcentajes(0)
                            vPrimaSeguroCesantiaEdadVejez = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                            vPrimaGastosMedicosPensionados = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                            vPrimaEnfermedadProfesional = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                            vPrimaInvalidezVida = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                            vPrimaGuarderias = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                            ' The two cap multipliers are Integers, so fractional values in the
                            ' table are rounded on assignment.
                            vSbcImssTope25 = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                            vSbcImssTope4 = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
                        End If

                        ' dias
                        Dim vDiasPago As Integer = vDias + oConceptos.Item("DPEND").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPXP").Total

                        Dim vDiasAus As Integer = oConceptos.Item("DAUS").Total
                        Dim vDiasIncap As Integer = oConceptos.Item("DINCAP").Total

                        ' 25%
                        vExcedeTresSMG = (vSbdImss - (vSalarioMinimo * 3)) * (vPrimaSeguroCesantiaEdadVejez / 100) * (vDiasPago + vDiasAus)
                        If vExcedeTresSMG < 0 Then vExcedeTresSMG = 0
                        ' 375%
                        Dim vIndiceSalariosMinPatronal = vSbdImss * (vPrimaGastosMedicosPensionados / 100) * (vDiasPago + vDiasAus)
                        ' 4%

                        vCuotaEnfermedadProfesional = vSbdImss * (vPrimaEnfermedadProfesional / 100) * (vDiasPago + vDiasAus)

                        ' The salary base is capped at vSbcImssTope4 minimum salaries. A salary of
                        ' 500 against a cap of 4 × 100 = 400 is charged on 400.
                        If oTrabajador.SueldoIntegrado >= vSbcImssTope4 * vSalarioMinimo Then
                            vCuotaInvalidezVida = vSalarioMinimo * vSbcImssTope4 * (vPrimaInvalidezVida / 100) * vDiasPago
                        Else
                            vCuotaInvalidezVida = oTrabajador.SueldoIntegrado * (vPrimaInvalidezVida / 100) * vDiasPago
                        End If
                        ' Cuota Patrona
                        If oTrabajador.SueldoIntegrado >= vSbcImssTope25 * vSalarioMinimo Then
                            vCuotaGuarderias = vSalarioMinimo * vSbcImssTope25 * (vPrimaGuarderias / 100) * vDiasPago
                        Else
                            vCuotaGuarderias = oTrabajador.SueldoIntegrado * (vPrimaGuarderias / 100) * vDiasPago
                        End If

                        If vExcedeTresSMG < 0 Then vExcedeTresSMG = 0
                        oConceptos.Item("52").Total = vExcedeTresSMG + vIndiceSalariosMinPatronal + vCuotaEnfermedadProfesional + vCuotaInvalidezVida + vCuotaGuarderias

                        oConceptos.Item("52A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "53" from the "45" total, so p_45_ValesDespensa must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With oConceptos.Item("53")
                ' A captured nonzero Cap1 overwrites both "53" and "45" with that amount. A
                ' captured concept with Cap1 of 0 leaves both totals unchanged.
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                        oConceptos.Item("45").Total = .Cap1
                    End If
                Else
                    .Total = oConceptos.Item("45").Total


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function


End Class
