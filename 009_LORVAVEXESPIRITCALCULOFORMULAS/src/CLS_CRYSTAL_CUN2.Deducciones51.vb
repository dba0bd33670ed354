' Computes the deduction concepts of the 51 family, such as tax, subsidy, credit, adjustments and
' honorarium withholdings, for one worker. Each routine reads and writes Total, Cap1 to Cap3,
' Capturado, Exento, Gravado and Saldo on the shared concept collection passed in, so the order of
' calls matters. d_51_ISPT_SA_ fills IMP1, SUBS, SUBN, CRED, 51 and 51A. d_51x_REGLAMENTO_86_
' later clears four of those in special periods, and d_51F_IVA_RETENIDO_ reads the 51J total that
' d_51J_IVA_CAUSADO_HONORARIOS_ leaves. A nonzero captured amount generally replaces the computed
' one. Every routine catches its own exceptions, shows them in a message box and returns no
' explicit value.
Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

    ''' <summary>
    ''' The periodic tax is found by scaling PGR1 to a monthly base and looking that base up in
    ''' three bracket tables. Tax, subsidy and credit are then scaled back to the period and netted
    ''' into 51 or 51A. It is Overridable, so a derived formulary class can replace the whole
    ''' calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim PorExcedente As Double
                Dim IMPUESTO As Double
                Dim LINF_SUBC As Double, CUOTA_SUBC As Double, EXCEDENTE_SUBC As Double, IMPUESTO_SUBC As Double
                Dim SUBSIDIO As Double, NO_SUBSIDIO As Double, CREDITOAL_SALARIO As Double, IMP51 As Double
                Dim SUELDO_BASE As Double 'salario semanal
                Dim GRABLE_MENSUAL As Double
                Dim DIAS As Double
                Dim SUELDO_MES As Double, SUELDO_GRAVADO_SEMANAL As Double
                Dim PERCEPCION_PERIODO As Double


                DIAS = gPARAMS02.DiasProyecta
                DIAS = 30.4166


                ' Despite its name, this sum acts as the length of the period. Dividing by it and
                ' multiplying by DIAS scales up to a month. Each result below is divided by DIAS
                ' and multiplied by it to scale back to the period.
                SUELDO_MES = .Item("DNOM").Total + .Item("DPEND").Total
                ' This turns the PGR1 total into a monthly figure for the table lookups: total /
                ' (DNOM + DPEND) * DIAS. For example, 6000 over 15 gives 6000 / 15 * 30.4166 ≈
                ' 12166.64. If DNOM plus DPEND is zero, the monthly figure is set to zero after the
                ' captures below, so no Infinity or NaN reaches the tables.
                SUELDO_GRAVADO_SEMANAL = .Item("PGR1").Total / SUELDO_MES * DIAS

                ' The first nonzero capture among Cap1, Cap2 and Cap3 replaces PGR1's Total in the
                ' shared collection, so any later routine reading PGR1 sees the captured figure.
                ' Capturado is not checked here. Cap1 to Cap3 are taken as already being the
                ' period amount, which is then scaled up again.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    SUELDO_GRAVADO_SEMANAL = .Item("PGR1").Total / SUELDO_MES * DIAS

                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    SUELDO_GRAVADO_SEMANAL = .Item("PGR1").Total / SUELDO_MES * DIAS
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    SUELDO_GRAVADO_SEMANAL = .Item("PGR1").Total / SUELDO_MES * DIAS
                End If
                If SUELDO_MES = 0 Then SUELDO_GRAVADO_SEMANAL = 0


                'tabla 1.3 impuesto
                Dim tablas_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SUELDO_GRAVADO_SEMANAL)

                'tabla 1.4 subsidio
                Dim tablas_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SUELDO_GRAVADO_SEMANAL)

                'tabla 1.5 credito
                Dim tablas_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SUELDO_GRAVADO_SEMANAL)

                ' Excedente comes from the table as a percentage and is turned into a fraction.
                ' PorExcedente is reused below in the subsidy formula, so the tax bracket's rate
                ' also shapes SUBS and SUBN.
                LimiteInferior = tablas_113.LimiteInferior
                CuotaFija = tablas_113.CuotaFija
                PorExcedente = tablas_113.Excedente / 100

                'IMPUESTO
                IMPUESTO = ((SUELDO_GRAVADO_SEMANAL - LimiteInferior) * PorExcedente) + CuotaFija
                ' For example, a base of 12166.64 in a bracket with a lower limit of 10000, a
                ' fixed fee of 800 and a rate of 20% gives 433.33 + 800 = 1233.33 a month.
                ' Dividing by 30.4166 and multiplying by 15 gives about 608.22 for the period.
                .Item("IMP1").Total = IMPUESTO / DIAS * SUELDO_MES
                ' IMP1 is only overridden when it is flagged as captured. The first nonzero
                ' capture wins, and if all three captures are zero the computed tax stays.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                LINF_SUBC = tablas_114.LimiteInferior
                CUOTA_SUBC = tablas_114.CuotaFija
                EXCEDENTE_SUBC = tablas_114.Excedente / 100

                'subsidio
                Dim SUBSIDIO_NORMAL As Double, SUBSIDIO_NORMAL_MENSUAL As Double
                ' The unfactored subsidy is the excess over the subsidy table's lower limit, times
                ' the tax rate, times the subsidy table's rate, plus its fixed amount. SUBS keeps
                ' the part scaled by gPARAMS02.FactorSubcidio, and SUBN receives the remainder.
                ' With an unfactored 500 and a factor of 0.6, SUBS is built from 300 and SUBN from
                ' 200, and both are scaled by /DIAS*SUELDO_MES.
                SUBSIDIO_NORMAL = (((SUELDO_GRAVADO_SEMANAL - LINF_SUBC) * PorExcedente * EXCEDENTE_SUBC) + CUOTA_SUBC) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = SUBSIDIO_NORMAL / DIAS * SUELDO_MES
                SUBSIDIO_NORMAL_MENSUAL = (((SUELDO_GRAVADO_SEMANAL - LINF_SUBC) * PorExcedente * EXCEDENTE_SUBC) + CUOTA_SUBC - SUBSIDIO_NORMAL) / DIAS * SUELDO_MES
                .Item("SUBN").Total = SUBSIDIO_NORMAL_MENSUAL

                Dim CREDITOAL_SAL As Double, CRED_ANUAL_SEMANAL As Double
                ' The credit uses only table 1.5's fixed amount, scaled to the period like the
                ' tax. Its captures override it without checking Capturado. Because the net below
                ' reads CRED.Total, a captured credit flows straight into 51 or 51A.
                CRED_ANUAL_SEMANAL = tablas_115.CuotaFija
                .Item("CRED").Total = CRED_ANUAL_SEMANAL / DIAS * SUELDO_MES
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If



                'CREDITO AL SALARIO
                IMP51 = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' IMP51 is IMP1 minus SUBS and CRED, using the totals after their captures. A
                ' positive net goes to 51 and clears 51A. Zero or a negative net goes to 51A as a
                ' negative amount and clears 51. For example, IMP1 608.22, SUBS 100 and CRED 700
                ' give 51 = 0 and 51A = -191.78.
                If IMP51 > 0 Then
                    .Item("51").Total = IMP51
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = IMP51
                End If

                ' 51 is overridden only when flagged as captured, but 51A below is overridden by
                ' any nonzero capture. Overriding one does not clear the other, so both can end up
                ' nonzero.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1

                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1

                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            ' The error is shown with the worker's key and then swallowed. Concepts already
            ' written before the failure keep their new totals, and the rest keep what they had.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B from the extra tax caused by PTU (30), aguinaldo (21) and vacations (29) when
    ''' each is flagged with Reglamento 86. For each one, it spreads the annual amount to a monthly
    ''' share and taxes salary plus that share. The difference from the salary-only tax, divided by
    ''' the share, gives a rate that is applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first object holds the baseline tax on the plain monthly salary and is subtracted in
        ' every branch. The PTU branch uses its own object, while aguinaldo and vacations share
        ' one. Sharing works because each branch reads ISPT right after its own call.
        Dim OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS As New CLS_IMPUESTOS
        Dim OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO As New CLS_IMPUESTOS
        Dim OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO_PTU As New CLS_IMPUESTOS
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PTU As Double
            Dim PTU_PROYECTADO As Double
            Dim INGRESOS_YA_GRAVADOS As Double
            Dim PTU_GLOBAL As Double
            Dim DIAS As Integer
            ' DIAS is a flat 30 here. It sets both the monthly salary and the monthly share of
            ' each annual amount.
            DIAS = 30

            Dim IMPUESTO_INGRASOS_YA_GRAVADOS As Double
            Dim IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO As Double
            Dim INGRESOS_YA_GRAVADOS_PROYECTADO As Double

            Dim PTU_REGLAMENTO_86 As Double
            Dim AGUINALDO_REGLAMENTO_86 As Double
            Dim VACACIONES_REGLAMENTO_86 As Double
            Dim PLAN_PENSIONES_RETIRO_REGLAMENTO_86 As Double


            VACACIONES_REGLAMENTO_86 = 0
            PTU_REGLAMENTO_86 = 0
            AGUINALDO_REGLAMENTO_86 = 0
            PLAN_PENSIONES_RETIRO_REGLAMENTO_86 = 0

            ' SUELDO NORMAL MENSUAL 
            PTU_GLOBAL = mTRABAJADOR.SueldoDiario * DIAS
            ' Despite its name, PTU_GLOBAL is the ordinary monthly salary, for example a daily
            ' salary of 500 gives 15000. Its tax is the baseline that every marginal figure below
            ' subtracts.
            OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS.CalculoReglamento113SinSubsEmp_(PTU_GLOBAL)
            '-------------------------------------------------
            '   PTU
            '-------------------------------------------------
            If (Conceptos.Item("30").Reglamento = 86) Then
                If Conceptos.Item("51B").Capturado Then
                    PTU_REGLAMENTO_86 = Conceptos.Item("51B").Cap1
                Else
                    ' las cantiades se deducen por vigencias 
                    'la ley se impacta mes a mes y no encima, cada mese las cantidades deen ser c o prop y sin capturas PENSIRO PTU PLANPENS 51B

                    'PTU/AGUI/VAC
                    '1.CALCULAR EL (IMPUESTO DE INGRESOS YA GRAVADOS (MENSUAL)
                    'CALCULA EL IMPUESTO SOBRE LOS OTROS INGRESO YA GRAVADOS DEL TRBAJADOR MENOS EL RELATIVO A ESE PERIODO EL SUELDO DE PTU / AGUI / VAC
                    'otros ingreso - RELATIVO

                    PTU = Conceptos.Item("30").Total - Conceptos.Item("EX30").Total
                    ' The exempt part EX30 is removed first, and the net PTU is spread per day
                    ' over 365 and taken for 30 days. For example, a taxable PTU of 36500 gives a
                    ' monthly share of 3000.
                    PTU_PROYECTADO = (PTU) / 365 * DIAS
                    INGRESOS_YA_GRAVADOS = PTU_GLOBAL
                    INGRESOS_YA_GRAVADOS_PROYECTADO = INGRESOS_YA_GRAVADOS + PTU_PROYECTADO

                    OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO_PTU.CalculoReglamento113SinSubsEmp_(INGRESOS_YA_GRAVADOS_PROYECTADO)

                    ' This is the marginal tax caused by the projected share, which is tax on
                    ' salary plus share minus tax on salary alone.
                    IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO = OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO_PTU.ISPT - OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS.ISPT
                    'el IMPUESTO DE INGRESOS YA GRAVADOS D EL TRBAJADOR MENOS EL QUE ACABAS DE CALCULAR.
                    '2.PROYECTAR EL PTU DEL TRABAJADOR "trabajador.PTu +mENSUAL 
                    '3. El IMPUESTO DE INGRESOS YA GRAVADOS (MENSUAL)calcula nuevamente el impuesto sobre otros ingresos 
                    'ya gravados del trabajador más los relativos a este periodo, más el ptu proyectado. 4. El primer IMPULSO MENOS EL SEGUNDO IMPUESTO 
                    '4. El primer PTUdividirlo entre PTU PROYECTADO obtendra el factor y eso se multiplica por el IMPUESTO obtendra el impuesto relativo a este periodo 
                    '5.el impuesto relativo se retiene en efectivo sujeto al calculo del ISPT Periodico

                    If PTU_PROYECTADO <> 0 Then
                        ' For example, suppose salary tax is 1500 and tax on 18000 is 2100. The
                        ' marginal tax is 600, and 600 / 3000 gives a factor of 0.2, so a PTU of
                        ' 36500 yields 7300. The zero check avoids dividing when there is no
                        ' taxable PTU.
                        Dim factor = IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO / PTU_PROYECTADO
                        PTU_REGLAMENTO_86 = PTU * factor
                    Else
                        PTU_REGLAMENTO_86 = 0
                    End If

                    ' When 890Z or 590Z is captured with a nonzero Cap1, the PTU tax is dropped.
                    ' This test reads the captures, not the totals that d_51D_AjusteAnualIspt
                    ' writes into those concepts.
                    If (Conceptos.Item("890Z").Capturado Or Conceptos.Item("590Z").Capturado) And (Conceptos.Item("890Z").Cap1 <> 0 Or Conceptos.Item("590Z").Cap1 <> 0) Then
                        PTU_REGLAMENTO_86 = 0
                    End If

                End If
            Else
                PTU_REGLAMENTO_86 = 0
            End If

            '-------------------------------------------------
            '   AGUINALDO 
            '-------------------------------------------------
            If (Conceptos.Item("21").Reglamento = 86) Then
                ' Aguinaldo follows the same marginal method as PTU, net of the exempt EX21 part.
                ' It runs whether or not 51B is captured.
                Dim AGUI = Conceptos.Item("21").Total - Conceptos.Item("EX21").Total
                Dim AGUI_PROYECTADO = (AGUI / 365) * DIAS
                Dim INGRESOS_YA_GRAVADOS2 = PTU_GLOBAL
                Dim INGRESOS_YA_GRAVADOS_PROYECTADO2 = INGRESOS_YA_GRAVADOS2 + AGUI_PROYECTADO
                OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO.CalculoReglamento113SinSubsEmp_(INGRESOS_YA_GRAVADOS_PROYECTADO2)
                IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO = OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO.ISPT - OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS.ISPT

                If AGUI_PROYECTADO <> 0 Then
                    Dim FACTORAGUI = IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO / AGUI_PROYECTADO
                    AGUINALDO_REGLAMENTO_86 = AGUI * FACTORAGUI
                Else
                    AGUINALDO_REGLAMENTO_86 = 0
                End If
            Else
                AGUINALDO_REGLAMENTO_86 = 0
            End If

            '-------------------------------------------------
            '   VACACIONES 
            '-------------------------------------------------
            If (Conceptos.Item("29").Reglamento = 86) Then
                ' Unlike PTU and aguinaldo, the full 29 total is used here, and no exempt concept
                ' is subtracted before projecting it.
                Dim VACACIONES = Conceptos.Item("29").Total

                Dim VACACIONES_PROYECTADO = (VACACIONES / 365) * DIAS
                Dim INGRESOS_YA_GRAVADOS3 = PTU_GLOBAL
                Dim INGRESOS_YA_GRAVADOS_PROYECTADO3 = INGRESOS_YA_GRAVADOS3 + VACACIONES_PROYECTADO
                OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO.CalculoReglamento113SinSubsEmp_(INGRESOS_YA_GRAVADOS_PROYECTADO3)
                IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO = OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO.ISPT - OBJ_IMPUESTO_INGRASOS_YA_GRAVADOS.ISPT

                If VACACIONES_PROYECTADO <> 0 Then
                    Dim FACTORVACACIONES = IMPUESTO_INGRASOS_YA_GRAVADOS_PROYECTADO / VACACIONES_PROYECTADO
                    VACACIONES_REGLAMENTO_86 = VACACIONES * FACTORVACACIONES
                Else
                    VACACIONES_REGLAMENTO_86 = 0
                End If
            Else
                VACACIONES_REGLAMENTO_86 = 0
            End If


            '-------------------------------------------------
            '   RESULTADO ISR 
            '-------------------------------------------------
            If Conceptos.Item("51B").Capturado Then
                ' A captured 51B keeps Cap1 as its total, and the three computed parts are
                ' ignored.
                Conceptos.Item("51B").Total = Conceptos.Item("51B").Cap1
            Else
                ' The pension part is always zero in this routine, so the sum is PTU, aguinaldo
                ' and vacations. A negative sum, possible when a marginal tax comes out negative,
                ' is clipped to zero.
                Conceptos.Item("51B").Total = PTU_REGLAMENTO_86 + AGUINALDO_REGLAMENTO_86 + VACACIONES_REGLAMENTO_86 + PLAN_PENSIONES_RETIRO_REGLAMENTO_86
                If Conceptos.Item("51B").Total < 0 Then
                    Conceptos.Item("51B").Total = 0
                End If
            End If

            ' In a period that is special but not special2, the regular tax concepts are zeroed,
            ' leaving 51B as the tax. This only holds if it runs after d_51_ISPT_SA_, which would
            ' otherwise write them again. VB's And evaluates both sides.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                'MODIFICACION DEL 5_MAY_2023 (PRIMA VACACIONAL)
                Conceptos.Item("51A").Total = 0
                Conceptos.Item("51").Total = 0
                Conceptos.Item("IMP1").Total = 0
                Conceptos.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN2.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51C is either taken from a capture or computed as the effective tax rate of a full month's
    ''' salary applied to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DIAS As Integer
        Dim SUELDO_BRUTO As Double
        Dim IMPUESTO_BRUTO As Double
        Dim TASA As Double = 0
        Dim IMPUESTO_PG3 As Double
        Dim tabISR161 As New CLS_IMPUESTOS
        Try
            Dim c51C As CLS_CONCEPTO = mCONCEPTOS.Item("51C")


            With c51C
                ' When 51C is captured, the first nonzero capture is used. If all three captures
                ' are zero, the total is set to zero rather than computed.
                If c51C.Capturado Then
                    If c51C.Cap1 <> 0 Then
                        c51C.Total = c51C.Cap1
                    ElseIf c51C.Cap2 <> 0 Then
                        c51C.Total = c51C.Cap2
                    ElseIf c51C.Cap3 <> 0 Then
                        c51C.Total = c51C.Cap3
                    Else
                        c51C.Total = 0
                    End If

                Else

                    ' The month length comes from the period's start date, so it is 28 to 31 days.
                    ' This is the salary month whose tax sets the rate.
                    DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SUELDO_BRUTO = mTRABAJADOR.SueldoDiario * DIAS

                    tabISR161.CalculoReglamento113SinSubsEmp_(SUELDO_BRUTO)
                    IMPUESTO_BRUTO = tabISR161.ISPT

                    ' TASA is the effective rate on the monthly gross. For example, tax 1500 on
                    ' 15000 gives 0.10, and a PGR3 of 4000 then yields 400. A zero daily salary
                    ' leaves TASA at 0.
                    If SUELDO_BRUTO <> 0 Then TASA = IMPUESTO_BRUTO / SUELDO_BRUTO

                    IMPUESTO_PG3 = mCONCEPTOS.Item("PGR3").Total * TASA

                    ' A negative PGR3 gives a negative tax. That amount moves to concept 800 as a
                    ' positive figure, and 51C is left at zero.
                    If IMPUESTO_PG3 < 0 Then
                        mCONCEPTOS("800").Total = IMPUESTO_PG3 * -1
                        c51C.Total = 0

                    Else
                        c51C.Total = IMPUESTO_PG3
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Routes a captured annual adjustment by its sign. A negative Cap1 becomes a positive 890Z
    ''' total, and a positive Cap1 becomes 590Z. Nothing happens when 51D is not captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("51D")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If

                    ' 51D is fully cleared, including its Capturado flag. A second call, or
                    ' d_51D_ISR_AJUSTE_ANUAL_ afterwards, then finds it uncaptured and leaves 890Z
                    ' and 590Z as they are.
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
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins without checking Capturado. With all captures
                ' zero, whatever total 51B already held is kept, for example one set by
                ' d_51x_REGLAMENTO_86_.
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
    ''' A captured 51C takes Cap1, or zero if Cap1 is zero. Otherwise it draws the installment from
    ''' the worker's pending 51C balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then

                    'SALDOS A FAVOR DEL TRABAJADOR

                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                If mSALDOS IsNot Nothing Then
                    Dim s As CLS_SALDOS
                    For Each s In mSALDOS
                        If s.ClaveConcepto = "51C" Then
                            ' The installment is the discount while the balance covers it,
                            ' otherwise the whole balance. Saldo 1000 with Descuento 300 adds 300
                            ' and leaves 700. Saldo 200 with Descuento 300 adds 200 and leaves 0.
                            ' Totals accumulate over matching entries, but Saldo is overwritten,
                            ' so the last matching entry sets it.
                            Dim saldoNeto As Double = s.Saldo - s.Descuento
                            mCONCEPTOS("51C").Total += IIf(saldoNeto > 0, s.Descuento, s.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(saldoNeto > 0, saldoNeto, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------51--------------------------------------------------
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The first nonzero capture replaces the 51E total without checking Capturado. If
                ' all captures are zero, the existing total stays.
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


    '51B
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only Cap1 counts when 51B is captured, so a zero Cap1 yields a zero total.
                ' Exento and Gravado are zeroed on every call, captured or not.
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

    '51C
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Like the other single-concept routines, a captured 51C takes Cap1. Exento and
                ' Gravado are always cleared, so 51C never carries an exempt or taxed split.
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

    '51D
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' This runs independently of d_51D_AjusteAnualIspt. If that routine has already
                ' cleared 51D's flag, nothing is copied here and only Exento and Gravado are
                ' zeroed.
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


    '51E
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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

    '51G
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 51G.total =  (1A.total) *0.10
                Dim percep_honorarios = .Item("01A").Total
                ' The withholding is a flat 10% of 01A, with no capture check and no change to
                ' Exento or Gravado. For example, 10000 in honorariums gives 1000.
                Dim retencion_ISR_honorarios = percep_honorarios * 0.1

                mCONCEPTOS.Item("51G").Total = retencion_ISR_honorarios

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    '51H
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 51H takes Cap1. Uncaptured, its total is left as it was, and Exento
                ' and Gravado are always cleared.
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

    '51I
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The same capture rule applies to 51I: Cap1 is copied only when flagged, and the
                ' exempt and taxed parts are always zeroed.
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

    '51J
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' 51J.total =  (1A.total) *0.16
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    Dim percep_honorarios = .Item("01A").Total

                    ' MODIFICACION DEL DIA 6 DE FEBRERO 2023 (MULTIPLICAR POR -1 PARA QUE RETORNE LOS DATOS CORRECTOS CAPTURADOS EN EL PROGRMA DE ADMISION)
                    '12 - 9 - 2023

                    .Item("51J").Total = percep_honorarios * 0.16 * -1
                End If
                mCONCEPTOS.Item("51J").Exento = 0
                mCONCEPTOS.Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    '51F
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'MODIFICACION DEL 11_ABR_2023 
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' The retained amount is two thirds of 51J with its sign flipped, so 51J =
                    ' -1600 gives 1066.67. It reads 51J's current total, so the result depends on
                    ' d_51J_IVA_CAUSADO_HONORARIOS_ or a capture having set 51J first.
                    .Item("51F").Total = mCONCEPTOS.Item("51J").Total / 3 * 2 * -1
                End If
                mCONCEPTOS.Item("51F").Exento = 0
                mCONCEPTOS.Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
