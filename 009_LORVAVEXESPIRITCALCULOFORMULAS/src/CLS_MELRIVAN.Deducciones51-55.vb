' Computes the tax, social security, meal voucher, savings fund and alimony deductions of one
' worker for one payroll period, as members of CLS_MELRIVAN. Every method works on the same
' CLS_COLLECTION_CONCEPTOS: it reads totals, capture flags and Cap1–Cap3 entries by concept key
' and writes Total and Saldo back into it. None assigns a return value, so callers see results
' only through the collection. Month-to-date or year-to-date amounts come from mANUALES and open
' balances from mSALDOS. Some methods read totals that others write, such as 890Z and 590Z, or 51,
' 51A and 52, so results depend on the order in which the methods run.
#Region "Imports"

#End Region

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO


#Region "Impuestos"


    ''' <summary>
    ''' Hands the whole table-based tax calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla. Any
    ''' exception is shown in a message box and is not passed on.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the period's income by scaling it to a month, applying the monthly tables and scaling
    ''' the tax back to the period's days. For example, a monthly tax of 3,041.66 over 15 days
    ''' becomes 1,500. The net result is split into 51 (tax to withhold) or 51A (negative balance),
    ''' with month-end and captured overrides applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trab As CLS_TRABAJADORc = Nothing

        Try

            ' Trab is kept outside the Try so the catch handler can name the worker.
            Trab = mTRABAJADOR
            With mCONCEPTOS


                Dim LimiteInferior, CuotaFija, PorcExcedente, ISPT As Double
                Dim Impuesto As Double
                Dim CreditoAlSalario As Double

                With mCONCEPTOS
                    Dim DiasQuincena As Double = gPARAMS02.DiasProyecta
                    ' The scaling below uses a month of 30.4166 days.
                    DiasQuincena = 30.4166

                    Dim Cantidad_Total, Cantidad_Mes As Double

                    ' Period days come from the DVIG, DVAC and DPEND totals plus the captured Cap1
                    ' of 20A.
                    Cantidad_Total = .Item("DVIG").Total + .Item("DVAC").Total + .Item("20A").Cap1 + .Item("DPEND").Total
                    ' The period amount is scaled to a month of 30.4166 days. For example,
                    ' 7,500 over 15 days gives 15,208.30. With zero days the base is set to 0
                    ' below.
                    Cantidad_Mes = ((.Item("PGR1").Total + .Item("PSGR").Total) / Cantidad_Total) * DiasQuincena


                    ' A captured PGR1 replaces the PGR1 total, and the monthly base is then built
                    ' from it alone, leaving PSGR out.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Cantidad_Mes = (.Item("PGR1").Total / Cantidad_Total) * DiasQuincena
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        Cantidad_Mes = (.Item("PGR1").Total / Cantidad_Total) * DiasQuincena
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        Cantidad_Mes = (.Item("PGR1").Total / Cantidad_Total) * DiasQuincena
                    End If

                    If Cantidad_Total = 0 Then
                        Cantidad_Mes = 0
                    End If

                    ' Each table lookup uses the monthly base. The subsidy row is fetched but none
                    ' of its values is used below.
                    Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Cantidad_Mes)
                    Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Cantidad_Mes)
                    Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Cantidad_Mes)

                    LimiteInferior = TablaImpuesto.LimiteInferior
                    CuotaFija = TablaImpuesto.CuotaFija
                    PorcExcedente = TablaImpuesto.Excedente / 100

                    ' Standard bracket formula: (base − lower limit) × marginal rate + fixed
                    ' quota, giving a monthly amount.
                    Impuesto = (Cantidad_Mes - LimiteInferior) * (PorcExcedente) + CuotaFija

                    .Item("IMP1").Total = (Impuesto / DiasQuincena) * Cantidad_Total
                    ' A captured IMP1 replaces the computed tax with its first nonzero entry. If
                    ' all three entries are zero, the computed value stays.
                    If .Item("IMP1").Capturado = True Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    ' SUBS and SUBN are cleared, so the credit is the only amount subtracted from
                    ' the tax below.
                    .Item("SUBS").Total = 0
                    .Item("SUBN").Total = 0
                    CreditoAlSalario = TablaCredito.CuotaFija

                    ' The monthly credit is prorated to the period's days in the same way as the
                    ' tax. The first nonzero captured entry overrides it, and this does not depend
                    ' on the Capturado flag.
                    .Item("CRED").Total = (CreditoAlSalario / DiasQuincena) * Cantidad_Total
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' A positive result goes to 51. Zero or a negative result goes to 51A, keeping
                    ' its sign, and 51 is set to 0.
                    ISPT = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    If ISPT > 0 Then
                        .Item("51").Total = ISPT
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ISPT
                    End If

                    ' PARA PERIODO FIN DE MES AJUSTA EL ISPT (Se detecta que debe aplicarse para los periodos de rescisión de gran importe)
                    If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then
                        ' Calendar days of the month the period starts in, used to prorate the
                        ' credit when a refund is applied.
                        Dim Dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim DiasTrabajados As Double = 0
                        ' Days worked in the month are the current DVIG, DPEND and DVAC totals
                        ' plus their month-to-date amounts, minus absences and the absolute value
                        ' of disability days.
                        DiasTrabajados += .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        DiasTrabajados = DiasTrabajados - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                        DiasTrabajados += mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                        DiasTrabajados = DiasTrabajados - (mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual))


                        ' When the worker has Aplica_Dev_ISR set, a negative tax becomes a
                        ' positive refund in 800. 51A then carries the credit prorated to the days
                        ' worked, as a negative amount.
                        If Trab.Aplica_Dev_ISR Then
                            ' Solo proporcionales en negativos
                            If .Item("IMP1").Total < 0 Then
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0
                                .Item("51A").Total = ((.Item("CRED").Total / Dias) * DiasTrabajados) * -1
                                If .Item("PERC").Total <= 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0
                                End If
                            End If
                        Else
                            ' Without a refund, a negative tax at month end clears IMP1, CRED, 51
                            ' and 51A.
                            If .Item("IMP1").Total < 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If
                        End If
                    End If

                    ' A captured 51 wins over the computed split and always clears 51A, even when
                    ' all captured entries are zero.
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If

                        .Item("51A").Total = 0
                    End If

                    ' This check runs after the one for 51, so if both are captured the 51A
                    ' capture wins and 51 ends at 0.
                    If .Item("51A").Capturado = True Then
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


            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's income from the current period and withholds the remaining monthly tax
    ''' evenly across the periods still left in the month. Example: SecuenciasMes 2 and
    ''' SecuenciaActual 1 give 2 periods. PGR1 of 5,000 with nothing accumulated projects a base of
    ''' 10,000. The monthly tax minus the IMP1 already withheld is then halved.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trab As CLS_TRABAJADORc = Nothing

        Try

            Trab = mTRABAJADOR
            With mCONCEPTOS


                Dim LimiteInferior, CuotaFija, PorcExcedente, ISPT As Double
                Dim Impuesto As Double
                Dim CreditoAlSalario As Double

                ' Counts the current period as one of those remaining. A count of zero or less is
                ' forced to 1, so the later divisions never divide by zero.
                Dim Secuencias As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If Secuencias <= 0 Then
                    Secuencias = 1
                End If

                Dim Cantidad_Mes As Double = 0

                ' A captured PGR1 is taken as the monthly base as it stands, with no projection
                ' and no month-to-date amount added.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Cantidad_Mes = .Item("PGR1").Total
                Else
                    Cantidad_Mes = .Item("PGR1").Total * Secuencias + mANUALES("PGR1").AcumuladoMensual
                End If


                ' The tables are applied only when PGR1 is positive. Otherwise IMP1, CRED and SUBS
                ' are cleared, and the net below is 0.
                If .Item("PGR1").Total > 0 Then

                    Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Cantidad_Mes)
                    Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Cantidad_Mes)
                    Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Cantidad_Mes)


                    If .Item("IMP1").Capturado = True Then
                        ' Captured IMP1 and CRED values are still divided by the remaining periods
                        ' a few lines down.
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimiteInferior = TablaImpuesto.LimiteInferior
                        CuotaFija = TablaImpuesto.CuotaFija
                        PorcExcedente = TablaImpuesto.Excedente / 100

                        Impuesto = (Cantidad_Mes - LimiteInferior) * (PorcExcedente) + CuotaFija
                        'Las cantidades anteriores se restan
                        .Item("IMP1").Total = Impuesto - mANUALES("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        CreditoAlSalario = TablaCredito.CuotaFija

                        ' The credit, like the tax, is reduced by what the month has already
                        ' recorded in CRED.
                        .Item("CRED").Total = CreditoAlSalario - mANUALES("CRED").AcumuladoMensual
                    End If

                    .Item("IMP1").Total = .Item("IMP1").Total / Secuencias
                    .Item("CRED").Total = .Item("CRED").Total / Secuencias
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ISPT = .Item("IMP1").Total - .Item("CRED").Total

                ' An ISPT of exactly zero leaves 51 and 51A with whatever totals they already
                ' held.
                If ISPT > 0 Then
                    .Item("51").Total = ISPT
                    .Item("51A").Total = 0
                ElseIf ISPT < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISPT
                End If
                ' A captured 51 or 51A takes its Cap1 even when that is zero. Because 51A is
                ' checked last, it wins when both are captured.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing through the
    ''' Operacion text unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax in 51B for amounts taxed under regulation 86. Each taxable amount,
    ''' concept 30 and then concept 21, is spread over 30 days of salary. The extra tax this causes
    ''' gives an effective rate, which is charged on the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SUMA_DIAS_PERCIBIDOS As Double
        Dim SUMA_DIAS_PENDIENTES As Double

        Dim PERCIBIOS As Double
        Dim PENDIENTES As Double

        Dim _impuestos As New CLS_IMPUESTOS
        Dim _impuestosPROPORCIONAL As New CLS_IMPUESTOS
        Dim _impuestosPENDIENTES As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                Dim DiasQuincena As Integer = 30
                ' Tax on 30 days of salary alone is the reference that each proportional
                ' calculation is compared against.
                Dim SUELDO_COMPLETO As Double = (mTRABAJADOR.SueldoDiario * DiasQuincena)

                'ISR sobre quincena completa
                _impuestos.CalculoReglamento113SinSubsEmp_(SUELDO_COMPLETO)

                If .Item("30").Reglamento = 86 Then

                    ' A captured 51B replaces only the concept 30 part. The concept 21 part is
                    ' still computed and added.
                    If .Item("51B").Capturado Then
                        PERCIBIOS = .Item("51B").Cap1
                    Else


                        SUMA_DIAS_PERCIBIDOS = .Item("30").Total - .Item("EX30").Total

                        ' Example: SueldoDiario 500 gives 15,000, and a taxable 7,300 gives 7,300
                        ' / 365 × 30 = 600. If tax on 15,600 is 120 more than on 15,000, the rate
                        ' is 0.2 and 7,300 × 0.2 = 1,460.
                        PERCIBIOS = (SUMA_DIAS_PERCIBIDOS / 365) * DiasQuincena

                        Dim SUMA As Double = SUELDO_COMPLETO + PERCIBIOS

                        _impuestosPROPORCIONAL.CalculoReglamento113SinSubsEmp_(SUMA)

                        Dim DIFERENCIA_ISR As Double = _impuestosPROPORCIONAL.ISPT - _impuestos.ISPT

                        Dim Faltante As Double

                        If PERCIBIOS <> 0 Then
                            Faltante = DIFERENCIA_ISR / PERCIBIOS
                            PERCIBIOS = SUMA_DIAS_PERCIBIDOS * Faltante
                        Else
                            PERCIBIOS = 0
                        End If

                        ' A captured 890Z or 590Z with a nonzero Cap1 cancels the concept 30 part.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) Then
                            If (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                                PERCIBIOS = 0
                            End If
                        End If
                    End If
                Else
                    PERCIBIOS = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    SUMA_DIAS_PENDIENTES = .Item("21").Total - .Item("EX21").Total

                    PENDIENTES = (SUMA_DIAS_PENDIENTES / 365) * DiasQuincena

                    Dim SUMA2 As Double = SUELDO_COMPLETO + PENDIENTES

                    _impuestosPENDIENTES.CalculoReglamento113SinSubsEmp_(SUMA2)

                    Dim DIFERENCIA_ISR As Double
                    DIFERENCIA_ISR = _impuestosPENDIENTES.ISPT - _impuestos.ISPT

                    Dim Faltante As Double

                    ' The zero check avoids dividing by zero when there is no taxable amount for
                    ' concept 21.
                    If PENDIENTES <> 0 Then
                        Faltante = DIFERENCIA_ISR / PENDIENTES
                        PENDIENTES = SUMA_DIAS_PENDIENTES * Faltante
                    Else
                        PENDIENTES = 0
                    End If

                Else
                    PENDIENTES = 0
                End If

                .Item("51B").Total = PERCIBIOS + PENDIENTES

                ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared, so only 51B carries tax.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the effective tax rate of a full month's salary to the amount in PGR3 and stores the
    ''' result in 51C. Example: a 31-day month at 300 a day gives 9,300. If its tax is 930, the rate
    ''' is 10%, so a PGR3 of 2,000 gives 200.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' The month is the one containing the period's start date, so its length varies
                ' between 28 and 31 days.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim SUELDO_COMPLETO As Double = (mTRABAJADOR.SueldoDiario * DiasMes)

                Dim PORCENTAJE As Double = 0
                Dim ISR_REGLAMENTO_79 As Double

                Dim _impuestos As New CLS_IMPUESTOS
                'ISR sobre nomina completa
                'Despues de conocer el porcentaje del ISR de una nómina completa se aplica el porcentaje a la cantidad capturada
                _impuestos.CalculoReglamento113_(SUELDO_COMPLETO)
                PORCENTAJE = (_impuestos.ISPT) / SUELDO_COMPLETO

                ISR_REGLAMENTO_79 = (.Item("PGR3").Total * PORCENTAJE)
                .Item("51C").Total = ISR_REGLAMENTO_79

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D. A negative Cap1 becomes a positive total in
    ''' 890Z and a positive one goes to 590Z. 51D is then cleared completely, so the same capture is
    ''' not applied again on a later run.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If Concepto.Capturado = True Then
                If Concepto.Cap1 <> 0 Then
                    If Concepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = Concepto.Cap1 * -1
                    ElseIf Concepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = Concepto.Cap1
                    End If

                End If
                ' Clearing happens whenever 51D is captured, even when Cap1 is zero and nothing
                ' was moved.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B to its first nonzero captured entry, whether or not Capturado is set. If all three
    ''' are zero, the total from earlier steps stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
    ''' Fills the credit adjustment 51C either from its Cap1 when captured, or else from the open
    ''' 51C balances in mSALDOS.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each Saldo As CLS_SALDOS In mSALDOS
                        If Saldo.ClaveConcepto = "51C" Then
                            Dim Pendiente As Double = Saldo.Saldo - Saldo.Descuento
                            ' Each balance adds its installment if more would remain, otherwise
                            ' the whole remainder. Example: Saldo 1,000 and Descuento 300 add 300
                            ' and leave 700. Saldo 200 and Descuento 300 add 200 and leave 0. The
                            ' amount is added onto the existing total. With several balances,
                            ' Saldo keeps the last one's remainder.
                            mCONCEPTOS.Item("51C").Total += IIf(Pendiente > 0, Saldo.Descuento, Saldo.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(Pendiente > 0, Pendiente, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the worker's social security dues in 52 from the integrated daily salary, the UMA
    ''' and the newest rate row. The dues have five parts: a surplus share over 3 UMAs, cash
    ''' benefits, medical expenses, disability and life, and retirement and old age.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Filas() As DataRow
        Dim Fila As DataRow
        Dim PorcEnf As Double, PorcDinero As Double, PorcGastosMed As Double, PorcInv As Double, PorcCesantia As Double
        Dim LimiteCesantia As Integer, LimiteInv As Integer

        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            Dim UMA As Double = gPARAMS02.UMA_Diario

            Dim Excedente As Double, PrestDinero As Double, InvalidezVida As Double, CesantiaVejez As Double, GastosMed As Double
            Dim DiasTrb As Integer, DiasAusMovs As Integer

            Dim DiasIncapacidades As Integer
            ' DiasIncapacidades takes the DVIG total. As an Integer, this and the other day counts
            ' round any fractional day totals.
            DiasIncapacidades = mCON.Item("DVIG").Total

            With mCONCEPTOS.Item("52")
                'Si tiene cap toma ese valor
                If .Capturado Then
                    ' A captured 52 takes its first nonzero entry, or 0 when all are zero.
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
                    '---DE LO CONTRARIO
                    '---CALCULA EN PROPORCION A LOS DIAS TRABAJADOS
                    mCON.Item("52").Total = 0

                    ' Salaries below 1.0452 times SalarioMinimoDf pay no worker dues.
                    If mTRAB.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                        mCON.Item("52").Total = 0
                    Else
                        Dim SDI As Double = mTRAB.SueldoIntegrado

                        'Porcentajes vigentes de las cuotas del trabajador
                        Filas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")
                        If Filas.Length > 0 Then
                            Fila = Filas(0)
                            PorcEnf = IIf(Not IsDBNull(Fila("cpt")), Fila("cpt"), 0)
                            PorcDinero = IIf(Not IsDBNull(Fila("pdt")), Fila("pdt"), 0)
                            PorcGastosMed = IIf(Not IsDBNull(Fila("crpt")), Fila("crpt"), 0)
                            PorcInv = IIf(Not IsDBNull(Fila("ivt")), Fila("ivt"), 0)
                            PorcCesantia = IIf(Not IsDBNull(Fila("cvt")), Fila("cvt"), 0)
                            LimiteCesantia = IIf(Not IsDBNull(Fila("cvst")), Fila("cvst"), 0)
                            LimiteInv = IIf(Not IsDBNull(Fila("ivst")), Fila("ivst"), 0)
                        End If

                        ' Days worked add DVIG (through DiasIncapacidades), DPEND, DVAC and DPXP.
                        ' DAUS is added on top only for the first three parts.
                        DiasTrb = DiasIncapacidades + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total + _
                                    mCON.Item("DPXP").Total
                        DiasAusMovs = mCON.Item("DAUS").Total

                        'Excedente sobre 3 UMAs; si es negativo se hace cero
                        Excedente = ((SDI - (UMA * 3)) * (PorcEnf / 100) * (DiasTrb + DiasAusMovs))
                        If Excedente < 0 Then
                            Excedente = 0
                        End If

                        PrestDinero = SDI * (PorcDinero / 100) * (DiasTrb + DiasAusMovs)
                        GastosMed = SDI * (PorcGastosMed / 100) * (DiasTrb + DiasAusMovs)

                        '******VALOR INVALIDEZ Y VIDA******'
                        If (mTRAB.SueldoIntegrado >= (LimiteInv * UMA)) Then
                            InvalidezVida = UMA * (LimiteInv) * (PorcInv / 100) * DiasTrb
                        Else
                            InvalidezVida = mTRAB.SueldoIntegrado * (PorcInv / 100) * DiasTrb
                        End If

                        '******VALOR CESANTIA Y VEJEZ******'
                        If (mTRAB.SueldoIntegrado >= (LimiteCesantia * UMA)) Then
                            CesantiaVejez = UMA * (LimiteCesantia) * (PorcCesantia / 100) * DiasTrb
                        Else
                            CesantiaVejez = mTRAB.SueldoIntegrado * (PorcCesantia / 100) * DiasTrb
                        End If

                        mCON.Item("52").Total = Excedente + PrestDinero + GastosMed + InvalidezVida + CesantiaVejez
                        mCON.Item("52A").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 53 with a nonzero Cap1 sets both 53 and 45 to that amount. Otherwise both are
    ''' left unchanged.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the savings deduction 54 and its counterpart 54A both equal the 42 total.
    ''' Their Saldo adds the year-to-date amount when mANUALES has concept 54.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Only the presence of 54 is checked, yet 54A is also read from mANUALES.
                    If mANUALES("54") IsNot Nothing Then
                        .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1 even when it is zero. Otherwise the kardex is loaded and the amount
    ''' is computed from PERC, 51, 51A, 52 and NOGR, with the six middle arguments passed as 0.
    ''' Those totals are read as they stand when the method runs, so they must already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
