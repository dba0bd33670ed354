' Computes the deduction concepts 51 through 54 of a payroll run for one worker. Each method reads
' and writes entries of the period's concept collection by code, and the annual collection
' supplies month-to-date accumulations. The 51 methods take a monthly tax from a bracket table,
' subtract a credit from a second table, and post the net to "51" when positive or "51A" when
' negative. 52 builds a contribution from salary, day counts and percentages read from
' MOD_TABLAS.dbPORCIMSS. A manual capture (Capturado with Cap1) replaces a computed total in most
' methods. Every method catches its own exceptions and shows them in a message box instead of
' passing them on.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

#Region "FORMULAS QUINCENALES y/o Q-Q"

    ''' <summary>
    ''' Computes the period's tax from the taxable concepts PGR1 and PSGR. Outside month end it
    ''' projects the month's income to DiasProyecta days and prorates the resulting tax and credit
    ''' back to the days worked. At month end it taxes the real month total and subtracts tax and
    ''' credit already posted earlier in the month. The net of IMP1 minus CRED then goes to 51 or
    ''' 51A, and a month-end branch can post a refund to 800.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim objTRABAJADOR As CLS_TRABAJADORc
        Try
            objTRABAJADOR = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim objANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' These Doubles start at zero. When IMP1 and CRED end equal, vNeto stays 0, neither
            ' branch below runs, and 51 and 51A keep whatever totals they already had.
            Dim vLimiteInferior, vCuotaFija, vExcedente, vISRdelMes, vCredito, vNeto, vPercepciones, vDiasTrabMes As Double
            ' vDiasTrabBim holds the global projection day count. It is used both to scale income
            ' up to a month and to scale the month's tax and credit back down.
            Dim vDiasTrabBim As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta

            ' Worked days of the current period are DVIG, SEPD, DPEND, DVAC and DIASC less DAUS.
            ' For example, 15 + 0 + 0 + 0 + 0 - 1 = 14.
            vDiasTrabMes = objCONCEPTOS("DVIG").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total + objCONCEPTOS("DVAC").Total + objCONCEPTOS("DIASC").Total
            vDiasTrabMes = vDiasTrabMes - objCONCEPTOS("DAUS").Total


            Dim vAcuDiasTrabMes As Double
            ' The same day sum is taken from the month-to-date accumulations, so adding it to the
            ' current days gives the days worked so far in the month.
            vAcuDiasTrabMes = objANUALES("DVIG").AcumuladoMensual + objANUALES("SEPD").AcumuladoMensual + objANUALES("DPEND").AcumuladoMensual + objANUALES("DVAC").AcumuladoMensual + objANUALES("DIASC").AcumuladoMensual
            vAcuDiasTrabMes = vAcuDiasTrabMes - objANUALES("DAUS").AcumuladoMensual


            ' Tax and credit are computed only when the period has taxable income in PGR1 or PSGR;
            ' otherwise IMP1, SUBS and CRED are zeroed.
            If objCONCEPTOS("PGR1").Total + objCONCEPTOS("PSGR").Total > 0 Then

                If objPERIODO.IsMesFin Then
                    ' At month end the base is the actual month total of PGR1 and PSGR
                    ' (accumulated plus current), with no projection. It is 0 when the period has
                    ' no worked days.
                    vPercepciones = IIf(vDiasTrabMes > 0, (objANUALES("PGR1").AcumuladoMensual + objCONCEPTOS("PGR1").Total + objANUALES("PSGR").AcumuladoMensual + objCONCEPTOS("PSGR").Total), 0)
                Else
                    ' Outside month end, the month-to-date plus current taxable income is divided
                    ' by the month-to-date plus current worked days and scaled to DiasProyecta.
                    ' Example: 7500 over 15 days with DiasProyecta 30 gives a projected 15000.
                    ' With zero worked days the base is 0.
                    vPercepciones = IIf(vDiasTrabMes > 0, (objANUALES("PGR1").AcumuladoMensual + objCONCEPTOS("PGR1").Total + objANUALES("PSGR").AcumuladoMensual + objCONCEPTOS("PSGR").Total) / (vAcuDiasTrabMes + vDiasTrabMes) * vDiasTrabBim, 0)
                End If

                ' A captured PGR1 replaces both the concept total and the tax base. The manual
                ' amount is then taxed as it stands, with no projection or month-to-date addition.
                If objCONCEPTOS("PGR1").Capturado Then
                    objCONCEPTOS("PGR1").Total = objCONCEPTOS("PGR1").Cap1
                    vPercepciones = objCONCEPTOS("PGR1").Total

                End If

                ' Table rows are looked up by the same base; vLinea supplies the bracket and
                ' vCredImp the credit amount.
                Dim vLinea As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vPercepciones)
                Dim vSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vPercepciones)
                Dim vCredImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vPercepciones)

                vLimiteInferior = vLinea.LimiteInferior
                vCuotaFija = vLinea.CuotaFija
                vExcedente = vLinea.Excedente / 100
                ' The bracket formula takes the excess over the lower limit, times the marginal
                ' percentage, plus the fixed fee. For example, base 15000, limit 10000, Excedente
                ' 20 and fee 1000 give (5000 × 0.20) + 1000 = 2000.
                vISRdelMes = ((vPercepciones - vLimiteInferior) * vExcedente) + vCuotaFija

                If objPERIODO.IsMesFin Then
                    ' At month end, tax already posted in earlier periods of the month is
                    ' subtracted. The result goes negative when earlier periods withheld more than
                    ' the full-month tax, and that negative IMP1 drives the refund branch below.
                    vISRdelMes = vISRdelMes - objANUALES("IMP1").AcumuladoMensual
                Else
                    ' Outside month end the monthly tax is prorated to the period's worked days.
                    ' For example, 2000 / 30 × 15 = 1000.
                    vISRdelMes = (vISRdelMes / vDiasTrabBim) * vDiasTrabMes
                End If
                ' IMP1 is written before the capture check so a captured value overrides it. The
                ' net below reads IMP1 afterwards, so a captured amount flows into 51 or 51A.
                objCONCEPTOS("IMP1").Total = vISRdelMes

                If objCONCEPTOS("IMP1").Capturado Then
                    objCONCEPTOS("IMP1").Total = objCONCEPTOS("IMP1").Cap1
                End If


                ' SUBS is zeroed on both paths of this method and never given a computed value
                ' here.
                objCONCEPTOS("SUBS").Total = 0

                ' The credit is the fixed amount of the credit-table row that matches the same
                ' base.
                vCredito = vCredImp.CuotaFija

                If objPERIODO.IsMesFin Then
                    vCredito = vCredito - objANUALES("CRED").AcumuladoMensual
                    ' At month end, the full-month credit less what was already credited is
                    ' prorated by the period's days. For example, credit 300, accumulated 150,
                    ' Dias 15 and 15 worked days give (150 / 15) × 15 = 150.
                    vCredito = (vCredito / objPERIODO.Dias) * vDiasTrabMes
                Else
                    ' Outside month end the credit is prorated exactly like the tax, over
                    ' DiasProyecta.
                    vCredito = (vCredito / vDiasTrabBim) * vDiasTrabMes
                End If
                objCONCEPTOS("CRED").Total = vCredito

                If objCONCEPTOS("CRED").Capturado Then
                    objCONCEPTOS("CRED").Total = objCONCEPTOS("CRED").Cap1
                End If

            Else
                objCONCEPTOS("IMP1").Total = 0
                objCONCEPTOS("SUBS").Total = 0
                objCONCEPTOS("CRED").Total = 0
            End If

            ' A positive net goes to 51 and clears 51A; a negative net goes to 51A as a negative
            ' amount and clears 51. For example, IMP1 1000 and CRED 150 give 51 = 850.
            vNeto = objCONCEPTOS("IMP1").Total - objCONCEPTOS("CRED").Total
            If vNeto > 0 Then
                objCONCEPTOS("51").Total = vNeto
                objCONCEPTOS("51A").Total = 0
            ElseIf vNeto < 0 Then
                objCONCEPTOS("51").Total = 0
                objCONCEPTOS("51A").Total = vNeto
            End If

            ' This month-end adjustment runs only when PERC is positive. It recounts the month's
            ' worked days, treating DINCAP as an absence.
            If objPERIODO.IsMesFin And objCONCEPTOS("PERC").Total > 0 Then
                ' Calendar days of the month that contains the period's start date, for example 31
                ' for a period starting in January.
                Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(objPERIODO.FechaInicial), DateAndTime.Month(objPERIODO.FechaInicial))
                Dim DiasTrabajados As Double = 0

                ' Unlike the count above, this one leaves out DIASC. It also subtracts DINCAP by
                ' absolute value, whichever sign it is stored with, and sums current and
                ' month-to-date days.
                DiasTrabajados = DiasTrabajados + objCONCEPTOS("DVIG").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total + objCONCEPTOS("DVAC").Total
                DiasTrabajados = DiasTrabajados - (objCONCEPTOS("DAUS").Total + IIf(objCONCEPTOS("DINCAP").Total < 0, objCONCEPTOS("DINCAP").Total * -1, objCONCEPTOS("DINCAP").Total))
                DiasTrabajados = DiasTrabajados + objANUALES("DVIG").AcumuladoMensual + objANUALES("SEPD").AcumuladoMensual + objANUALES("DPEND").AcumuladoMensual + objANUALES("DVAC").AcumuladoMensual
                DiasTrabajados = DiasTrabajados - (objANUALES("DAUS").AcumuladoMensual + IIf(objANUALES("DINCAP").AcumuladoMensual < 0, objANUALES("DINCAP").AcumuladoMensual * -1, objANUALES("DINCAP").AcumuladoMensual))


                ' Applies when the worker has Aplica_Dev_ISR and the month-end tax came out
                ' negative. The excess withheld is returned through 800 as a positive amount, 51
                ' is cleared, and 51A becomes the negated credit prorated over calendar days. For
                ' example, IMP1 -200, CRED 300, 31 days and 31 worked give 800 = 200 and 51A =
                ' -300.
                If objTRABAJADOR.Aplica_Dev_ISR And objCONCEPTOS("IMP1").Total < 0 Then

                    objCONCEPTOS("800").Total = objCONCEPTOS("IMP1").Total * -1
                    objCONCEPTOS("51").Total = 0
                    objCONCEPTOS("51A").Total = ((objCONCEPTOS("CRED").Total / DiasDelMes) * DiasTrabajados) * -1

                    If objCONCEPTOS("PERC").Total <= 0 Then
                        objCONCEPTOS("IMP1").Total = 0
                        objCONCEPTOS("CRED").Total = 0
                        objCONCEPTOS("800").Total = 0
                    End If
                ElseIf Not objTRABAJADOR.Aplica_Dev_ISR And objCONCEPTOS("IMP1").Total < 0 Then
                    ' Without Aplica_Dev_ISR a negative month-end tax is not returned; tax,
                    ' credit, 51 and 51A are all zeroed instead.
                    objCONCEPTOS("IMP1").Total = 0
                    objCONCEPTOS("CRED").Total = 0
                    objCONCEPTOS("51").Total = 0
                    objCONCEPTOS("51A").Total = 0
                End If

            End If

            'PARA CUANDO SE CAPTUREN EL 51 A MANO

            If objCONCEPTOS("51").Capturado Then
                objCONCEPTOS("51").Total = objCONCEPTOS("51").Cap1
                objCONCEPTOS("51A").Total = 0
            End If
            ' When both 51 and 51A are captured, this check runs last, so 51A's captured amount is
            ' kept and 51 ends at 0.
            If objCONCEPTOS("51A").Capturado Then
                objCONCEPTOS("51").Total = 0
                objCONCEPTOS("51A").Total = objCONCEPTOS("51A").Cap1
            End If


        Catch ex As Exception
            ' The error is reported with the worker's Clave and then swallowed. The remaining
            ' concepts keep whatever totals were written before the failure.
            MessageBox.Show("d_51_ISR_ (" & objTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Projects the period's PGR1 over the periods left in the month, including this one, and adds
    ''' the month's accumulated PGR1. It taxes that monthly base, subtracts tax and credit already
    ''' posted, and spreads the remainder evenly over the remaining periods. Unlike d_51_ISPT_, it
    ''' ignores PSGR and has no month-end refund branch.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim objTRABAJADOR As CLS_TRABAJADORc
        Try
            objTRABAJADOR = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim objANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim vLimiteInferior, vCuotaFija, vExcedente, vISRdelMes, vCredito, vNeto, vPercepciones As Double
            ' Periods left include the current one: SecuenciasMes 2 with SecuenciaActual 1 gives
            ' 2. The count is floored to 1 so the divisions below never use zero or a negative
            ' number.
            Dim vSecuenciasProyecta As Integer = objPERIODO.SecuenciasMes - objPERIODO.SecuenciaActual + 1

            If vSecuenciasProyecta <= 0 Then vSecuenciasProyecta = 1

            If objCONCEPTOS("PGR1").Capturado Then
                objCONCEPTOS("PGR1").Total = objCONCEPTOS("PGR1").Cap1
                vPercepciones = objCONCEPTOS("PGR1").Total
            Else
                ' For example, PGR1 7500 with 2 periods left and nothing accumulated gives a base
                ' of 15000. In the last period the base is 7500 plus the earlier 7500.
                vPercepciones = (objCONCEPTOS("PGR1").Total * vSecuenciasProyecta) + objANUALES("PGR1").AcumuladoMensual
            End If

            ' The test uses the period's PGR1, so accumulated income alone triggers no tax; a
            ' captured PGR1 is tested at its captured value.
            If objCONCEPTOS("PGR1").Total > 0 Then

                Dim vLinea As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vPercepciones)
                Dim vSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vPercepciones)
                Dim vCredImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vPercepciones)

                ' Captures of IMP1 and CRED are applied here, before the split by remaining
                ' periods, so a captured amount is also divided below.
                If objCONCEPTOS("IMP1").Capturado Then
                    objCONCEPTOS("IMP1").Total = objCONCEPTOS("IMP1").Cap1
                Else
                    vLimiteInferior = vLinea.LimiteInferior
                    vCuotaFija = vLinea.CuotaFija
                    vExcedente = vLinea.Excedente / 100
                    vISRdelMes = ((vPercepciones - vLimiteInferior) * vExcedente) + vCuotaFija
                    ' Month tax less tax posted earlier in the month. For example, a tax of 2000
                    ' with nothing accumulated gives IMP1 2000 before the split.
                    objCONCEPTOS("IMP1").Total = vISRdelMes - objANUALES("IMP1").AcumuladoMensual
                End If

                If objCONCEPTOS("CRED").Capturado Then
                    objCONCEPTOS("CRED").Total = objCONCEPTOS("CRED").Cap1
                Else
                    vCredito = vCredImp.CuotaFija
                    objCONCEPTOS("CRED").Total = vCredito - objANUALES("CRED").AcumuladoMensual
                End If

                ' Each remaining period takes an equal share; continuing the example, 2000 / 2 =
                ' 1000 is posted now.
                objCONCEPTOS("IMP1").Total = objCONCEPTOS("IMP1").Total / vSecuenciasProyecta
                objCONCEPTOS("CRED").Total = objCONCEPTOS("CRED").Total / vSecuenciasProyecta
            Else
                ' SUBS is zeroed only on this path; neither path computes it.
                objCONCEPTOS("IMP1").Total = 0
                objCONCEPTOS("CRED").Total = 0
                objCONCEPTOS("SUBS").Total = 0
            End If

            vNeto = objCONCEPTOS("IMP1").Total - objCONCEPTOS("CRED").Total

            If vNeto > 0 Then
                objCONCEPTOS("51").Total = vNeto
                objCONCEPTOS("51A").Total = 0
            ElseIf vNeto < 0 Then
                objCONCEPTOS("51").Total = 0
                objCONCEPTOS("51A").Total = vNeto
            End If


            If objCONCEPTOS("51").Capturado Then
                objCONCEPTOS("51").Total = objCONCEPTOS("51").Cap1
                objCONCEPTOS("51A").Total = 0
            End If

            ' As in d_51_ISPT_, a captured 51A is applied last and wins over a captured 51.
            If objCONCEPTOS("51A").Capturado Then
                objCONCEPTOS("51A").Total = objCONCEPTOS("51A").Cap1
                objCONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & objTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The whole calculation, including the Operacion code, is handed to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto; this method only adds error reporting.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal Operacion As String)
        Try
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaSegunTabla. No annual collection is passed, so
    ''' that routine gets no month-to-date accumulations from here.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' 51C takes its captured amount when captured and is not computed otherwise, so without a
    ''' capture its total stays as it was. Its exempt and taxable parts are always forced to zero.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If


                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

                'NOTA : EL SUELDO de este concepto no lo hemos gravado pues
                'las autoridades del SAT no se ponene de acuerdo sobre el procedimiento de retencion
                'por lo tanto no hace retencion de impuestos.

            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same pattern for 51D: a captured amount becomes the total, nothing is computed
    ''' otherwise, and exempt and taxable parts are forced to zero.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

                'NOTA : EL SUELDO de este concepto no lo hemos gravado pues
                'las autoridades del SAT no se ponene de acuerdo sobre el procedimiento de retencion
                'por lo tanto no hace retencion de impuestos.

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B under rule 86 for concepts 30, 21 and 29. Each amount is turned into a 30-day
    ''' share and added to a month's salary. The extra tax on salary plus share, divided by the
    ''' share, gives a rate that is applied to the whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vBaseIndeminiza, vBaseAguinaldo, vIndemnizacion, vGratificacion, vAguinaldo As Double
        Dim vDiasTrabaFact As Integer
        ' As New on this Dim gives each variable its own instance. IrA21 is used for both 21 and
        ' 29, and is read right after each call.
        Dim IrT30, IrA30, IrA21 As New CLS_IMPUESTOS

        Try
            objCONCEPTOS = mCONCEPTOS
            vDiasTrabaFact = 30
            ' The monthly salary base is SueldoDiario × 30, for example 500 × 30 = 15000. IrT30
            ' holds the tax on this base alone, the reference every rate below is measured
            ' against.
            vBaseIndeminiza = mTRABAJADOR.SueldoDiario * vDiasTrabaFact

            IrT30.CalculoReglamento113SinSubsEmp_(vBaseIndeminiza)

            'CÁLCULOS PARA INDEMNIZACIÓN---------------------------------------------------
            If objCONCEPTOS.Item("30").Reglamento = 86 Then

                'La indemnizacion la pagan COMPLETA
                If objCONCEPTOS.Item("51B").Capturado Then
                    vIndemnizacion = objCONCEPTOS.Item("51B").Cap1

                Else
                    Dim vTotalIndem As Double = objCONCEPTOS.Item("30").Total - objCONCEPTOS.Item("EX30").Total
                    ' The taxable part of 30 (total less EX30) becomes a 30-day share. For
                    ' example, 73000 / 365 × 30 = 6000, which is added to the 15000 base for
                    ' 21000.
                    vGratificacion = vTotalIndem / 365 * vDiasTrabaFact
                    vBaseAguinaldo = vBaseIndeminiza + vGratificacion
                    IrA30.CalculoReglamento113SinSubsEmp_(vBaseAguinaldo)
                    Dim vIspt As Double = IrA30.ISPT - IrT30.ISPT : Dim vTasaB30 As Double
                    If vGratificacion <> 0 Then
                        ' The rate is extra tax divided by share. If tax on 21000 exceeds tax on
                        ' 15000 by 1200, the rate is 1200 / 6000 = 0.2 and the withholding on
                        ' 73000 is 14600. A zero share gives 0 rather than dividing by zero.
                        vTasaB30 = vIspt / vGratificacion
                        vIndemnizacion = vTotalIndem * vTasaB30
                    Else
                        vIndemnizacion = 0
                    End If
                    ' When 890Z or 590Z is captured and either holds a non-zero Cap1, the
                    ' indemnity part is set to 0.
                    If (objCONCEPTOS.Item("890Z").Capturado Or objCONCEPTOS.Item("590Z").Capturado) And _
                        (objCONCEPTOS.Item("890Z").Cap1 <> 0 Or objCONCEPTOS.Item("590Z").Cap1 <> 0) Then vIndemnizacion = 0
                End If

            Else
                ' A concept whose Reglamento is not 86 contributes nothing to 51B; the same holds
                ' for 21 and 29 below.
                vIndemnizacion = 0
            End If


            'CÁLCULOS PARA GRATIFICACIÓN-----------------------------------------------------
            If objCONCEPTOS.Item("21").Reglamento = 86 Then

                'La Gratificacion la pagan COMPLETA
                Dim vTotalGrat As Double = objCONCEPTOS.Item("21").Total - objCONCEPTOS.Item("EX21").Total
                ' vGratificacion, also used in the indemnity block, is reassigned on every path
                ' here: first to the share, then to the withholding on the full taxable 21 amount.
                vGratificacion = vTotalGrat / 365 * vDiasTrabaFact
                vBaseAguinaldo = vBaseIndeminiza + vGratificacion
                IrA21.CalculoReglamento113SinSubsEmp_(vBaseAguinaldo)

                Dim vIspt As Double = IrA21.ISPT - IrT30.ISPT
                Dim vTasaB30 As Double
                If vGratificacion <> 0 Then
                    vTasaB30 = vIspt / vGratificacion
                    vGratificacion = vTotalGrat * vTasaB30
                Else
                    vGratificacion = 0
                End If
            Else
                vGratificacion = 0
            End If


            'CÁLCULOS PARA AGUINALDO-----------------------------------------------------
            If objCONCEPTOS.Item("29").Reglamento = 86 Then

                'El aguinaldo lo pagan COMPLETA
                Dim vTotalAgui As Double = objCONCEPTOS.Item("29").Total
                ' Concept 29 uses its full total with no exempt part subtracted. Separate
                ' variables keep vGratificacion's result intact for the sum below.
                Dim vGratificacion2 As Double = vTotalAgui / 365 * vDiasTrabaFact
                Dim vBaseAguinaldo2 As Double = vBaseIndeminiza + vGratificacion2


                IrA21.CalculoReglamento113SinSubsEmp_(vBaseAguinaldo2)
                Dim vIspt As Double = IrA21.ISPT - IrT30.ISPT
                Dim vTasaB30 As Double
                If vGratificacion2 <> 0 Then
                    vTasaB30 = vIspt / vGratificacion2
                    vAguinaldo = vTotalAgui * vTasaB30
                Else
                    vAguinaldo = 0
                End If
            Else
                vAguinaldo = 0
            End If


            If objCONCEPTOS.Item("51B").Capturado Then
                objCONCEPTOS.Item("51B").Total = objCONCEPTOS.Item("51B").Cap1
            Else

                ' The three withholdings are summed, and a negative total is floored at 0.
                objCONCEPTOS.Item("51B").Total = vIndemnizacion + vGratificacion + vAguinaldo

                If objCONCEPTOS.Item("51B").Total < 0 Then objCONCEPTOS.Item("51B").Total = 0

            End If


            ' In a period that is IsEspecial but not IsEspecial2, the regular tax concepts 51A,
            ' 51, IMP1 and CRED are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                objCONCEPTOS.Item("51A").Total = 0
                objCONCEPTOS.Item("51").Total = 0
                objCONCEPTOS.Item("IMP1").Total = 0
                objCONCEPTOS.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D into 890Z, negated, when it is negative, or into 590Z when it is
    ''' positive. For example, Cap1 -500 gives 890Z = 500.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("51D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then 'Si el importe esta negativo lo manda a la 890Z
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then 'Si el importe esta positivo lo manda a la 590Z
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    ' Clearing all captures, totals and the Capturado flag leaves 51D at zero, so
                    ' a later pass does not post the amount again.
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
    ''' Computes concept 52 from SueldoIntegrado, several day counts and the percentages of the
    ''' latest dbPORCIMSS row. 52A receives only the two capped parts.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)

        Try
            Dim objCONCEPTO As CLS_CONCEPTO
            Dim objTRABAJADOR As CLS_TRABAJADORc
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim objANUALES As CLS_COLLECTION_CONCEPTOS

            Dim vISN, vCO, vCEV, vCMOTotal, vCPSTotal As Double

            Dim vPrimaRT, vPrimaR, vCEV_IMSS, vCMO, vCPS As Double
            Dim vT3SMDF, vT3UMA As Integer

            Dim DiasBaseCotizacion, DiasMoviCI, DiasAccTrab, vPas, vPrestacionesiasCot As Integer

            objCONCEPTOS = mCONCEPTOS
            objTRABAJADOR = mTRABAJADOR
            objANUALES = mANUALES

            Dim vUsaUMA_IMSS As Double
            vUsaUMA_IMSS = IIf(objCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            Dim vUMA_Salario_Minimo_IMSS As Double
            ' The base unit comes from 52's AplicaUma: "SI" selects UMA_Diario, and any other
            ' value selects SalarioMinimoDf.
            vUMA_Salario_Minimo_IMSS = IIf(objCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            ' Calendar days of the month that contains the period's start date.
            Dim mES AS Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

            DiasAccTrab = CInt(objANUALES.Item("DAUS").AcumuladoMensual)
            DiasAccTrab = CInt(DiasAccTrab - (objANUALES.Item("DINCAP").AcumuladoMensual + objANUALES.Item("DIASM").AcumuladoMensual + objANUALES.Item("DIAST").AcumuladoMensual))
            If vPas >= 7 Then
                DiasAccTrab = DiasAccTrab - 7
            Else
                DiasAccTrab = 0
            End If

            ' Current-period DAUS less DINCAP, DIASM and DIAST; a negative combined total is
            ' floored at 0.
            Dim DiasAct As Integer = CInt(objCONCEPTOS.Item("DAUS").Total)
            DiasAct = CInt(DiasAct - (objCONCEPTOS.Item("DINCAP").Total + objCONCEPTOS.Item("DIASM").Total + objCONCEPTOS.Item("DIAST").Total))
            Dim vPrestacionesdias As Integer = DiasAccTrab + DiasAct
            vPrestacionesdias = IIf(vPrestacionesdias < 0, 0, vPrestacionesdias)


            'Cotizaciones para Invalidez (IV), Guarederías y Prestaciones Sociales, Cuotas Obrero patronales (CMO), Enfermedad y Maternidad (CMO)
            DiasBaseCotizacion = CInt(objCONCEPTOS.Item("DVIG").Total + _
                                      objCONCEPTOS.Item("DPEND").Total)

            vPrestacionesiasCot = 0


            ' Adds one cotization day in 31-day months. It applies only to month-end periods whose
            ' Categoria starts with Q or M, for workers with CategoriaFactor "C", with
            ' PagoConfianza on and operacion "N". For example, DVIG 15 becomes 16.
            If mES = 31 And ((Mid(mPERIODO.Categoria, 1, 1) = "Q") Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And (objTRABAJADOR.CategoriaFactor = "C") And gPARAMS02.PagoConfianza And operacion = "N" Then
                vPrestacionesiasCot = 1
            End If


            objCONCEPTO = mCONCEPTOS.Item("52")

            DiasBaseCotizacion = DiasBaseCotizacion + vPrestacionesiasCot

            ' Each count subtracts DINCAP, DIASM and DIAST; the RT and CV counts also subtract
            ' DiasAct. For example, base 16, DINCAP 2 and DAUS 3 give DiasAct 1, DiasMoviCI 14 and
            ' DiasTotalRT 13. Negative counts are floored at 0.
            DiasMoviCI = CInt(DiasBaseCotizacion - (objCONCEPTOS.Item("DINCAP").Total + _
                                      objCONCEPTOS.Item("DIASM").Total + objCONCEPTOS.Item("DIAST").Total))

            Dim diasGuarde As Integer = CInt(DiasBaseCotizacion - (objCONCEPTOS.Item("DINCAP").Total + _
                                      objCONCEPTOS.Item("DIASM").Total + objCONCEPTOS.Item("DIAST").Total))
            Dim diasprestamo As Integer = CInt(DiasBaseCotizacion - (objCONCEPTOS.Item("DINCAP").Total + _
                                  objCONCEPTOS.Item("DIASM").Total + objCONCEPTOS.Item("DIAST").Total))

            Dim DiasTotalRT As Integer = CInt(DiasBaseCotizacion - DiasAct - (objCONCEPTOS.Item("DINCAP").Total + _
                                      objCONCEPTOS.Item("DIASM").Total + objCONCEPTOS.Item("DIAST").Total))
            Dim DiasTotalCV As Integer = CInt(DiasBaseCotizacion - DiasAct - (objCONCEPTOS.Item("DINCAP").Total + _
                                      objCONCEPTOS.Item("DIASM").Total + objCONCEPTOS.Item("DIAST").Total))

            DiasMoviCI = IIf(DiasMoviCI < 0, 0, DiasMoviCI)
            diasGuarde = IIf(diasGuarde < 0, 0, diasGuarde)
            diasprestamo = IIf(diasprestamo < 0, 0, diasprestamo)
            DiasTotalRT = IIf(DiasTotalRT < 0, 0, DiasTotalRT)
            DiasTotalCV = IIf(DiasTotalCV < 0, 0, DiasTotalCV)

            ' For a captured 52, the first non-zero of Cap1, Cap2 and Cap3 becomes the total, or 0
            ' if all are zero. Only Cap1 is also added to DNOM's total.
            If objCONCEPTO.Capturado Then

                If objCONCEPTO.Cap1 <> 0 Then
                    objCONCEPTO.Total = objCONCEPTO.Cap1

                    With mCONCEPTOS.Item("DNOM")
                        .Total += objCONCEPTO.Cap1
                    End With
                ElseIf objCONCEPTO.Cap2 <> 0 Then
                    objCONCEPTO.Total = objCONCEPTO.Cap2
                ElseIf objCONCEPTO.Cap3 <> 0 Then
                    objCONCEPTO.Total = objCONCEPTO.Cap3
                Else
                    objCONCEPTO.Total = 0
                End If

            Else

                ' Below SalarioMinimoDf × 1.0452, 52 is set to 0 and the method returns at once,
                ' leaving 52A untouched.
                If objTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS.Item("52").Total = 0
                    Exit Function
                End If

                Dim vTotalBrutoVac As Double = ((mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total) + mCONCEPTOS.Item("30").Total) / 365

                Dim TotalRetenPeriodo As Double = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + _
                                                   mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / _
                                                                                        DiasBaseCotizacion


                Dim vSDI As Double = mTRABAJADOR.SueldoIntegrado

                ' The row used is the latest one dated on or before the current clock time, found
                ' by sorting FECHA descending. With no matching row, every percentage stays 0, so
                ' all parts come out 0.
                Dim filtro As String = "FECHA<='" & DateAndTime.Now & "'"
                Dim sort As String = "FECHA DESC"
                Dim rowsAux() As DataRow = MOD_TABLAS.dbPORCIMSS.Select(filtro, sort)

                If rowsAux.Length > 0 Then

                    With rowsAux(0)
                        ' Each column is taken as stored when it is not DBNull, otherwise 0; the
                        ' two threshold columns are converted to Integer on assignment.
                        vPrimaRT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                        vPrimaR = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)

                        vCEV_IMSS = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)

                        vCMO = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                        vCPS = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                        vT3UMA = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                        vT3SMDF = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                    End With
                End If


                ' This part taxes the SDI excess over three base units. For example, SDI 600, unit
                ' 100, 1.1 percent and 14 days give (600 - 300) × 0.011 × 14 = 46.2. Salaries
                ' below three units are floored at 0.
                vISN = (vSDI - (vUMA_Salario_Minimo_IMSS * 3)) * (vPrimaRT / 100) * DiasMoviCI

                If vISN < 0 Then vISN = 0

                ' vCO and vCEV are SDI × percentage × their day counts, with no cap.
                vCO = vSDI * (vPrimaR / 100) * diasGuarde

                vCEV = vSDI * (vCEV_IMSS / 100) * diasprestamo

                ' The capped parts use threshold × unit once SueldoIntegrado reaches it, otherwise
                ' the actual salary. For example, threshold 25 and unit 100 make an SDI of 3000
                ' count as 2500.
                If objTRABAJADOR.SueldoIntegrado >= vT3SMDF * vUMA_Salario_Minimo_IMSS Then
                    vCMOTotal = vUMA_Salario_Minimo_IMSS * vT3SMDF * (vCMO / 100) * DiasTotalRT
                Else
                    vCMOTotal = objTRABAJADOR.SueldoIntegrado * (vCMO / 100) * DiasTotalRT
                End If

                If objTRABAJADOR.SueldoIntegrado >= vT3UMA * vUMA_Salario_Minimo_IMSS Then
                    vCPSTotal = vUMA_Salario_Minimo_IMSS * vT3UMA * (vCPS / 100) * DiasTotalCV
                Else
                    vCPSTotal = objTRABAJADOR.SueldoIntegrado * (vCPS / 100) * DiasTotalCV
                End If

                If vISN < 0 Then vISN = 0

                ' 52 sums all five parts, while 52A holds only the two capped parts.
                mCONCEPTOS.Item("52").Total = vISN + vCO + vCEV + vCMOTotal + vCPSTotal
                mCONCEPTOS.Item("52A").Total = vCMOTotal + vCPSTotal

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as 51C for 53A: a captured amount becomes the total, nothing is
    ''' computed otherwise, and exempt and taxable parts are zeroed.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

                'NOTA : EL SUELDO de este concepto no lo hemos gravado pues
                'las autoridades del SAT no se ponene de acuerdo sobre el procedimiento de retencion
                'por lo tanto no hace retencion de impuestos.

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 54 and 54A both take 54's captured amount when 54 is captured. Otherwise both copy 42's
    ''' total and pull their Saldo from mSALDOS.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1 ' sobrescribe al 54A
                ElseIf .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1 'sobrescribe al 54A
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Saldo is copied only when the saldo collection returns an entry; otherwise
                    ' the concept keeps its current Saldo.
                    If Not mSALDOS.Item("54") Is Nothing Then .Item("54").Saldo = mSALDOS.Item("54").Saldo
                    If Not mSALDOS.Item("54A") Is Nothing Then .Item("54A").Saldo = mSALDOS.Item("54A").Saldo

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
