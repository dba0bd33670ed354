' These routines compute the withholding-tax concept totals for one worker in one payroll period.
' Each one writes its results into the Total of entries in the concept collection, looked up by
' string keys; the methods with R in their names repeat the same logic on keys ending in R. The
' projection routines first build a monthly amount. They take the bracket rows for that amount
' from CLS_TABLAS_IMPUESTOS, apply lower limit, percentage and fixed fee, subtract month-to-date
' amounts read from the AcumuladoMensual values of mANUALES, and file the net by sign under "51"
' or "51A". Captured Cap values can override each step. The routines only read the totals they
' depend on, such as PGR1, DVIG and PGR3, so those must be filled in before the call.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the R-suffixed tax over the rest of the month. The period's PGR1R total is scaled
    ''' by the sequences still left and added to what has already accumulated. Tax and credit are
    ''' computed on that monthly figure, and the remainder is split evenly across the sequences
    ''' left. Like every routine here, it hands its results back only by changing Total values in
    ''' mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim rpta

        Dim trab As CLS_TRABAJADORc
        Dim conc As CLS_COLLECTION_CONCEPTOS
        Dim prd As CLS_PERIODO
        Dim neuASIGNADO As Double
        Dim neuNETO As Double
        Dim neuLim_Inferior As Double
        Dim neuCuota_Fija As Double
        Dim neuporc_Exed_Lim_Infer As Double
        Dim netoGravable As Double
        Dim impuesto As Double
        Dim dblSueldoMensual As Double
        Dim manual As CLS_COLLECTION_CONCEPTOS
        Dim limDeterminado As CLS_TABLAS_IMPUESTOS
        Dim subsidio113 As CLS_TABLAS_IMPUESTOS
        Dim credito As CLS_TABLAS_IMPUESTOS
        Dim neuSECUENCIAAUX As Integer

        trab = mTRABAJADOR
        conc = mCONCEPTOS
        prd = mPERIODO
        manual = mANUALES

        Try

            ' Counts the sequences still left in the month, including the current one. For
            ' example, SecuenciasMes 4 and SecuenciaActual 2 give 3. The value is clamped to at
            ' least 1 because it later serves as a divisor, and it could otherwise be zero or
            ' negative when the current sequence runs past the month's count.
            neuSECUENCIAAUX = prd.SecuenciasMes - prd.SecuenciaActual + 1

            If neuSECUENCIAAUX <= 0 Then
                neuSECUENCIAAUX = 1
            End If

            ' A captured Cap1 counts as the whole monthly base and also overwrites the period
            ' total. Otherwise the period amount is projected: a total of 1000 with 3 sequences
            ' left and 2000 already accumulated gives 5000.
            If conc("PGR1R").Capturado Then '18/10/2023 era PGR1
                conc("PGR1R").Total = conc("PGR1R").Cap1 '18/10/2023 era PGR1
                dblSueldoMensual = conc("PGR1R").Total '18/10/2023 era PGR1
            Else
                dblSueldoMensual = conc("PGR1R").Total * neuSECUENCIAAUX + manual("PGR1R").AcumuladoMensual '18/10/2023 era PGR1
            End If

            ' The test uses the period total, not the projected monthly figure. A period with no
            ' positive PGR1R zeroes tax, credit and SUBSR whatever has accumulated.
            If conc("PGR1R").Total > 0 Then '18/10/2023 era PGR1
                ' Each lookup returns a bracket row for the monthly figure. Only limDeterminado
                ' (limit, fixed fee, percentage) and the CuotaFija of credito feed the results
                ' below.
                limDeterminado = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblSueldoMensual)
                subsidio113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblSueldoMensual)
                credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblSueldoMensual)

                If conc("IMP1R").Capturado Then '18/10/2023 era IMP1
                    conc("IMP1R").Total = conc("IMP1R").Cap1 '18/10/2023 era IMP1
                Else

                    neuLim_Inferior = limDeterminado.LimiteInferior
                    neuCuota_Fija = limDeterminado.CuotaFija
                    ' Excedente is held as a percentage, so it is divided by 100. For example, a
                    ' monthly 5000 over a limit of 4000 at 10% with a fixed fee of 200 gives 300.
                    neuporc_Exed_Lim_Infer = limDeterminado.Excedente / 100

                    'Ingreso gravado
                    netoGravable = (dblSueldoMensual - neuLim_Inferior) * neuporc_Exed_Lim_Infer + neuCuota_Fija

                    conc("IMP1R").Total = netoGravable - manual("IMP1R").AcumuladoMensual '18/10/2023 era IMP1
                End If

                If conc("CREDR").Capturado Then '18/10/2023 era CRED
                    conc("CREDR").Total = conc("CREDR").Cap1 '18/10/2023 era CRED
                Else

                    ' The credit is the fixed fee of the credit row, less the credit already
                    ' applied this month.
                    impuesto = credito.CuotaFija '18/10/2023 era CRED
                    conc("CREDR").Total = impuesto - manual("CREDR").AcumuladoMensual '18/10/2023 era CRED
                End If

                ' The division runs after the captured branches too, so a captured Cap1 is also
                ' split. For example, 300 owed with 3 sequences left gives 100 for this period.
                conc("IMP1R").Total = conc("IMP1R").Total / neuSECUENCIAAUX '18/10/2023 era IMP1
                conc("CREDR").Total = conc("CREDR").Total / neuSECUENCIAAUX '18/10/2023 era CRED
            Else

                conc("IMP1R").Total = 0 '18/10/2023 era IMP1
                conc("CREDR").Total = 0 '18/10/2023 era CRED
                conc("SUBSR").Total = 0 '18/10/2023 era SUBS
            End If


            ' A positive net goes to 51R and a negative one to 51AR, stored as a negative number.
            ' A net of exactly zero leaves both totals as they were before the call.
            neuNETO = conc("IMP1R").Total - conc("CREDR").Total '18/10/2023 era IMP1 y CRED

            If neuNETO > 0 Then
                conc("51R").Total = neuNETO '18/10/2023 era 51
                conc("51AR").Total = 0 '18/10/2023 era 51A
            ElseIf neuNETO < 0 Then
                conc("51R").Total = 0 '18/10/2023 era 51
                conc("51AR").Total = neuNETO '18/10/2023 era 51A
            End If

            'Cuando el concepto es capturado
            If conc("51R").Capturado Then '18/10/2023 era 51
                ' The first nonzero of Cap1, Cap2 and Cap3 wins. If all three are zero, the
                ' computed 51R total stays, but 51AR is still cleared.
                If conc("51R").Cap1 <> 0 Then '18/10/2023 era 51
                    conc("51R").Total = conc("51R").Cap1 '18/10/2023 era 51
                ElseIf conc("51R").Cap2 <> 0 Then '18/10/2023 era 51
                    conc("51R").Total = conc("51R").Cap2 '18/10/2023 era 51
                ElseIf conc("51R").Cap3 <> 0 Then '18/10/2023 era 51
                    conc("51R").Total = conc("51R").Cap3 '18/10/2023 era 51
                End If
                conc("51AR").Total = 0 '18/10/2023 era 51A
            End If

            ' This block runs after the 51R block. If both concepts are captured, the 51AR capture
            ' prevails and 51R ends at zero.
            If conc("51AR").Capturado Then '18/10/2023 era 51AR
                If conc("51AR").Cap1 <> 0 Then '18/10/2023 era 51A
                    conc("51AR").Total = conc("51AR").Cap1 '18/10/2023 era 51A
                ElseIf conc("51AR").Cap2 <> 0 Then '18/10/2023 era 51A
                    conc("51AR").Total = conc("51AR").Cap2 '18/10/2023 era 51A
                ElseIf conc("51AR").Cap3 <> 0 Then '18/10/2023 era 51A
                    conc("51AR").Total = conc("51AR").Cap3 '18/10/2023 era 51A
                End If
                conc("51R").Total = 0 '18/10/2023 era 51
            End If

        Catch ex As Exception
            ' Errors are shown with the worker's key instead of being rethrown. Totals assigned
            ' before the failure stay in the collection.
            MessageBox.Show("d_51_R_ISPT_Proyecta (" & trab.Clave.Trim & "): " & ex.Message)
        End Try

        Return rpta

    End Function

    ''' <summary>
    ''' Projects monthly income from daily salary and the days still to come, then computes monthly
    ''' tax and credit. It charges this period a share of the remainder in proportion to its days. A
    ''' negative net (a subsidy) is held back until the month-end period and then scaled by days
    ''' worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim rpta

        Try
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim prd As CLS_PERIODO = mPERIODO
            Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim neuASIGNADO As Double
            Dim neuNETO As Double
            Dim neuLim_Inferior As Double
            Dim neuCuota_Fija As Double
            Dim neuporc_Exed_Lim_Infer As Double
            Dim netoGravable As Double
            Dim dblBase As Double
            Dim dblCredito As Double
            Dim dblSueldoMensual As Double
            Dim impuesto As Double
            Dim dblBase2 As Double
            Dim dblTotal As Double
            Dim limDeterminado As CLS_TABLAS_IMPUESTOS
            Dim subsidio113 As CLS_TABLAS_IMPUESTOS
            Dim credito As CLS_TABLAS_IMPUESTOS
            Dim neuSECUENCIAAUX As Double
            Dim DiasParaProyectarMes As Integer

            ' This is the same clamp as in d_51_R_ISPT_Proyecta, held here as a Double, so
            ' dblTotal below is never built from a count of zero or less.
            neuSECUENCIAAUX = prd.SecuenciasMes - prd.SecuenciaActual + 1
            If neuSECUENCIAAUX <= 0.0 Then
                neuSECUENCIAAUX = 1.0
            End If

            '20220525 Se mueve el cálculo de los días que le faltan al periodo actual para finalizar
            Dim neuCOEFDIASSEM As Integer
            '20211026 Si es semanal se multiplica por 7
            '20220525 Periodos quincenales por 15
            neuCOEFDIASSEM = IIf(prd.Categoria = "SEMANAL", 7, 15)

            '20211001 Se realiza nuevamente el cálculo para proyectar días
            dblBase = IIf(prd.IsMesFin, 0, neuSECUENCIAAUX * neuCOEFDIASSEM)

            ' Subtracting one period's days leaves only the days after the current period. For
            ' example, weekly with 3 sequences left gives 21 - 7 = 14. At month end the base is 0,
            ' so nothing is projected. Any category other than SEMANAL uses 15 days per period.
            If dblBase > 0 Then
                dblBase = dblBase - neuCOEFDIASSEM
            End If

            ' Days from the current period to month end, for example 21. The value is zero at
            ' month end, but it only serves as a divisor in the branches where IsMesFin is false.
            dblTotal = IIf(prd.IsMesFin, 0, neuSECUENCIAAUX * neuCOEFDIASSEM)

            DiasParaProyectarMes = prd.SecuenciasMes * neuCOEFDIASSEM

            '20220525 Se suman incidencias
            Dim dblDiasActuales As Double
            ' An Integer under Option Strict Off, so the Double sum assigned to it is rounded by
            ' Visual Basic's implicit conversion.
            Dim neuDIFDIAS As Integer

            'Realizar el total para el numero de dias
            dblDiasActuales = conc("DVIG").Total + conc("SEPD").Total + conc("DVAC").Total
            ' neuDIFDIAS already includes dblDiasActuales. With non-negative day counts, the later
            ' checks (neuDIFDIAS + dblDiasActuales) = 0 hold only when the current and accumulated
            ' DVIG, SEPD and DVAC days are all zero.
            neuDIFDIAS = dblDiasActuales + manual("DVIG").AcumuladoMensual + manual("SEPD").AcumuladoMensual + manual("DVAC").AcumuladoMensual

            ' Without a capture, the monthly figure is the period total plus month-to-date plus
            ' daily salary times the days still to come. For example, 1400 + 2800 + 200 × 14 =
            ' 7000.
            If conc("PGR1").Capturado Then
                conc("PGR1").Total = conc("PGR1").Cap1
                dblSueldoMensual = conc("PGR1").Total
            Else
                dblSueldoMensual = conc("PGR1").Total + manual("PGR1").AcumuladoMensual + trab.SueldoDiario * (dblBase)
            End If

            If conc("PGR1").Total > 0 Then
                limDeterminado = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblSueldoMensual)
                subsidio113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblSueldoMensual)
                credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblSueldoMensual)

                'Nuevo código para el impuesto
                If conc("IMP1").Capturado Then
                    conc("IMP1").Total = conc("IMP1").Cap1
                Else

                    neuLim_Inferior = limDeterminado.LimiteInferior
                    neuCuota_Fija = limDeterminado.CuotaFija
                    neuporc_Exed_Lim_Infer = limDeterminado.Excedente / 100

                    'Ingreso gravado
                    netoGravable = (dblSueldoMensual - neuLim_Inferior) * neuporc_Exed_Lim_Infer + neuCuota_Fija

                    ' For weekly periods, month end charges the full monthly tax less what has
                    ' accumulated. Otherwise the remainder is prorated by days: monthly tax 600,
                    ' accumulated 200, dblTotal 21 and 7 current days give 400 / 21 × 7 ≈ 133.33.
                    ' A category that is neither SEMANAL nor QUINCENAL leaves IMP1 unchanged.
                    If prd.Categoria = "SEMANAL" Then

                        If prd.IsMesFin Then
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1").Total = 0.00
                            Else
                                conc("IMP1").Total = netoGravable - manual("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1").Total = 0.00
                            Else
                                conc("IMP1").Total = ((netoGravable - manual("IMP1").AcumuladoMensual) / dblTotal) * dblDiasActuales
                            End If
                        End If
                    End If

                    ' For fortnightly periods, the non-month-end branch prorates the full monthly
                    ' tax without subtracting what has accumulated. For example, 600 / 30 × 15 =
                    ' 300 with two fortnights left.
                    If prd.Categoria = "QUINCENAL" Then
                        If prd.IsMesFin Then
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1").Total = 0.00
                            Else
                                conc("IMP1").Total = netoGravable - manual("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1").Total = 0.00
                            Else
                                conc("IMP1").Total = (netoGravable / dblTotal) * dblDiasActuales
                            End If
                        End If
                    End If

                End If

                If conc("CRED").Capturado Then
                    conc("CRED").Total = conc("CRED").Cap1
                Else

                    ' Crédito al Salario Hasta Diciembre 2007 Credito'
                    impuesto = credito.CuotaFija

                    ' A positive credit fee follows the same pattern as the tax. The fortnightly
                    ' non-month-end branch again prorates the fee without subtracting what has
                    ' accumulated.
                    If impuesto > 0 Then
                        'Acomodo para semanal
                        If prd.Categoria = "SEMANAL" Then
                            If prd.IsMesFin Then
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CRED").Total = 0.00
                                Else
                                    conc("CRED").Total = impuesto - manual("CRED").AcumuladoMensual
                                End If
                            Else
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CRED").Total = 0.00
                                Else
                                    conc("CRED").Total = ((impuesto - manual("CRED").AcumuladoMensual) / dblTotal) * dblDiasActuales
                                End If
                            End If
                        End If
                        If prd.Categoria = "QUINCENAL" Then
                            If prd.IsMesFin Then
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CRED").Total = 0.00
                                Else
                                    conc("CRED").Total = impuesto - manual("CRED").AcumuladoMensual
                                End If
                            Else
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CRED").Total = 0.00
                                Else
                                    conc("CRED").Total = (impuesto / dblTotal) * dblDiasActuales
                                End If
                            End If
                        End If
                    Else
                        ' When the credit row has no positive fee, credit already applied this
                        ' month is reversed. For example, 50 accumulated gives -50, which makes
                        ' the net below larger.
                        conc("CRED").Total = 0.00
                        If manual("CRED").AcumuladoMensual > 0 Then
                            conc("CRED").Total = manual("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else

                ' With no positive period income, tax and credit are zeroed, but accumulated
                ' amounts are not reversed.
                conc("IMP1").Total = 0
                conc("CRED").Total = 0
            End If

            '=== Cálculo del Neto
            neuNETO = conc("IMP1").Total - conc("CRED").Total

            If neuNETO > 0 Then
                conc("51").Total = neuNETO
                conc("51A").Total = 0
            ElseIf neuNETO < 0 Then
                conc("51").Total = 0
                conc("51A").Total = neuNETO
            End If

            '20211001 Para subsidio mensual
            If prd.IsMesFin = False And conc("51A").Total <> 0 Then
                ' Before month end, any nonzero 51A is withheld. Setting CRED equal to IMP1 keeps
                ' IMP1 - CRED at zero, matching the cleared 51 and 51A.
                conc("51").Total = 0
                conc("51A").Total = 0
                conc("CRED").Total = conc("IMP1").Total
            End If

            '20211001 Para subsidio mensual
            If prd.IsMesFin = True And conc("51A").Total < 0 Then
                ' At month end a negative 51A is scaled to the days counted. For example, -280 /
                ' 28 × 21 = -210. The days counted are accumulated DVIG and SEPD plus the current
                ' days; accumulated DVAC is not included.
                conc("51A").Total = (conc("51A").Total / DiasParaProyectarMes) * (manual("DVIG").AcumuladoMensual + manual("SEPD").AcumuladoMensual + dblDiasActuales)
            End If

            'Cuando el concepto es capturado
            If conc("51").Capturado Then
                ' A capture takes the first nonzero Cap value and clears 51A. The 51A capture
                ' block runs afterwards, so it prevails when both concepts are captured.
                If conc("51").Cap1 <> 0 Then
                    conc("51").Total = conc("51").Cap1
                ElseIf conc("51").Cap2 <> 0 Then
                    conc("51").Total = conc("51").Cap2
                ElseIf conc("51").Cap3 <> 0 Then
                    conc("51").Total = conc("51").Cap3
                End If
                conc("51A").Total = 0
            End If

            If conc("51A").Capturado Then
                If conc("51A").Cap1 <> 0 Then
                    conc("51A").Total = conc("51A").Cap1
                ElseIf conc("51A").Cap2 <> 0 Then
                    conc("51A").Total = conc("51A").Cap2
                ElseIf conc("51A").Cap3 <> 0 Then
                    conc("51A").Total = conc("51A").Cap3
                End If
                conc("51").Total = 0
            End If

        Catch ex As Exception
            ' Unlike the R variant, this message carries no worker key.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try

        Return rpta

    End Function

    ''' <summary>
    ''' Applies the same day-based projection and month-end subsidy rule as
    ''' d_51_ISPT_ProyectaSUBSMen to the R-suffixed keys (PGR1R, IMP1R, CREDR, DVIGR, SEPDR, DVACR,
    ''' 51R, 51AR).
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim rpta

        Try
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim prd As CLS_PERIODO = mPERIODO
            Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim neuASIGNADO As Double
            Dim neuNETO As Double
            Dim neuLim_Inferior As Double
            Dim neuCuota_Fija As Double
            Dim neuporc_Exed_Lim_Infer As Double
            Dim netoGravable As Double
            Dim dblBase As Double
            Dim dblCredito As Double
            Dim dblSueldoMensual As Double
            Dim impuesto As Double
            Dim dblBase2 As Double
            Dim dblTotal As Double
            Dim limDeterminado As CLS_TABLAS_IMPUESTOS
            Dim subsidio113 As CLS_TABLAS_IMPUESTOS
            Dim credito As CLS_TABLAS_IMPUESTOS
            Dim neuSECUENCIAAUX As Double
            Dim DiasParaProyectarMes As Integer

            ' The sequences left are clamped to at least 1, as in the non-R method.
            neuSECUENCIAAUX = prd.SecuenciasMes - prd.SecuenciaActual + 1
            If neuSECUENCIAAUX <= 0.0 Then
                neuSECUENCIAAUX = 1.0
            End If

            '20220525 Se mueve el cálculo de los días que le faltan al periodo actual para finalizar
            Dim neuCOEFDIASSEM As Integer
            '20211026 Si es semanal se multiplica por 7
            '20220525 Periodos quincenales por 15
            neuCOEFDIASSEM = IIf(prd.Categoria = "SEMANAL", 7, 15)

            '20211001 Se realiza nuevamente el cálculo para proyectar días
            dblBase = IIf(prd.IsMesFin, 0, neuSECUENCIAAUX * neuCOEFDIASSEM)

            ' Days after the current period, for example 14 for weekly with 3 sequences left; 0 at
            ' month end.
            If dblBase > 0 Then
                dblBase = dblBase - neuCOEFDIASSEM
            End If

            ' Divisor for non-month-end proration; it is zero only at month end, where it is not
            ' used.
            dblTotal = IIf(prd.IsMesFin, 0, neuSECUENCIAAUX * neuCOEFDIASSEM)

            '20220524 Periodos quincenales por 15
            DiasParaProyectarMes = prd.SecuenciasMes * neuCOEFDIASSEM


            '20220525 Se suman incidencias
            Dim dblDiasActuales As Double
            Dim neuDIFDIAS As Integer

            'Realizar el total para el numero de dias
            dblDiasActuales = conc("DVIGR").Total + conc("SEPDR").Total + conc("DVACR").Total
            ' Same day totals as the non-R method, built from the R day concepts.
            neuDIFDIAS = dblDiasActuales + manual("DVIGR").AcumuladoMensual + manual("SEPDR").AcumuladoMensual + manual("DVACR").AcumuladoMensual

            If conc("PGR1R").Capturado Then
                conc("PGR1R").Total = conc("PGR1R").Cap1
                dblSueldoMensual = conc("PGR1R").Total
            Else
                ' Projected monthly income from period total, month-to-date and daily salary times
                ' the days still to come.
                dblSueldoMensual = conc("PGR1R").Total + manual("PGR1R").AcumuladoMensual + trab.SueldoDiario * (dblBase)
            End If

            If conc("PGR1R").Total > 0 Then
                limDeterminado = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblSueldoMensual)
                subsidio113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblSueldoMensual)
                credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblSueldoMensual)

                '20210614 Nuevo código para el impuesto
                If conc("IMP1R").Capturado Then
                    conc("IMP1R").Total = conc("IMP1R").Cap1
                Else

                    neuLim_Inferior = limDeterminado.LimiteInferior
                    neuCuota_Fija = limDeterminado.CuotaFija
                    neuporc_Exed_Lim_Infer = limDeterminado.Excedente / 100

                    'Ingreso gravado
                    netoGravable = (dblSueldoMensual - neuLim_Inferior) * neuporc_Exed_Lim_Infer + neuCuota_Fija

                    ' Weekly proration subtracts month-to-date IMP1R before dividing by dblTotal.
                    ' The fortnightly branch below divides the full monthly tax.
                    If prd.Categoria = "SEMANAL" Then

                        If prd.IsMesFin Then
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1R").Total = 0.00
                            Else
                                conc("IMP1R").Total = netoGravable - manual("IMP1R").AcumuladoMensual
                            End If
                        Else
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1R").Total = 0.00
                            Else
                                conc("IMP1R").Total = ((netoGravable - manual("IMP1R").AcumuladoMensual) / dblTotal) * dblDiasActuales
                            End If

                        End If
                    End If

                    If prd.Categoria = "QUINCENAL" Then
                        If prd.IsMesFin Then
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1R").Total = 0.00
                            Else
                                conc("IMP1R").Total = netoGravable - manual("IMP1R").AcumuladoMensual
                            End If

                        Else
                            If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                conc("IMP1R").Total = 0.00
                            Else
                                conc("IMP1R").Total = ((netoGravable) / dblTotal) * dblDiasActuales
                            End If
                        End If
                    End If

                End If

                If conc("CREDR").Capturado Then
                    conc("CREDR").Total = conc("CREDR").Cap1
                Else

                    ' Crédito al Salario Hasta Diciembre 2007 Credito'
                    impuesto = credito.CuotaFija
                    ' A positive credit fee is charged in full at month end or prorated by days
                    ' otherwise. A zero fee reverses any positive accumulated CREDR as a negative
                    ' total.
                    If impuesto > 0 Then
                        'Acomodo para semanal
                        If prd.Categoria = "SEMANAL" Then
                            If prd.IsMesFin Then
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CREDR").Total = 0.00
                                Else
                                    conc("CREDR").Total = impuesto - manual("CREDR").AcumuladoMensual
                                End If
                            Else
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CREDR").Total = 0.00
                                Else
                                    conc("CREDR").Total = ((impuesto - manual("CREDR").AcumuladoMensual) / dblTotal) * dblDiasActuales
                                End If
                            End If
                        End If
                        If prd.Categoria = "QUINCENAL" Then
                            If prd.IsMesFin Then
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CREDR").Total = 0.00
                                Else
                                    conc("CREDR").Total = impuesto - manual("CREDR").AcumuladoMensual
                                End If
                            Else
                                If (neuDIFDIAS + dblDiasActuales) = 0 Then
                                    conc("CREDR").Total = 0.00
                                Else
                                    conc("CREDR").Total = (impuesto / dblTotal) * dblDiasActuales
                                End If
                            End If
                        End If
                    Else
                        conc("CREDR").Total = 0.00
                        If manual("CREDR").AcumuladoMensual > 0 Then
                            conc("CREDR").Total = manual("CREDR").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                conc("IMP1R").Total = 0
                conc("CREDR").Total = 0
            End If

            ' A net of exactly zero leaves 51R and 51AR as they were.
            neuNETO = conc("IMP1R").Total - conc("CREDR").Total

            If neuNETO > 0 Then
                conc("51R").Total = neuNETO
                conc("51AR").Total = 0
            ElseIf neuNETO < 0 Then
                conc("51R").Total = 0
                conc("51AR").Total = neuNETO
            End If


            '20211026 Para subsidio mensual
            If prd.IsMesFin = False And conc("51AR").Total <> 0 Then
                ' Before month end a nonzero 51AR is cleared, and CREDR is set equal to IMP1R so
                ' the net stays zero.
                conc("51R").Total = 0
                conc("51AR").Total = 0
                conc("CREDR").Total = conc("IMP1R").Total
            End If

            '20210407 Para subsidio mensual
            If prd.IsMesFin = True And conc("51AR").Total < 0 Then
                ' At month end a negative 51AR is rescaled by (accumulated DVIGR + SEPDR + current
                ' days) / days in the month.
                conc("51AR").Total = (conc("51AR").Total / DiasParaProyectarMes) * (manual("DVIGR").AcumuladoMensual + manual("SEPDR").AcumuladoMensual + dblDiasActuales)
            End If

            ' The captured 51R and then the captured 51AR override the computed totals, and each
            ' capture clears the other concept.
            If conc("51R").Capturado Then
                If conc("51R").Cap1 <> 0 Then
                    conc("51R").Total = conc("51R").Cap1
                ElseIf conc("51R").Cap2 <> 0 Then
                    conc("51R").Total = conc("51R").Cap2
                ElseIf conc("51R").Cap3 <> 0 Then
                    conc("51R").Total = conc("51R").Cap3
                End If
                conc("51AR").Total = 0
            End If

            If conc("51AR").Capturado Then
                If conc("51AR").Cap1 <> 0 Then
                    conc("51AR").Total = conc("51AR").Cap1
                ElseIf conc("51AR").Cap2 <> 0 Then
                    conc("51AR").Total = conc("51AR").Cap2
                ElseIf conc("51AR").Cap3 <> 0 Then
                    conc("51AR").Total = conc("51AR").Cap3
                End If
                conc("51R").Total = 0
            End If

        Catch ex As Exception
            ' The error is reported and swallowed; totals set before the failure remain.
            MessageBox.Show("d_51_R_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try

        Return rpta

    End Function

    ''' <summary>
    ''' Converts the period's taxable pay into a monthly equivalent by days, computes monthly tax,
    ''' subsidy and credit, and scales each back to the period's days. It uses no month-to-date
    ''' accumulations, and mPERIODO is not read.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim trab As CLS_TRABAJADORc
        Dim conc As CLS_COLLECTION_CONCEPTOS
        Dim neuASIGNADO As Double
        Dim neuNETO As Double
        Dim neuLim_Inferior As Double
        Dim neuCuota_Fija As Double
        Dim neuporc_Exed_Lim_Infer As Double
        Dim SueldoMensual As Double
        Dim BaseGravable As Double
        Dim limDeterminado As CLS_TABLAS_IMPUESTOS
        Dim subsidio113 As CLS_TABLAS_IMPUESTOS
        Dim credito As CLS_TABLAS_IMPUESTOS
        Dim BaseGravable2 As Double
        Dim dblDiasAjuste As Double

        trab = mTRABAJADOR
        conc = mCONCEPTOS

        Try
            ' The parameter value is replaced on the next assignment, so the computation runs with
            ' 30.4166.
            dblDiasAjuste = gPARAMS02.DiasProyecta

            '20220309
            dblDiasAjuste = 30.4166

            BaseGravable2 = conc("DNOM").Total + conc("DPEND").Total
            ' Period pay divided by period days (DNOM + DPEND) and multiplied by 30.4166. For
            ' example, 1400 over 7 days gives 200 a day, or 6083.32 a month.
            SueldoMensual = conc("PGR1").Total / BaseGravable2 * dblDiasAjuste

            ' Cap values override PGR1 without checking Capturado. The first nonzero one replaces
            ' the total and the monthly figure.
            If conc("PGR1").Cap1 <> 0 Then
                conc("PGR1").Total = conc("PGR1").Cap1
                SueldoMensual = conc("PGR1").Total / BaseGravable2 * dblDiasAjuste
            ElseIf conc("PGR1").Cap2 <> 0 Then
                conc("PGR1").Total = conc("PGR1").Cap2
                SueldoMensual = conc("PGR1").Total / BaseGravable2 * dblDiasAjuste
            ElseIf conc("PGR1").Cap3 <> 0 Then
                conc("PGR1").Total = conc("PGR1").Cap3
                SueldoMensual = conc("PGR1").Total / BaseGravable2 * dblDiasAjuste
            End If

            limDeterminado = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoMensual)
            subsidio113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoMensual)
            credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoMensual)

            neuLim_Inferior = limDeterminado.LimiteInferior
            neuCuota_Fija = limDeterminado.CuotaFija
            neuporc_Exed_Lim_Infer = limDeterminado.Excedente / 100

            BaseGravable = (SueldoMensual - neuLim_Inferior) * neuporc_Exed_Lim_Infer + neuCuota_Fija

            ' Monthly tax scaled back to the period: divided by 30.4166 and multiplied by the
            ' period's days.
            conc("IMP1").Total = BaseGravable / dblDiasAjuste * BaseGravable2

            'Cuando el concepto es capturado
            If conc("IMP1").Capturado Then
                ' A captured IMP1 takes its first nonzero Cap value; the computed total stays if
                ' all are zero.
                If conc("IMP1").Cap1 <> 0 Then
                    conc("IMP1").Total = conc("IMP1").Cap1
                ElseIf conc("IMP1").Cap2 <> 0 Then
                    conc("IMP1").Total = conc("IMP1").Cap2
                ElseIf conc("IMP1").Cap3 <> 0 Then
                    conc("IMP1").Total = conc("IMP1").Cap3
                End If
            End If

            ' The subsidy formula uses the subsidy row's lower limit, its CuotaFija as a base and
            ' its Excedente / 100, now held in neuCuota_Fija. The product also still carries the
            ' tax row's rate in neuporc_Exed_Lim_Infer.
            neuLim_Inferior = subsidio113.LimiteInferior
            Dim subcidioBase As Double
            Dim totalSubsidio As Double

            subcidioBase = subsidio113.CuotaFija
            neuCuota_Fija = subsidio113.Excedente / 100

            Dim totalSubsidioSIN As Double

            ' gPARAMS02.FactorSubcidio scales the subsidy. The next line keeps the remainder, so
            ' SUBS plus SUBN equals the unscaled amount for the period.
            totalSubsidio = ((SueldoMensual - neuLim_Inferior) * (neuporc_Exed_Lim_Infer) * (neuCuota_Fija) + subcidioBase) * gPARAMS02.FactorSubcidio

            totalSubsidioSIN = (((SueldoMensual - neuLim_Inferior) * (neuporc_Exed_Lim_Infer) * (neuCuota_Fija) + subcidioBase) - totalSubsidio)

            conc("SUBS").Total = totalSubsidio / dblDiasAjuste * BaseGravable2

            conc("SUBN").Total = totalSubsidioSIN / dblDiasAjuste * BaseGravable2


            ' The credit row's fixed fee, converted to the period's days like the tax.
            BaseGravable = credito.CuotaFija

            conc("CRED").Total = BaseGravable / dblDiasAjuste * BaseGravable2

            'Cuando el concepto es capturado
            If conc("CRED").Cap1 <> 0 Then
                ' Captured credit values are taken without checking Capturado; the first nonzero
                ' one wins.
                conc("CRED").Total = conc("CRED").Cap1
            ElseIf conc("CRED").Cap2 <> 0 Then
                conc("CRED").Total = conc("CRED").Cap2
            ElseIf conc("CRED").Cap3 <> 0 Then
                conc("CRED").Total = conc("CRED").Cap3
            End If

            ' The net here also deducts the subsidy. A net of exactly zero takes the Else branch,
            ' so both 51 and 51A are set.
            neuNETO = conc("IMP1").Total - (conc("SUBS").Total + conc("CRED").Total)

            If neuNETO > 0 Then
                conc("51").Total = neuNETO
                conc("51A").Total = 0
            Else
                conc("51").Total = 0
                conc("51A").Total = neuNETO
            End If


            'Cuando el concepto es capturado
            If conc("51").Capturado Then
                ' A captured 51 takes its first nonzero Cap value; 51A is not cleared here.
                If conc("51").Cap1 <> 0 Then
                    conc("51").Total = conc("51").Cap1
                ElseIf conc("51").Cap2 <> 0 Then
                    conc("51").Total = conc("51").Cap2
                ElseIf conc("51").Cap3 <> 0 Then
                    conc("51").Total = conc("51").Cap3
                End If
            End If

            'Cuando el concepto es capturado
            If conc("51A").Cap1 <> 0 Then
                ' Nonzero 51A Cap values apply without checking Capturado and without clearing 51.
                conc("51A").Total = conc("51A").Cap1
            ElseIf conc("51A").Cap2 <> 0 Then
                conc("51A").Total = conc("51A").Cap2
            ElseIf conc("51A").Cap3 <> 0 Then
                conc("51A").Total = conc("51A").Cap3
            End If

        Catch ex As Exception
            ' Reports the failure with the worker's key; totals already set stay as they are.
            MessageBox.Show("d_51_ISPT_SA_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For concepts 30 and 21 when their Reglamento is 86, computes extra tax on the taxable part
    ''' (total less EX30 or EX21). The part is spread over 365 days and a 30-day slice is added to
    ''' monthly salary. The tax increase divided by that slice gives a rate, which applies to the
    ''' whole part. The sum lands in 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conc As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim SueldoMensual As Double
        Dim ISPT As New CLS_IMPUESTOS
        Dim ISPTExtra As New CLS_IMPUESTOS
        Dim ISPTExtraR As New CLS_IMPUESTOS

        Dim neuEXTRAOR86 As Double
        Dim neuIMPOR86 As Double
        Dim dblResISPT As Double
        Dim neuMULT86 As Double
        Dim neuISPT21 As Double
        Dim neuEXTRA21 As Double
        Dim neuIMPOR21 As Double

        Dim rpta

        Try
            conc = mCONCEPTOS

            DiasMes = 30

            '=== Sueldo Mensual
            SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes

            ' The baseline tax; its ISPT property is subtracted from each increased calculation
            ' below.
            ISPT.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            '=== Reglamento 86 ===============================

            '=== Complemento del concepto 30 del reglamento 86
            If conc("30").Reglamento = 86 Then

                ' Si se captura el concepto
                If conc("51B").Capturado Then

                    ' A captured 51B supplies Cap1 directly. Otherwise a captured 51D supplies
                    ' Cap1 only when its Cap3 is 1; any other Cap3 leaves the amount at 0.
                    ' d_51D_AjusteAnualIspt uses the same Cap3 flag.
                    neuIMPOR86 = conc("51B").Cap1

                ElseIf conc("51D").Capturado Then
                    If conc("51D").Cap3 = 1 Then
                        neuIMPOR86 = conc("51D").Cap1
                    End If
                Else
                    ' For example, a taxable part of 36500 gives a slice of 3000, and salary 6000
                    ' becomes 9000. If tax rises by 450, the rate is 0.15 and the result is 5475.
                    neuEXTRAOR86 = conc("30").Total - conc("EX30").Total
                    neuISPT21 = neuEXTRAOR86 / 365 * DiasMes
                    neuEXTRA21 = SueldoMensual + neuISPT21

                    ISPTExtraR.CalculoReglamento113SinSubsEmp_(neuEXTRA21)

                    dblResISPT = ISPTExtraR.ISPT - ISPT.ISPT

                    ' A zero taxable part would make the rate divide by zero, so the amount is set
                    ' to 0 instead.
                    If neuISPT21 <> 0 Then
                        neuMULT86 = dblResISPT / neuISPT21
                        neuIMPOR86 = neuEXTRAOR86 * neuMULT86
                    Else
                        neuIMPOR86 = 0
                    End If

                End If
            Else
                neuIMPOR86 = 0
            End If

            '=== Complemento del concepto 21 del reglamento 86
            If conc("21").Reglamento = 86 Then

                ' Concept 21 has no capture override. Its amount is always added to the concept 30
                ' amount when 51B is set.
                neuEXTRAOR86 = conc("21").Total - conc("EX21").Total
                neuISPT21 = neuEXTRAOR86 / 365 * DiasMes
                neuEXTRA21 = SueldoMensual + neuISPT21

                ISPTExtra.CalculoReglamento113SinSubsEmp_(neuEXTRA21)

                dblResISPT = ISPTExtra.ISPT - ISPT.ISPT

                If neuISPT21 <> 0 Then
                    neuMULT86 = dblResISPT / neuISPT21
                    neuIMPOR21 = neuEXTRAOR86 * neuMULT86
                Else
                    neuIMPOR21 = 0
                End If

            Else
                neuIMPOR21 = 0
            End If

            ' Complemento del concepto 30 del reglamento 86
            conc("51B").Total = neuIMPOR86 + neuIMPOR21


            'Cuando el periodo es especial el concepto 30 no le corresponde -
            If (mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False) Then
                ' In a period with IsEspecial true and IsEspecial2 false, the regular tax concepts
                ' are zeroed while 51B keeps its complement.
                conc("51A").Total = 0
                conc("51").Total = 0
                conc("IMP1").Total = 0
                conc("CRED").Total = 0
            End If

        Catch ex As Exception
            ' Errors are displayed, not rethrown, so 51B may keep its earlier total.
            MessageBox.Show("CLS_VALVOVIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

        Return rpta

    End Function

    ''' <summary>
    ''' The R-suffixed counterpart of d_51x_REGLAMENTO_86_. It uses CalculoReglamento113_ for the
    ''' tax, and it takes the full 30R and 21R totals without subtracting any exempt part.
    ''' </summary>
    Public Function d_51x_R_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conc As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim SueldoMensual As Double
        Dim ISPT As New CLS_IMPUESTOS
        Dim ISPTExtra As New CLS_IMPUESTOS
        Dim ISPTExtraR As New CLS_IMPUESTOS

        Dim neuEXTRAOR86 As Double
        Dim neuIMPOR86 As Double
        Dim dblResISPT As Double
        Dim neuMULT86 As Double
        Dim neuISPT21 As Double
        Dim neuEXTRA21 As Double
        Dim neuIMPOR21 As Double

        Dim rpta

        Try
            conc = mCONCEPTOS

            DiasMes = 30

            '=== Sueldo Mensual
            SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes

            ' Baseline tax on 30 days of salary, for comparison with the increased amounts.
            ISPT.CalculoReglamento113_(SueldoMensual)

            '=== Reglamento 86 ===============================

            '=== Complemento del concepto 30 del reglamento 86
            If conc("30R").Reglamento = 86 Then

                ' Si se captura el concepto
                If conc("51BR").Capturado Then
                    neuIMPOR86 = conc("51BR").Cap1
                ElseIf conc("51DR").Capturado Then
                    If conc("51DR").Cap3 = 1 Then
                        neuIMPOR86 = conc("51DR").Cap1
                    End If
                Else

                    ' The whole 30R total is treated as the extraordinary amount.
                    neuEXTRAOR86 = conc("30R").Total
                    neuISPT21 = neuEXTRAOR86 / 365 * DiasMes
                    neuEXTRA21 = SueldoMensual + neuISPT21


                    ISPTExtraR.CalculoReglamento113_(neuEXTRA21)

                    dblResISPT = ISPTExtraR.ISPT - ISPT.ISPT

                    If neuISPT21 <> 0 Then
                        neuMULT86 = dblResISPT / neuISPT21
                        neuIMPOR86 = neuEXTRAOR86 * neuMULT86
                    Else
                        neuIMPOR86 = 0
                    End If

                End If
            Else
                neuIMPOR86 = 0
            End If

            '=== Complemento del concepto 21 del reglamento 86
            If conc("21R").Reglamento = 86 Then

                ' The whole 21R total is used; with a zero total the complement is 0.
                neuEXTRAOR86 = conc("21R").Total
                neuISPT21 = neuEXTRAOR86 / 365 * DiasMes
                neuEXTRA21 = SueldoMensual + neuISPT21

                ISPTExtra.CalculoReglamento113_(neuEXTRA21)

                dblResISPT = ISPTExtra.ISPT - ISPT.ISPT

                If neuISPT21 <> 0 Then
                    neuMULT86 = dblResISPT / neuISPT21
                    neuIMPOR21 = neuEXTRAOR86 * neuMULT86
                Else
                    neuIMPOR21 = 0
                End If

            Else
                neuIMPOR21 = 0
            End If

            ' Complemento del concepto 30 del reglamento 86
            conc("51BR").Total = neuIMPOR86 + neuIMPOR21


            'Cuando el periodo es especial el concepto 30 no le corresponde -
            If (mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False) Then
                ' The special-period rule clears the regular R tax concepts and keeps 51BR.
                conc("51AR").Total = 0
                conc("51R").Total = 0
                conc("IMP1R").Total = 0
                conc("CREDR").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_R_REGLAMENTO_86_ : " & ex.Message)
        End Try

        Return rpta

    End Function

    ''' <summary>
    ''' Sets 51C from the capture, or applies the worker's effective monthly tax rate to the PGR3
    ''' total. The effective rate is tax on daily salary times the calendar days of the period's
    ''' starting month, divided by that salary. For example, 200 × 31 = 6200 with tax 620 gives 10%,
    ''' so a PGR3 of 1000 yields 100.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim rpta
        Dim concepto As CLS_CONCEPTO
        Dim _daysMonth As Integer
        Dim _salary As Double
        Dim _percentISPT As Double = 0
        Dim _iptsTotalNum As Double

        Dim ISPT As New CLS_IMPUESTOS

        Try

            concepto = mCONCEPTOS.Item("51C")

            ' A captured concept takes its first nonzero Cap value, or 0 if all three are zero.
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' Uses the real length of the month containing FechaInicial, so February and
                ' 31-day months give different salaries.
                _daysMonth = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                _salary = (mTRABAJADOR.SueldoDiario * _daysMonth)

                ISPT.CalculoReglamento113_(_salary)
                _percentISPT = (ISPT.ISPT / _salary)

                _iptsTotalNum = mCONCEPTOS("PGR3").Total * _percentISPT
                concepto.Total = _iptsTotalNum
            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

        Return rpta

    End Function

    ' 2.2.4.16 - 20230918
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only acts on a captured 51D; otherwise its total is left unchanged.
        Dim rpta
        Dim concepto As CLS_CONCEPTO

        Try

            concepto = mCONCEPTOS("51D")

            If concepto.Capturado Then
                ' Cap3 = 0 places Cap1 in 51D. Any other Cap3 sets 51D to 0.01, and with Cap3 = 1
                ' d_51x_REGLAMENTO_86_ moves Cap1 into 51B.
                If concepto.Cap3 = 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    concepto.Total = 0.01
                End If
            End If

        Catch ex As Exception
            ' Failures are shown in a message box; the concept keeps whatever total it had.
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

        Return rpta

    End Function


End Class
