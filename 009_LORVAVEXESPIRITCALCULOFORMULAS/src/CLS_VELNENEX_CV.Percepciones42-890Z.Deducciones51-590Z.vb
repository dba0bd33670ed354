' Payroll concept calculations that read and write entries of a concepts collection keyed by
' string codes, using each entry's Capturado flag and Cap1–Cap3 fields as manual overrides,
' month-to-date values from the mANUALES collection, and global parameters in gPARAMS02. Results
' are written back into the collections instead of being returned. Order matters: the concept 42
' routine fills "42", "54", "54A" and "EX42" before the 44 and 44A routines read "42"; concept 42
' and 45 add to "PSGR" and concept 50 adds to "PGR1", which the ISR routines then read to derive
' "IMP1", "CRED", "51" and "51A". The 44 routine assigns "EX44" while the 44A routine adds to it,
' so 44 must run first. Each routine catches its own exceptions and shows them in a message box,
' leaving any values already written in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO


#Region " INGRESOS"


    ''' <summary>
    ''' Sets concept 42 to a calculated or captured amount, splits it into an exempt part capped by
    ''' the remaining yearly limit, copies the amount to "54" and "54A", and adds the taxable
    ''' remainder to "PSGR".
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(	 _
                                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       )
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim PorcentajeEmpleado As Double
                        ' UMA_Diario is used when AplicaUma is "SI", otherwise SalarioMinimoDf;
                        ' the exempt base is chosen the same way by Exento_UMA.
                        Dim UMA As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Exento As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With a base of 100 this gives 100*30*10*0.13 = 3900, halved below to a
                        ' per-period cap of 1950.
                        Dim FONDO_MENSUAL As Double = UMA * 30 * 10 * 0.13
                        Dim FONDO_ANUAL As Double = Exento * 30 * 10 * 0.13
                        Dim FONDO_GRAVADO As Double
                        Dim FONDO_CALCULADO As Double

                        Dim DIAS_PERIODO As Double
                        FONDO_MENSUAL /= 2
                        ' The yearly limit is reduced by the EX42 exempt amount already
                        ' accumulated this month and floored at zero, e.g. 3900 - 1000 = 2900.
                        FONDO_ANUAL -= mANUALES("EX42").AcumuladoMensual

                        FONDO_ANUAL = IIf(FONDO_ANUAL <= 0, 0, FONDO_ANUAL)
                        DIAS_PERIODO = mPERIODO.Dias
                        ' The value taken from mPERIODO.Dias is replaced here; days used are only
                        ' the DVIG, DVAC and DPXP totals.
                        DIAS_PERIODO = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total

                        ' A captured amount is taken as is from Cap1 and is not limited by the
                        ' per-period cap; only its exempt share is limited.
                        If .Item("42").Capturado Then
                            .Item("42").Total = .Item("42").Cap1
                            FONDO_CALCULADO = .Item("42").Total
                            If FONDO_CALCULADO > FONDO_ANUAL Then
                                .Item("42").Exento = FONDO_ANUAL
                            Else
                                .Item("42").Exento = FONDO_CALCULADO
                            End If
                        Else
                            'FONDO DE AHORRO
                            If mTRABAJADOR.TipoTrabajador.Trim = ("SA") Or mTRABAJADOR.TipoTrabajador.Trim = ("SB") Then
                                ' Trimmed worker types "SA" and "SB" use FondoAhorroSp; any other
                                ' type uses FondoAhorroCp.
                                PorcentajeEmpleado = gPARAMS02.FondoAhorroSp
                            Else
                                PorcentajeEmpleado = gPARAMS02.FondoAhorroCp
                            End If


                            ' Example: daily salary 500 * 15 days * 0.13 = 975.
                            FONDO_CALCULADO = (mTRABAJADOR.SueldoDiario * DIAS_PERIODO * PorcentajeEmpleado)
                            Dim FONDO_05, FONDO_14 As Double

                            ' A zero or positive concept 05 total is included; a negative one adds
                            ' nothing.
                            If ((mCONCEPTOS("05").Total >= 0)) Then
                                FONDO_05 = (mCONCEPTOS("05").Total * PorcentajeEmpleado)

                            End If

                            ' Concept 14 contributes for any non-zero total, negative included.
                            If (mCONCEPTOS("14").Total <> 0) Then
                                FONDO_14 = (mCONCEPTOS("14").Total * PorcentajeEmpleado)
                            End If
                            FONDO_CALCULADO += FONDO_05
                            FONDO_CALCULADO += FONDO_14


                            ' Example: 975 + 200*0.13 = 1001, which stays below a cap of 1950.
                            If FONDO_CALCULADO > FONDO_MENSUAL Then
                                FONDO_CALCULADO = FONDO_MENSUAL
                            End If

                            ' Exempt is the lesser of the calculated amount and the remaining
                            ' yearly limit.
                            If FONDO_CALCULADO > FONDO_ANUAL Then
                                .Item("42").Exento = FONDO_ANUAL
                            Else
                                .Item("42").Exento = FONDO_CALCULADO
                            End If
                        End If
                        ' The same amount is written to 42, 54A and 54, overwriting earlier
                        ' totals.
                        .Item("42").Total = FONDO_CALCULADO
                        .Item("54A").Total = FONDO_CALCULADO
                        .Item("54").Total = FONDO_CALCULADO
                        .Item("EX42").Total = .Item("42").Exento
                        ' Example: 1001 calculated with 800 remaining exempt adds 201 to PSGR;
                        ' because this is an addition, running the routine twice in a pass adds
                        ' twice.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                    End With
                End With
            End With
        Catch ex As Exception
            ' Values already assigned before the exception are not rolled back.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Only mCONCEPTOS is read: concept 42A takes Cap1 when captured, otherwise keeps its current
    ''' total, and is then marked fully exempt with EX42A mirroring it.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               )
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS("EX42A").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 44 as a fully exempt amount and assigns, rather than adds to, EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                              )
        Try
            With mCONCEPTOS("44")
                ' A captured entry takes the first non-zero of Cap1, Cap2 and Cap3, or 0 when all
                ' three are zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' When the "54" balance lookup yields Nothing, Total and Exento keep whatever
                    ' they held before the addition below.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' Relies on concept 42 already holding this period's amount, so the concept 42
                    ' routine must run earlier.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' Assignment here resets EX44; the 44A routine later adds its own exempt
                    ' amount to it.
                    mCONCEPTOS("EX44").Total = .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 44 but for concept 44A with the "54A" balance, and it adds to EX44
    ''' instead of replacing it.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                 )
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    ' The period's concept 42 total is added here as well, not a separate 54A
                    ' amount.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#Region " DESCUENTOS "
    ''' <summary>
    ''' Computes the concept 45 amount and its exempt part, mirrors the exempt value into 49 and
    ''' EX49, and adds the taxable difference to PSGR.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                         ) As Object


        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DIAS_PERIODO, UMA, PINCD As Double
                        Dim VALOR_VALE As Double
                        Dim TOTAL_VALE As Double
                        Dim LIMITE_ISR_DIARIO As Double
                        Dim TOPE_SALARIOS_MINIMOS As Double
                        Dim TOPE_SM_EM_PESOS_MES, TOPE_SM_EM_PESOS_PERIODO, TOTAL_PERCEPCIONES As Double

                        Dim IncsDias As Integer = 0
                        Dim f As Date, ISR As Double
                        'Obtenemos los dias de faltas por partida.

                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            ' Counting starts at the worker's last movement date when it falls
                            ' inside the period, otherwise at the period's initial cut date.
                            f = mTRABAJADOR.FechaUltimoMov
                        Else
                            f = mPERIODO.FechaCorteInicial
                        End If

                        ' DataTable.Select filter matching the worker key (single quotes doubled),
                        ' fha194 between the start date and the final cut date formatted
                        ' dd/MM/yyyy, and tipo 'O'.
                        Dim SqlCad As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(f, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                        IncsDias = gdtFALTAS.Select(SqlCad).Length
                        ' The number of matching rows times the daily salary, e.g. 2 rows * 500 =
                        ' 1000; this amount feeds the percentage basis for non-"S" workers.
                        ISR = mTRABAJADOR.SueldoDiario * IncsDias

                        ' Unlike concept 42, these days also include DPEND and the counted rows.
                        DIAS_PERIODO = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total + IncsDias

                        With gPARAMS02
                            UMA = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim TopeSMPesos_Periodo As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Per-period cap, e.g. 100 * 15.2 = 1520, then passed through
                            ' Redondea.
                            TOPE_SM_EM_PESOS_PERIODO = UMA * 15.2
                            TOPE_SM_EM_PESOS_PERIODO = Redondea(TOPE_SM_EM_PESOS_PERIODO)
                            'Acumulado Mensual
                            TOPE_SM_EM_PESOS_MES = TopeSMPesos_Periodo * 30
                            TOPE_SM_EM_PESOS_MES -= mANUALES("EX49").AcumuladoMensual
                            TOPE_SM_EM_PESOS_MES = IIf(TOPE_SM_EM_PESOS_MES <= 0, 0, TOPE_SM_EM_PESOS_MES)
                            TOPE_SM_EM_PESOS_MES = Redondea(TOPE_SM_EM_PESOS_MES)
                        End With

                        'VALE
                        If .Item("45").Capturado Then
                            ' A captured amount is rounded and used for both the total and the
                            ' exempt value without applying either cap.
                            VALOR_VALE = mCONCEPTOS("45").Cap1
                            VALOR_VALE = Redondea(VALOR_VALE)
                            TOTAL_VALE = VALOR_VALE
                        Else
                            ' Worker types starting with "S" get a fixed ValesDespensaSc amount
                            ' per day.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PINCD = gPARAMS02.ValesDespensaSc
                                VALOR_VALE = PINCD * (DIAS_PERIODO)
                                VALOR_VALE = Redondea(VALOR_VALE)
                            Else

                                PINCD = gPARAMS02.ValesDespensaCp
                                ' Other types get a ValesDespensaCp percentage of concepts 01, 05
                                ' and 20 plus the amount derived from counted rows.
                                VALOR_VALE = (.Item("01").Total + .Item("05").Total + .Item("20").Total + ISR) * PINCD
                                VALOR_VALE = Redondea(VALOR_VALE)

                                ' For these workers the per-period cap is replaced, e.g. 165 / 15
                                ' period days * 12 days = 132.
                                TOPE_SM_EM_PESOS_PERIODO = 165 / mPERIODO.Dias * DIAS_PERIODO
                                TOPE_SM_EM_PESOS_PERIODO = Redondea(TOPE_SM_EM_PESOS_PERIODO)
                            End If

                            ' Example: 1700 is first capped to 1520; with 1500 left in the monthly
                            ' cap the exempt total becomes 1500.
                            If VALOR_VALE > TOPE_SM_EM_PESOS_PERIODO Then
                                VALOR_VALE = TOPE_SM_EM_PESOS_PERIODO
                            End If
                            If VALOR_VALE > TOPE_SM_EM_PESOS_MES Then
                                TOTAL_VALE = TOPE_SM_EM_PESOS_MES
                            Else
                                TOTAL_VALE = VALOR_VALE
                            End If
                        End If



                        ' Nothing is written when the amount is zero or negative, so concepts 45,
                        ' 49 and EX49 keep their earlier values.
                        If VALOR_VALE > 0 Then
                            mCONCEPTOS("45").Total = VALOR_VALE
                            mCONCEPTOS("45").Exento = TOTAL_VALE
                            mCONCEPTOS("49").Total = TOTAL_VALE
                            mCONCEPTOS("49").Exento = TOTAL_VALE
                            mCONCEPTOS("EX49").Total = TOTAL_VALE
                            ' In the example above, 1520 - 1500 adds 20 to PSGR.
                            mCONCEPTOS("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker key is included so the failing employee can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 46 only when Subsidio_Incap is non-zero; the result is not added to PGR1 or
    ''' PSGR here.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             )
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        ' Example: 500 * 0.4 * 3 = 600; Cap2 multiplies the full daily salary, and
                        ' Cap3 is used as an amount; with all three zero the total is left
                        ' unchanged.
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Setting 1 makes the whole amount taxable and setting 2 makes it exempt; any
                    ' other non-zero setting leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Concept 50 takes the first non-zero of Cap1, Cap2 and Cap3, keeping its current total when
    ''' all are zero, and is added in full to PGR1 as taxable; it must run before the ISR routines
    ''' that read PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                              )
        Try
            With mCONCEPTOS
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


    ''' <summary>
    ''' When captured, concept 890Z takes Cap1; otherwise its total is left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, concept 590Z takes Cap1; otherwise its total is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B to the extra tax implied by concepts 31, 31C and 04A when each is flagged with
    ''' Reglamento 86, using the rate at which tax grows when a monthly share of the amount is added
    ''' to the monthly salary.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Dim imssTope As New CLS_IMPUESTOS
        Dim imssPesos As New CLS_IMPUESTOS
        Dim Impuestos_bruto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim Impuestos31, dias_del_mes, Impuestos31C, ImpuestosPTU As Double

                Dim factor_31 As Double
                Dim factor_31C As Double
                Dim factor_PTU As Double

                Dim sbr, diferencia, ISR_isr_31 As Double
                Dim diferencia_imp_31, diferencia_imp_31C, diferencia_imp_PTU As Double
                Dim total_mes_31C As Double
                Dim total_31C As Double
                Dim total_PTU As Double
                Dim ISR As Double
                dias_del_mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Monthly salary base over the actual days of the period's starting month, e.g.
                ' 500 * 30 = 15000; the tax on this base is computed once as the reference.
                sbr = mTRABAJADOR.SueldoDiario * dias_del_mes

                ''''''''''''''''''''''''gravado'''''''''''''''''''''''
                imssTope.CalculoReglamento113SinSubsEmp_(sbr)
                If .Item("31").Reglamento = 86 Then

                    ' For concept 31 only the non-exempt part, Total minus EX31, is used.
                    factor_31 = .Item("31").Total - .Item("EX31").Total
                    ' Monthly share, e.g. 36500 / 365 * 30.4 = 3040; tax is then computed on 15000
                    ' + 3040.
                    ISR_isr_31 = factor_31 / 365 * 30.4
                    ISR = ISR_isr_31 + sbr
                    imssPesos.CalculoReglamento113SinSubsEmp_(ISR)

                    ' The same imssPesos object is reused for all three concepts; each calculation
                    ' overwrites ISPT before it is read.
                    diferencia_imp_31 = imssPesos.ISPT - imssTope.ISPT
                    If ISR_isr_31 <> 0 Then
                        ' Example: a tax difference of 600 over a share of 3040 is a rate of about
                        ' 0.1974, applied to the whole 36500 for about 7204.
                        diferencia = diferencia_imp_31 / ISR_isr_31
                        total_mes_31C = factor_31 * diferencia
                    Else
                        ' A zero share, from a zero amount, gives 0 and avoids dividing by zero.
                        total_mes_31C = 0
                    End If
                Else
                    total_mes_31C = 0
                End If


                If .Item("31C").Reglamento = 86 Then
                    ' Concept 31C uses its full total, with no exempt part subtracted.
                    factor_31C = .Item("31C").Total
                    ISR_isr_31 = factor_31C / 365 * 30.4
                    ISR = ISR_isr_31 + sbr
                    imssPesos.CalculoReglamento113SinSubsEmp_(ISR)

                    diferencia_imp_31C = imssPesos.ISPT - imssTope.ISPT
                    If ISR_isr_31 <> 0 Then
                        diferencia = diferencia_imp_31C / ISR_isr_31
                        total_31C = factor_31C * diferencia
                    Else
                        total_31C = 0
                    End If
                Else
                    total_31C = 0
                End If

                '''''''''''''''''''''''''''''''PTU REGLAMENTO 86'''''''''''''''''''''''''''
                If .Item("04A").Reglamento = 86 Then
                    ' Concept 04A is treated the same way as 31C.
                    factor_PTU = .Item("04A").Total
                    ISR_isr_31 = factor_PTU / 365 * 30.4
                    ISR = ISR_isr_31 + sbr
                    imssPesos.CalculoReglamento113SinSubsEmp_(ISR)

                    diferencia_imp_PTU = imssPesos.ISPT - imssTope.ISPT
                    If ISR_isr_31 <> 0 Then
                        diferencia = diferencia_imp_PTU / ISR_isr_31
                        total_PTU = factor_PTU * diferencia
                    Else
                        total_PTU = 0
                    End If
                Else
                    total_PTU = 0
                End If

                ' 51B is replaced by the sum of the three parts, not added to.
                .Item("51B").Total = total_mes_31C + total_PTU + total_31C
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' All the work is delegated to CalculaISRNominaSegunTabla; this wrapper only reports
    ''' exceptions.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      )
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
#Region "Calculos Mensuales de ISPt"

    ''' <summary>
    ''' Computes monthly tax IMP1 and subsidy CRED from the tax tables, splits the net into 51
    ''' (positive) or 51A (zero or negative), adjusts at month end and applies captured overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Period days include DPEND in addition to DVIG, DVAC and DPXP.
                    Dim DIAS_PERIODO As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total

                    Dim LIMITE_INFERIOR, CUOTA_FIJA, PORCIENTO_EXCEDENTE, execedente As Double
                    Dim SUBSIDIO As Double
                    Dim IMPUESTO1mes As Double

                    Dim gravado As Double

                    Dim GRAVADO_SPT As Double

                    gravado = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPXP").AcumuladoMensual

                    'Gravado con impuestos
                    If mPERIODO.IsMesInicio Then
                        If DIAS_PERIODO > 0 Then
                            ' In the first period of the month the period's taxable income is
                            ' scaled to a month, e.g. (6000 + 200) / 15 * 30.4166 ≈ 12572.2.
                            GRAVADO_SPT = ((.Item("PGR1").Total + .Item("PSGR").Total) / DIAS_PERIODO) * 30.4166
                        Else
                            ' With no days the base is zero rather than a division by zero.
                            GRAVADO_SPT = 0
                        End If
                    Else
                        ' Later periods use month-to-date taxable income: current PGR1 and PSGR
                        ' plus their monthly accumulations.
                        GRAVADO_SPT = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES("PSGR").AcumuladoMensual

                    End If


                    '---------------------CAMBIO 07/08/2018----------------------'
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' A captured PGR1 replaces the total and the base is rebuilt from PGR1
                        ' alone, scaled by days whatever the period position, so PSGR and
                        ' accumulations are ignored.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        GRAVADO_SPT = IIf(DIAS_PERIODO > 0, (.Item("PGR1").Total / DIAS_PERIODO) * 30.4166, 0)
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        GRAVADO_SPT = IIf(DIAS_PERIODO > 0, (.Item("PGR1").Total / DIAS_PERIODO) * 30.4166, 0)
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        GRAVADO_SPT = IIf(DIAS_PERIODO > 0, (.Item("PGR1").Total / DIAS_PERIODO) * 30.4166, 0)
                    End If

                    'CARGA CUOTA FIJA 
                    Dim imssTope As CLS_TABLAS_IMPUESTOS
                    Dim imssPesos As CLS_TABLAS_IMPUESTOS
                    Dim imssRango As CLS_TABLAS_IMPUESTOS


                    ' Table 113 supplies the tax bracket and table 115 the subsidy amount, both
                    ' selected by the monthly base.
                    imssTope = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADO_SPT)
                    imssPesos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADO_SPT)
                    imssRango = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADO_SPT)

                    'IMPUESTO ISPT
                    LIMITE_INFERIOR = imssTope.LimiteInferior
                    CUOTA_FIJA = imssTope.CuotaFija
                    PORCIENTO_EXCEDENTE = imssTope.Excedente / 100
                    ' Example: base 12572.2, lower limit 10000, rate 20, fixed fee 1000 gives
                    ' 514.44 + 1000 = 1514.44.
                    execedente = (GRAVADO_SPT - LIMITE_INFERIOR) * PORCIENTO_EXCEDENTE
                    IMPUESTO1mes = execedente + CUOTA_FIJA

                    If mPERIODO.IsMesInicio Then
                        ' First period: the monthly tax is prorated back, e.g. 1514.44 / 30.4166 *
                        ' 15 ≈ 746.85; later periods subtract the IMP1 already accumulated this
                        ' month, which can give a negative result.
                        .Item("IMP1").Total = (IMPUESTO1mes / 30.4166) * DIAS_PERIODO
                    Else
                        .Item("IMP1").Total = IMPUESTO1mes - mANUALES("IMP1").AcumuladoMensual
                    End If

                    'CARGA SUBSIDIO
                    SUBSIDIO = imssRango.CuotaFija
                    If mPERIODO.IsMesInicio Then
                        ' The subsidy is prorated or reduced by its monthly accumulation in the
                        ' same way as the tax.
                        .Item("CRED").Total = (SUBSIDIO / 30.4166) * DIAS_PERIODO

                    Else
                        .Item("CRED").Total = SUBSIDIO - mANUALES("CRED").AcumuladoMensual

                    End If


                    ' Captured CRED values are applied after the calculation and so replace it.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    'GUARDAR EL CREDITO PARA SALDO FINAL
                    Dim ISR_subsidiado_TOTAL As Double


                    ' A positive net goes to 51 with 51A at zero; otherwise 51 is zero and 51A
                    ' holds the zero or negative net.
                    ISR_subsidiado_TOTAL = .Item("IMP1").Total - .Item("CRED").Total

                    If ISR_subsidiado_TOTAL > 0 Then
                        .Item("51").Total = ISR_subsidiado_TOTAL
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ISR_subsidiado_TOTAL
                    End If

                    ' Month-end adjustment runs only in the last period of the month and only when
                    ' PERC is positive.
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        'DESCUENTA AL FINAL LA DIFERENCIAS DE FALTAS
                        Dim DIAS_DEL_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim FALTAS_POR_SUSPENSION As Double = 0
                        ' Current DVIG, SEPD, DPEND and DVAC days minus DAUS and the absolute
                        ' DINCAP, plus the same from the monthly accumulations, e.g. (15 - 1) + 15
                        ' = 29.
                        FALTAS_POR_SUSPENSION += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        FALTAS_POR_SUSPENSION -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        FALTAS_POR_SUSPENSION += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                        FALTAS_POR_SUSPENSION -= (mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual))
                        If mTRABAJADOR.Aplica_Dev_ISR Then
                            If .Item("IMP1").Total < 0 Then
                                ' A negative IMP1 becomes a positive amount in 800 and 51 is
                                ' cleared.
                                .Item("800").Total = 0 - .Item("IMP1").Total
                                .Item("51").Total = 0
                                ' Example: CRED 400 / 31 days * 29 gives 51A ≈ -374.19.
                                .Item("51A").Total = ((.Item("CRED").Total / DIAS_DEL_MES * FALTAS_POR_SUSPENSION) * -1)
                                If .Item("PERC").Total <= 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0
                                End If

                            End If
                        Else
                            ' Without Aplica_Dev_ISR, a negative IMP1 clears IMP1, CRED, 51 and
                            ' 51A.
                            If .Item("IMP1").Total < 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If
                        End If 'Apica ISR


                    End If 'IsMesFin

                    ' A captured 51 takes the first non-zero of Cap1, Cap2, Cap3; when all are
                    ' zero the last branch sets it to 0, overriding any calculated value.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        ElseIf .Item("51").Cap1 = 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        End If
                    End If
                    ' 51A follows the same capture rule independently, so both 51 and 51A can end
                    ' up non-zero when both are captured.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        ElseIf .Item("51A").Cap1 = 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            ' The worker key is included so the failing employee can be identified.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's tax by assuming the current taxable income repeats in each remaining
    ''' period, then spreads the pending tax and subsidy evenly over those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim LIMITE_INFERIOR, CUOTA_FIJA, PORCIENTO_EXCEDENTE, execedente As Double
                    Dim SUBSIDIO As Double
                    Dim IMPUESTO1mes As Double

                    Dim GRAVADO_SPT As Double

                    ' Remaining periods including the current one, e.g. 4 - 2 + 1 = 3, with a
                    ' floor of 1.
                    Dim SecRes As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                    If SecRes <= 0 Then SecRes = 1

                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ' A captured PGR1 is used directly as the monthly base, without projection
                        ' or accumulation.
                        GRAVADO_SPT = .Item("PGR1").Total
                    Else
                        ' Example: 3000 * 3 + 3000 already accumulated = 12000.
                        GRAVADO_SPT = (.Item("PGR1").Total * SecRes) + mANUALES("PGR1").AcumuladoMensual
                    End If

                    ' With zero or negative taxable income, IMP1, CRED and SUBS are set to zero
                    ' and no table lookup is done.
                    If .Item("PGR1").Total > 0 Then

                        'CARGA CUOTA FIJA 
                        Dim imssTope As CLS_TABLAS_IMPUESTOS
                        Dim imssPesos As CLS_TABLAS_IMPUESTOS
                        Dim imssRango As CLS_TABLAS_IMPUESTOS


                        imssTope = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADO_SPT)
                        imssPesos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADO_SPT)
                        imssRango = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADO_SPT)

                        'IMPUESTO ISPT

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            LIMITE_INFERIOR = imssTope.LimiteInferior
                            CUOTA_FIJA = imssTope.CuotaFija
                            PORCIENTO_EXCEDENTE = imssTope.Excedente / 100
                            execedente = (GRAVADO_SPT - LIMITE_INFERIOR) * PORCIENTO_EXCEDENTE
                            IMPUESTO1mes = execedente + CUOTA_FIJA

                            ' Monthly tax minus the IMP1 already accumulated this month.
                            .Item("IMP1").Total = IMPUESTO1mes - mANUALES("IMP1").AcumuladoMensual
                        End If
                        'CARGA SUBSIDIO

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            SUBSIDIO = imssRango.CuotaFija
                            .Item("CRED").Total = SUBSIDIO - mANUALES("CRED").AcumuladoMensual
                        End If

                        ' Both values are divided by the remaining periods, captured ones
                        ' included, e.g. (1500 - 400) / 3 ≈ 366.67.
                        .Item("IMP1").Total = .Item("IMP1").Total / SecRes
                        .Item("CRED").Total = .Item("CRED").Total / SecRes
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    'GUARDAR EL CREDITO PARA SALDO FINAL
                    Dim ISR_subsidiado_TOTAL As Double
                    ISR_subsidiado_TOTAL = .Item("IMP1").Total - .Item("CRED").Total

                    ' When IMP1 equals CRED, both 51 and 51A end at 0.
                    If ISR_subsidiado_TOTAL > 0 Then
                        .Item("51").Total = ISR_subsidiado_TOTAL
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ISR_subsidiado_TOTAL
                    End If
                    ' A captured 51 zeroes 51A; because the 51A check runs afterwards, a captured
                    ' 51A wins when both are captured and sets 51 to zero.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If
                    If .Item("51A").Capturado Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region
End Class
