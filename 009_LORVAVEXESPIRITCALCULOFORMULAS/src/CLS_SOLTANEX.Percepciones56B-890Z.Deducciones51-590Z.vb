' Computes payroll concept totals for one worker and one period by reading and overwriting entries
' of a concept collection keyed by code strings, plus monthly accumulations held in a second
' collection. Each method keeps the same rule: a captured value (Capturado with Cap1, Cap2 or
' Cap3) replaces the calculated Total. The three simple methods only copy Cap1 into Total. The tax
' methods build a monthly base, look it up in tables 113 and 115, and put a positive net into "51"
' or a negative net into "51A". Every method works on the passed collections in place and expects
' the day and income concepts it reads, such as "PGR1", "DVIG" and "31", to already hold their
' totals.
Imports CASTERS.CLS_CONCEPTOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONSTANTES_CALCULO

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' The Total of "56B" becomes Cap1 when captured and otherwise keeps what it already held. That
    ''' Total is then mirrored into "NOGR", and Exento and Gravado are forced to zero, so none of
    ''' the amount is split into exempt or taxable parts.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
                ' Copied on both paths, so "NOGR" follows the current "56B" Total even when
                ' nothing was captured.
                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With

        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, so the caller goes on as if
            ' the step had succeeded.
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured "890Z" changes anything; otherwise its Total stays as it was.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as "890Z", applied to the "590Z" deduction.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills "51B" unless it was captured. It first computes a baseline tax on a month of salary.
    ''' For "31" and "31A" with Reglamento 86, the amount becomes a day equivalent, is added to the
    ''' baseline income and is taxed again. The extra tax per equivalent unit is then applied to the
    ''' whole amount. For example, an amount of 3650 gives 3650 / 365 * 30.4 = 304; if tax rises by
    ''' 45.6, the rate is 0.15 and the contribution is 547.5.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Obj_Impuesto113 As New CLS_IMPUESTOS
        Dim Obj_Impuesto113B As New CLS_IMPUESTOS
        Dim Obj_Impuesto113C As New CLS_IMPUESTOS
        Try


            With mCONCEPTOS
                Dim iSueldoGrav As Double
                ' Uses the calendar month of the period's start date; a February start in a
                ' non-leap year gives 28 days, so a daily salary of 500 yields a base of 14000.
                Dim iDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                iSueldoGrav = mTRABAJADOR.SueldoDiario * iDiasMes
                Dim iImpuestoTot As Double = 0

                ' Computed once and reused as the reference for both the "31" and "31A"
                ' comparisons, while Obj_Impuesto113B is recalculated in each branch.
                Obj_Impuesto113.CalculoReglamento113SinSubsEmp_(iSueldoGrav)  'Para obtener el impuesto que se retiene de manera normal

                ' A captured "51B" skips the whole projection.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of "31" not covered by "EX31" is projected and taxed.
                        Dim IngPTU_ExCapt As Double = .Item("31").Total - .Item("EX31").Total                          'Importe de ptu en base a su proporccionalidad en horras laboradas.
                        Dim Dias_EquivPTU = (IngPTU_ExCapt / 365) * 30.4                                                'Conversion de ese monto a dias, 30.4 se refiere a los dias promedios que hau en un mes.
                        Dim IngTotal336 = iSueldoGrav + Dias_EquivPTU                                                  'Suma del sueldo normal del trabajador en ese periodo, 
                        Obj_Impuesto113B.CalculoReglamento113SinSubsEmp_(IngTotal336)                                   'obtiene la retencion considerando init + Dias_EquivPTU
                        Dim Dif_ISPT = Obj_Impuesto113B.ISPT - Obj_Impuesto113.ISPT                                     'Diferencia de impuesto de init y laresultante de IngTotal336 
                        ' The day equivalent is zero only when the amount is zero, and this check
                        ' avoids dividing by it.
                        If Dias_EquivPTU <> 0 Then
                            Dim PorImp = (Dif_ISPT / Dias_EquivPTU)                                                 'obtiene el porcentaje de impuesto que causa la ptu diaria.
                            iImpuestoTot = iImpuestoTot + (IngPTU_ExCapt * PorImp)
                        Else
                            iImpuestoTot = iImpuestoTot + 0
                        End If
                    Else
                        iImpuestoTot = iImpuestoTot + 0
                    End If '31
                    '31A
                    If .Item("31A").Reglamento = 86 Then
                        ' Unlike "31", no exempt concept is subtracted here, so the full "31A"
                        ' Total is projected.
                        Dim IngPTU_ExCapt As Double = .Item("31A").Total                                               'Importe de ptu en base a su proporccionalidad en horras laboradas.
                        Dim Dias_EquivPTU = (IngPTU_ExCapt / 365) * 30.4                                                'Conversion de ese monto a dias, 30.4 se refiere a los dias promedios que hau en un mes.
                        Dim IngTotal336 = iSueldoGrav + Dias_EquivPTU                                                  'Suma del sueldo normal del trabajador en ese periodo, 
                        Obj_Impuesto113B.CalculoReglamento113SinSubsEmp_(IngTotal336)                                   'obtiene la retencion considerando init + Dias_EquivPTU
                        Dim Dif_ISPT = Obj_Impuesto113B.ISPT - Obj_Impuesto113.ISPT                                     'Diferencia de impuesto de init y laresultante de IngTotal336 
                        If Dias_EquivPTU <> 0 Then
                            Dim PorImp = (Dif_ISPT / Dias_EquivPTU)                                                 'obtiene el porcentaje de impuesto que causa la ptu diaria.
                            iImpuestoTot = iImpuestoTot + (IngPTU_ExCapt * PorImp)
                        Else
                            iImpuestoTot = iImpuestoTot + 0
                        End If
                    Else
                        iImpuestoTot = iImpuestoTot + 0
                    End If '31A
                    ' Sum of both contributions; it stays zero when neither concept has Reglamento
                    ' 86.
                    .Item("51B").Total = iImpuestoTot
                End If
            End With 'Proyeccion de PTU
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES; being Overridable, a derived class can
    ''' replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax in "IMP1", the credit in "CRED" and the net in "51" or "51A". The monthly
    ''' base uses real accumulated income when the period closes the month or days overrun the
    ''' month; otherwise it projects the period's income to DiasProyecta days. Month-close periods
    ''' get an extra adjustment when "IMP1" turns negative, and captured values are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim dLimInf, dCuotaFija, dPorcExced, dImpuesto, dCredito, dISR, dBaseMensual, dDiasPeriodo, dDiasAcum As Double
                Dim iDiasMes As Integer
                Dim dDiasProyecta As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta

                ' Nominal month days: 7 per sequence when Categoria starts with "S", otherwise 15;
                ' four weekly sequences give 28.
                iDiasMes = CInt(IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 7 * oPeriodo.SecuenciasMes, 15 * oPeriodo.SecuenciasMes))

                ' Paid days of this period: worked, pending, vacation and other day concepts,
                ' minus absences ("DAUS") and "DINCAP".
                dDiasPeriodo = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total
                dDiasPeriodo = dDiasPeriodo - .Item("DAUS").Total
                dDiasPeriodo = dDiasPeriodo - .Item("DINCAP").Total

                ' Same day count over the month's accumulated values, used to tell whether the
                ' month's days are already exceeded.
                dDiasAcum = oAnuales.Item("DVIG").AcumuladoMensual + oAnuales.Item("DPEND").AcumuladoMensual + oAnuales.Item("DVAC").AcumuladoMensual + oAnuales.Item("DIASC").AcumuladoMensual + oAnuales.Item("SEPD").AcumuladoMensual + oAnuales.Item("DFXV").AcumuladoMensual + oAnuales.Item("DIASX").AcumuladoMensual
                dDiasAcum = dDiasAcum - oAnuales.Item("DAUS").AcumuladoMensual
                dDiasAcum = dDiasAcum - oAnuales.Item("DINCAP").AcumuladoMensual

                ' Clears the outputs first so totals from an earlier run cannot survive the
                ' no-income path.
                .Item("IMP1").Total = 0
                .Item("SUBS").Total = 0
                .Item("CRED").Total = 0
                .Item("51").Total = 0
                .Item("51A").Total = 0

                ' Both taxable income and a positive day count are required; otherwise all three
                ' outputs stay zero.
                If .Item("PGR1").Total > 0 And dDiasPeriodo > 0 Then
                    ' At month close, or when accumulated plus current days exceed the nominal
                    ' month, the base is the real month-to-date income. Otherwise it is projected;
                    ' for example, 3500 over 7 days with DiasProyecta 30 gives 15000.
                    If oPeriodo.IsMesFin Then
                        dBaseMensual = CDbl(IIf(dDiasPeriodo > 0, oAnuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + oAnuales.Item("PSGR").AcumuladoMensual, 0))
                    ElseIf dDiasPeriodo + dDiasAcum > iDiasMes Then
                        dBaseMensual = .Item("PGR1").Total + oAnuales.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + oAnuales.Item("PSGR").AcumuladoMensual
                    Else
                        dBaseMensual = CDbl(IIf(dDiasPeriodo > 0, (.Item("PGR1").Total + .Item("PSGR").Total) / dDiasPeriodo * dDiasProyecta, 0))
                    End If

                    ' A captured "PGR1" (first non-zero of Cap1, Cap2, Cap3) replaces both the
                    ' Total and the base, discarding any accumulation or projection done above.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        dBaseMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        dBaseMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        dBaseMensual = .Item("PGR1").Total
                    End If

                    ' The 113 table supplies the bracket for the tax, and the 115 table supplies
                    ' the credit.
                    Dim oTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dBaseMensual)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dBaseMensual)
                    Dim oTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dBaseMensual)

                    dLimInf = oTabla113.LimiteInferior
                    dCuotaFija = oTabla113.CuotaFija
                    dPorcExced = oTabla113.Excedente / 100
                    ' Bracket formula: (base - lower limit) * rate + fixed quota. A base of 15000,
                    ' a limit of 10000, a rate of 20% and a quota of 1000 give 2000.
                    dImpuesto = (dBaseMensual - dLimInf) * dPorcExced + dCuotaFija

                    ' Real-base modes subtract tax already withheld this month; projection mode
                    ' scales the monthly tax back to the period, so 2000 / 30 * 7 = 466.67.
                    If oPeriodo.IsMesFin Then
                        dImpuesto = dImpuesto - oAnuales.Item("IMP1").AcumuladoMensual
                    ElseIf dDiasPeriodo + dDiasAcum > iDiasMes Then
                        dImpuesto = dImpuesto - oAnuales.Item("IMP1").AcumuladoMensual
                    Else
                        dImpuesto = dImpuesto / dDiasProyecta * dDiasPeriodo
                    End If

                    .Item("IMP1").Total = dImpuesto
                    ' The captured tax is applied after the calculation, so it also wins over the
                    ' month-close subtraction.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0

                    ' The credit is the 115 table's fixed quota and follows the same three modes
                    ' as the tax.
                    dCredito = oTabla115.CuotaFija
                    If oPeriodo.IsMesFin Then
                        dCredito = dCredito - oAnuales.Item("CRED").AcumuladoMensual
                    ElseIf dDiasPeriodo + dDiasAcum > iDiasMes Then
                        dCredito = dCredito - oAnuales.Item("CRED").AcumuladoMensual
                    Else
                        dCredito = dCredito / dDiasProyecta * dDiasPeriodo
                    End If

                    .Item("CRED").Total = dCredito
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive net goes to "51" and a negative net stays negative in "51A". A net of
                ' exactly zero leaves both at the zero set earlier.
                dISR = .Item("IMP1").Total - .Item("CRED").Total
                If dISR > 0 Then
                    .Item("51").Total = dISR
                    .Item("51A").Total = 0
                ElseIf dISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = dISR
                End If

                ' At month close with positive "PERC", counts the month's paid days. "DINCAP" is
                ' taken as an absolute value here, so either sign reduces the count.
                If oPeriodo.IsMesFin And .Item("PERC").Total > 0 Then
                    Dim iDiasNaturales As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
                    Dim dDiasMes As Double = 0
                    dDiasMes += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    dDiasMes = dDiasMes - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    dDiasMes += oAnuales.Item("DVIG").AcumuladoMensual + oAnuales.Item("SEPD").AcumuladoMensual + oAnuales.Item("DPEND").AcumuladoMensual + oAnuales.Item("DVAC").AcumuladoMensual
                    dDiasMes = dDiasMes - (oAnuales.Item("DAUS").AcumuladoMensual + IIf(oAnuales.Item("DINCAP").AcumuladoMensual < 0, oAnuales.Item("DINCAP").AcumuladoMensual * -1, oAnuales.Item("DINCAP").AcumuladoMensual))

                    ' With Aplica_Dev_ISR and a negative tax, "800" receives the tax as a positive
                    ' amount and "51A" becomes the credit prorated over paid days. For example, a
                    ' credit of 300, 30 natural days and 15 paid days give -150.
                    If oTrabajador.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / iDiasNaturales * dDiasMes * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not oTrabajador.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' A captured "51" clears "51A". If every Cap is zero, "51" keeps its calculated
                ' Total.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' Checked after "51", so when both are captured "51A" wins and "51" ends at zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            ' The worker's Clave is added to the message to identify which employee failed.
            MessageBox.Show("d_51_ISR_ (" & oTrabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the month by adding the daily salary for the period's days still to come after this
    ''' one, then taxes that full-month base. It subtracts what the month's accumulations already
    ''' hold, and prorates only at month close. Results go to "IMP1", "CRED", "51" and "51A", with
    ''' captures applied per concept.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim dLimInf, dCuotaFija, dPorcExced, dImpuesto, dCredito, dISR, dBaseMensual As Double
                Dim oTabla113, oTabla115 As CLS_TABLAS_IMPUESTOS
                ' Sequences left counting the current one; with 4 per month and current sequence
                ' 2, this gives 3.
                Dim iSecRestantes As Integer = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1
                Dim iDiasPeriodo, iDiasMes, iDiasProyectar As Integer
                ' CInt rounds fractional day totals to whole days.
                Dim iDiasPagados As Integer = CInt(.Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total)
                Dim iDiasPagadosMes As Integer = CInt(iDiasPagados + oAnuales.Item("DVIG").AcumuladoMensual + oAnuales.Item("SEPD").AcumuladoMensual + oAnuales.Item("DVAC").AcumuladoMensual)

                ' Keeps at least one sequence when the current sequence is past the month's count.
                If iSecRestantes <= 0 Then
                    iSecRestantes = 1
                End If

                ' Payroll type "6" uses the days actually paid instead of a fixed 7 or 15.
                If oPeriodo.TipoNomina.ToString().Trim() <> "6" Then
                    iDiasPeriodo = CInt(IIf(oPeriodo.Categoria = "SEMANAL", 7, 15))
                Else
                    iDiasPeriodo = iDiasPagados
                End If

                ' Future days exclude the current period, which is already in "PGR1"; 3 remaining
                ' * 7 - 7 = 14. Month close projects nothing.
                iDiasProyectar = CInt(IIf(oPeriodo.IsMesFin, 0, iSecRestantes * iDiasPeriodo))
                If iDiasProyectar > 0 Then
                    iDiasProyectar = iDiasProyectar - iDiasPeriodo
                End If

                ' Here only the exact Categoria "SEMANAL" selects 7, unlike d_51_ISPT_, which
                ' checks the first letter.
                iDiasMes = oPeriodo.SecuenciasMes * IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)

                ' A captured "PGR1" uses Cap1 alone as the base, without accumulation or
                ' projection.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    dBaseMensual = .Item("PGR1").Total
                Else
                    dBaseMensual = .Item("PGR1").Total + oAnuales.Item("PGR1").AcumuladoMensual + oTrabajador.SueldoDiario * iDiasProyectar
                End If

                ' Gated on current taxable income only, with no day-count check.
                If .Item("PGR1").Total > 0 Then
                    oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dBaseMensual)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dBaseMensual)
                    oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dBaseMensual)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        dLimInf = oTabla113.LimiteInferior
                        dCuotaFija = oTabla113.CuotaFija
                        dPorcExced = oTabla113.Excedente / 100
                        dImpuesto = (dBaseMensual - dLimInf) * dPorcExced + dCuotaFija
                        ' Full-month tax minus tax already accumulated this month, with no
                        ' proration before month close.
                        .Item("IMP1").Total = dImpuesto - oAnuales.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' Credit is treated like the tax: the full-month quota minus the month's
                        ' accumulated credit.
                        dCredito = oTabla115.CuotaFija
                        .Item("CRED").Total = dCredito - oAnuales.Item("CRED").AcumuladoMensual
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                dISR = .Item("IMP1").Total - .Item("CRED").Total
                ' Before month close the accumulated "51A" is subtracted. For example, 800 with
                ' -100 accumulated gives 900; at close with 28 month days, 28 paid and 2 absent,
                ' this becomes 900 * 26 / 28 = 835.71.
                If dISR > 0 Then
                    If Not oPeriodo.IsMesFin Then
                        .Item("51").Total = dISR - oAnuales.Item("51A").AcumuladoMensual
                    Else
                        .Item("51").Total = (dISR - oAnuales.Item("51A").AcumuladoMensual) / iDiasMes * (iDiasPagadosMes - .Item("DAUS").Total)
                    End If
                    .Item("51A").Total = 0
                ElseIf dISR < 0 Then
                    ' Before close the negative net is kept whole, except for type "6", where it
                    ' is scaled by days paid net of absences.
                    If Not oPeriodo.IsMesFin Then
                        If oPeriodo.TipoNomina.ToString().Trim() <> "6" Then
                            .Item("51A").Total = dISR
                        Else
                            .Item("51A").Total = dISR / iDiasPagados * (iDiasPagados - .Item("DAUS").Total)
                        End If
                    Else
                        ' At month close a negative net is prorated the same way as a positive
                        ' one.
                        .Item("51A").Total = dISR / iDiasMes * (iDiasPagadosMes - .Item("DAUS").Total)
                    End If
                    .Item("51").Total = 0
                End If

                ' Captures are checked as "51" then "51A", so a captured "51A" wins when both are
                ' set.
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
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTrabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to MOD_FUNCIONES and passes Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always projects the period income to DiasProyecta days, ignores monthly accumulations, and
    ''' prorates tax and credit back to the period's days. The day count leaves out "DIASX" and
    ''' "DINCAP", unlike d_51_ISPT_.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim dLimInf, dCuotaFija, dPorcExced, dImpuesto, dCredito, dISR As Double
                Dim oTabla115 As CLS_TABLAS_IMPUESTOS
                Dim dBaseMensual, dDiasPeriodo As Double
                Dim dDiasProyecta As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta

                dDiasPeriodo = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                dDiasPeriodo = dDiasPeriodo - .Item("DAUS").Total

                If .Item("PGR1").Total > 0 Then
                    ' Example: 3500 over 7 days with DiasProyecta 30 gives a monthly base of
                    ' 15000; zero days give a base of 0.
                    dBaseMensual = CDbl(IIf(dDiasPeriodo > 0, .Item("PGR1").Total / dDiasPeriodo * dDiasProyecta, 0))

                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        dBaseMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        dBaseMensual = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        dBaseMensual = .Item("PGR1").Total
                    End If

                    Dim oTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dBaseMensual)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dBaseMensual)
                    oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dBaseMensual)

                    dLimInf = oTabla113.LimiteInferior
                    dCuotaFija = oTabla113.CuotaFija
                    dPorcExced = oTabla113.Excedente / 100
                    dImpuesto = (dBaseMensual - dLimInf) * dPorcExced + dCuotaFija
                    ' Scales the monthly tax to the period, so 2000 becomes 466.67 for 7 of 30
                    ' days.
                    dImpuesto = dImpuesto / dDiasProyecta * dDiasPeriodo

                    .Item("IMP1").Total = dImpuesto
                    ' Tax overrides require Capturado and take the first non-zero Cap.
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    .Item("SUBS").Total = 0

                    dCredito = oTabla115.CuotaFija
                    dCredito = dCredito / dDiasProyecta * dDiasPeriodo
                    .Item("CRED").Total = dCredito
                    ' Credit overrides check the Cap fields directly, without consulting
                    ' Capturado.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' "SUBS" is zeroed on both branches, so the net is effectively tax minus credit.
                dISR = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If dISR > 0 Then
                    .Item("51").Total = dISR
                    .Item("51A").Total = 0
                ElseIf dISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = dISR
                End If

                ' Same override order as the other methods: "51" first, then "51A", which wins
                ' when both are captured.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & oTrabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
End Class
