' Holds payroll formulas that each read and write entries of a concept collection keyed by string
' codes such as "46", "51" or "PGR1", using a captured flag (Capturado) and captured value (Cap1)
' to override calculated amounts. Results are delivered by changing Total, Exento and Gravado on
' those shared entries, not by return value. Call order matters: the ISR formulas read PGR1, PSGR,
' PERC and the day concepts set by earlier formulas, d_53 reads 45, and d_51x reads the 890Z/590Z
' captures. d_51D_AjusteAnualIspt turns a 51D capture into 890Z or 590Z and clears it. Each method
' catches its own exceptions and shows them in a message box, so later formulas still run on
' partly updated entries.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

#Region "FORMULAS DEFAULT"

#Region "PERCEPCIONES"

#Region "OTRAS_PERCEPCIONES"
    ''' <summary>
    ''' A captured amount replaces the total, and the whole total is then treated as taxable. For
    ''' example, Cap1 1500 gives Total 1500, Exento 0 and Gravado 1500.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS

                ' When nothing is captured, Total keeps whatever value it already had before this
                ' call, and Gravado is derived from that value.
                If .Item("46").Capturado _
                Then
                    .Item("46").Total = .Item("46").Cap1
                End If

                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller continues with whatever values
            ' were set before the failure.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only copies a captured amount into Total; unlike concept 46, Exento and Gravado are left
    ''' untouched. A Total set here earlier by d_51D_AjusteAnualIspt survives unless 890Z itself is
    ''' captured.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado _
                Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "DEDUCCIONES"

#Region "OTRAS DEDUCCIONES"
    ''' <summary>
    ''' Mirrors the 890Z formula for the deduction side. A Total written by d_51D_AjusteAnualIspt
    ''' from a positive 51D capture is kept unless 590Z is captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado _
                Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as concept 46: a captured value becomes the total, and the whole total is
    ''' taxable with no exempt part.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("50").Capturado _
                Then
                    .Item("50").Total = .Item("50").Cap1
                End If

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)

        End Try


    End Function

#End Region

#End Region 'DEDUCCIONES

#Region "OTROS"

#Region "VALES_DE_DESPENSA"
    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A capture on 53 is written to both; otherwise 53 copies 45.
    ''' So 45 must already be computed when 53 is not captured. For example, Cap1 200 sets both to
    ''' 200, and with no capture and 45 = 180, 53 becomes 180.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53").Capturado _
                Then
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

#End Region

#Region "51_ISR"

    ''' <summary>
    ''' Computes income tax for the period. The taxable base PGR1+PSGR is either the month total
    ''' (month-end period) or projected to DiasProyecta days. The tax from table 113 is then either
    ''' reduced by the tax already withheld this month or scaled back to the period's days. Table
    ''' 115's fixed quota gives the credit CRED. The net IMP1 - CRED goes to 51 when positive and to
    ''' 51A when negative, with month-end refund rules and captured overrides applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS

                            Dim L_Inf, L_Exc, L_Cuota, L_ISR As Double
                            Dim Cuota_Sociales, Es_Diario As Double
                            Dim SUBSIDIO As Double
                            ' Number of days the current amounts are projected to before the table
                            ' lookup, and the divisor used to scale the result back down.
                            Dim NUMEROS_DIAS_PROYECTA As Double = gPARAMS02.DiasProyecta
                            Dim _tabla As CLS_TABLAS_IMPUESTOS

                            Dim DIAS_ACUMULO As Double
                            Dim DIAS_ACUMULADOS As Double
                            Dim DIAS_TOTAL_PERIODO As Double

                            ' Days in the current period: the worked and paid day concepts minus
                            ' absences (DAUS). The compound operator on a zero-initialized local
                            ' makes this a plain assignment.
                            DIAS_ACUMULO += .Item("DVIG").Total _
                                            + .Item("SEPD").Total _
                                            + .Item("DPEND").Total _
                                            + .Item("DVAC").Total _
                                            + .Item("DIASC").Total _
                                            + .Item("DVAA").Total _
                                            + .Item("SEPVA").Total
                            DIAS_ACUMULO -= .Item("DAUS").Total
                            ' The same day concepts taken from the month-to-date accumulations of
                            ' earlier periods.
                            DIAS_ACUMULADOS += mANUALES.Item("DVIG").AcumuladoMensual _
                                               + mANUALES.Item("SEPD").AcumuladoMensual _
                                               + mANUALES.Item("DPEND").AcumuladoMensual _
                                               + mANUALES.Item("DVAC").AcumuladoMensual _
                                               + mANUALES.Item("DIASC").AcumuladoMensual _
                                               + mANUALES.Item("DVAA").AcumuladoMensual _
                                               + mANUALES.Item("SEPVA").AcumuladoMensual
                            DIAS_ACUMULADOS -= mANUALES.Item("DAUS").AcumuladoMensual

                            ' Divisor for the projection. If it is zero, Double division yields
                            ' Infinity or NaN rather than raising an exception.
                            DIAS_TOTAL_PERIODO += DIAS_ACUMULO + DIAS_ACUMULADOS

                            ' With no taxable income, IMP1, SUBS and CRED are all zeroed and the
                            ' table lookups are skipped.
                            If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                                If mPERIODO.IsMesFin Then
                                    Es_Diario = mANUALES.Item("PGR1").AcumuladoMensual + _
                                                    CDbl(.Item("PGR1").Total) + _
                                                    mANUALES.Item("PSGR").AcumuladoMensual + _
                                                    CDbl(.Item("PSGR").Total)
                                Else
                                    ' For example, PGR1 3000, PSGR 0, 15 current days, no
                                    ' accumulated days and DiasProyecta 30 give 3000 / 15 * 30 =
                                    ' 6000.
                                    Es_Diario = ((CDbl(.Item("PGR1").Total) + _
                                               CDbl(.Item("PSGR").Total)) / DIAS_TOTAL_PERIODO) * NUMEROS_DIAS_PROYECTA
                                End If


                                ' A captured PGR1 replaces both the concept total and the base
                                ' used for the lookup, discarding the month or projected base
                                ' computed just above.
                                If .Item("PGR1").Capturado Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    Es_Diario = .Item("PGR1").Total
                                End If

                                ' Table 113 supplies the lower limit, the fixed quota and the
                                ' excess rate in percent for the base.
                                _tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Es_Diario)

                                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Es_Diario)


                                ' Table 115's fixed quota is used below as the credit amount.
                                Dim t As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Es_Diario)

                                L_Inf = _tabla.LimiteInferior
                                L_Cuota = _tabla.CuotaFija
                                L_Exc = _tabla.Excedente / 100

                                ' For example, a base of 6000 on a row with lower limit 5000,
                                ' excess 10% and quota 300 gives (1000 * 0.10) + 300 = 400.
                                L_ISR = ((Es_Diario - L_Inf) * L_Exc) + L_Cuota

                                ' At month end, subtracting the tax already withheld this month
                                ' can make IMP1 negative, which triggers the refund rules further
                                ' down.
                                If mPERIODO.IsMesFin Then
                                    L_ISR -= mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    ' Scales the projected tax back to the period, e.g. 400 / 30 *
                                    ' 15 = 200.
                                    L_ISR = (L_ISR / NUMEROS_DIAS_PROYECTA) * DIAS_ACUMULO
                                End If

                                .Item("IMP1").Total = L_ISR
                                If .Item("IMP1").Capturado Then .Item("IMP1").Total = CDbl(.Item("IMP1").Cap1)

                                .Item("SUBS").Total = 0

                                Cuota_Sociales = t.CuotaFija
                                ' At month end the credit already granted this month is removed
                                ' and the rest is prorated over the period's Dias. Otherwise it is
                                ' prorated from the projection days, like the tax.
                                If mPERIODO.IsMesFin Then
                                    Cuota_Sociales -= mANUALES.Item("CRED").AcumuladoMensual
                                    Cuota_Sociales = (Cuota_Sociales / mPERIODO.Dias) * DIAS_ACUMULO
                                Else
                                    Cuota_Sociales = (Cuota_Sociales / NUMEROS_DIAS_PROYECTA) * DIAS_ACUMULO
                                End If

                                .Item("CRED").Total = Cuota_Sociales
                                If .Item("CRED").Capturado Then .Item("CRED").Total = CDbl(.Item("CRED").Cap1)

                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0
                            End If

                            ' When the net is exactly zero, neither branch runs, so 51 and 51A
                            ' keep their previous values.
                            Dim ISR As Double = .Item("IMP1").Total - .Item("CRED").Total

                            If ISR > 0 Then
                                .Item("51").Total = ISR
                                .Item("51A").Total = 0
                            ElseIf ISR < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISR
                            End If

                            ' The refund rules apply only at month end with positive perceptions.
                            ' They use their own day count: fewer day concepts, and incapacity
                            ' days (DINCAP) subtracted as an absolute value through IIf.
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                                Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim DIAS_ACUMULOS As Double = 0

                                DIAS_ACUMULOS += .Item("DVIG").Total + _
                                .Item("SEPD").Total + _
                                .Item("DPEND").Total + _
                                .Item("DVAC").Total

                                DIAS_ACUMULOS -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                                DIAS_ACUMULOS += mANUALES.Item("DVIG").AcumuladoMensual + _
                                                 mANUALES.Item("SEPD").AcumuladoMensual + _
                                                 mANUALES.Item("DPEND").AcumuladoMensual + _
                                                 mANUALES.Item("DVAC").AcumuladoMensual

                                DIAS_ACUMULOS -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                                'DEVOLUCION DE ISR 
                                If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then

                                    ' The over-withheld tax becomes the positive refund concept
                                    ' 800, and 51A becomes the credit prorated over calendar days
                                    ' and negated. For example, CRED 300 in a 30-day month with 15
                                    ' days gives -150.
                                    .Item("800").Total = .Item("IMP1").Total * -1

                                    .Item("51").Total = 0
                                    .Item("51A").Total = .Item("CRED").Total / DiasDelMes * DIAS_ACUMULOS * -1

                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If

                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                    ' Without refund eligibility, a negative month-end tax is
                                    ' dropped entirely: tax, credit and both withholding concepts
                                    ' are zeroed.
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If

                            End If

                            ' Captures are applied after every calculation. If both 51 and 51A are
                            ' captured, 51A wins because its block runs second.
                            If .Item("51").Capturado _
                            Then
                                .Item("51").Total = CDbl(.Item("51").Cap1)
                                .Item("51A").Total = 0
                            End If

                            If .Item("51A").Capturado _
                            Then
                                .Item("51").Total = 0
                                .Item("51A").Total = CDbl(.Item("51A").Cap1)
                            End If

                        End With 'MCONCEPTOS
                    End With 'MPERIODO
                End With 'MANUALES
            End With 'MTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spreads the month's remaining tax evenly over the pay sequences left in the month.
    ''' DIAS_PROYECTA counts the remaining sequences including the current one. The base is the
    ''' current PGR1 times that count plus the month-to-date PGR1. Tax and credit, each net of what
    ''' the month has already recorded, are divided by the count, and the net goes to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS

                            Dim L_Inf, L_Exc, L_Cuota, L_ISR, L_Result, Limite, Cuota_Sociales As Double
                            Dim Es_Diario As Double
                            Dim DIAS_PROYECTA As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            ' Keeps the divisor at least 1 when the current sequence is past the
                            ' month's sequence count.
                            If DIAS_PROYECTA <= 0 Then DIAS_PROYECTA = 1
                            Dim _tabla, t As CLS_TABLAS_IMPUESTOS

                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                Es_Diario = .Item("PGR1").Total
                            Else
                                ' For example, with 4 sequences, current sequence 2, PGR1 2000 and
                                ' 2000 accumulated: 3 remaining gives 2000 * 3 + 2000 = 8000.
                                Es_Diario = (.Item("PGR1").Total * DIAS_PROYECTA) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            ' The test uses the current PGR1 total, not the projected base, so a
                            ' period with no current taxable income zeroes tax and credit even if
                            ' earlier periods had some.
                            If .Item("PGR1").Total > 0 Then

                                _tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Es_Diario)
                                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Es_Diario)
                                t = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Es_Diario)

                                ' A captured IMP1 is also divided by DIAS_PROYECTA below, so it is
                                ' read as the amount for the rest of the month rather than for
                                ' this period.
                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1

                                Else
                                    L_Inf = _tabla.LimiteInferior
                                    L_Cuota = _tabla.CuotaFija
                                    L_Exc = _tabla.Excedente / 100
                                    L_ISR = ((Es_Diario - L_Inf) * L_Exc) + L_Cuota


                                    ' For example, a tax of 800 on 8000 with 200 already withheld
                                    ' leaves 600, which becomes 200 per period after dividing by
                                    ' 3.
                                    .Item("IMP1").Total = L_ISR - mANUALES.Item("IMP1").AcumuladoMensual
                                End If


                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1

                                Else
                                    ' The credit follows the same pattern: the table 115 quota
                                    ' minus the credit already recorded this month, divided by the
                                    ' remaining sequences below.
                                    Cuota_Sociales = t.CuotaFija
                                    .Item("CRED").Total = Cuota_Sociales - mANUALES.Item("CRED").AcumuladoMensual
                                End If


                                .Item("IMP1").Total = .Item("IMP1").Total / DIAS_PROYECTA


                                .Item("CRED").Total = .Item("CRED").Total / DIAS_PROYECTA
                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0

                            End If


                            ' Same net split as d_51_ISPT_: a zero net leaves 51 and 51A
                            ' unchanged.
                            Dim ISR As Double = .Item("IMP1").Total - .Item("CRED").Total

                            If ISR > 0 Then
                                .Item("51").Total = ISR
                                .Item("51A").Total = 0
                            ElseIf ISR < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISR
                            End If


                            If .Item("51").Capturado _
                            Then
                                .Item("51").Total = CDbl(.Item("51").Cap1)

                                .Item("51A").Total = 0
                            End If

                            ' Runs after the 51 capture, so a 51A capture overrides a 51 capture.
                            If .Item("51A").Capturado _
                            Then
                                .Item("51A").Total = CDbl(.Item("51A").Cap1)
                                .Item("51").Total = 0
                            End If

                        End With 'MCONCEPTOS
                    End With 'MPERIODO
                End With 'MANUALES
            End With 'MTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through. The wrapper only adds
    ''' the error message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla with no annual accumulations. The wrapper only adds
    ''' the error message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function


#End Region

#Region "51C_ISR_INDEM_"
    ''' <summary>
    ''' Takes a captured amount as the total and sets both Exento and Gravado to 0.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("51C").Capturado _
                Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function

#End Region '51C_ISR_INDEM_

#Region "51D_ISR_AJUSTE_ANUAL_"
    ''' <summary>
    ''' Same pattern as 51C. If d_51D_AjusteAnualIspt runs first, it clears the 51D capture, so this
    ''' method finds nothing captured.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("51D").Capturado _
                Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)

        End Try

    End Function
#End Region

    ''' <summary>
    ''' Computes the tax on payments 30, 21 and 29 flagged Reglamento 86. The monthly salary base is
    ''' taxed alone. Each payment's taxable part, converted to a monthly share (/365*30), is added
    ''' to the base and taxed again. The difference divided by the monthly share gives an effective
    ''' rate, which is applied to the whole taxable payment. The three results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mISR_30 As New CLS_IMPUESTOS
        Dim mISR_30y21 As New CLS_IMPUESTOS
        Dim mISR_30_y_21_Liquidacion As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                ' Holds 30: the number of days in which both the salary base and the prorated
                ' payments are expressed.
                Dim Dias365 As Integer = 30
                Dim SDIBasePromedio As Double = mTRABAJADOR.SueldoDiario * CDbl(Dias365)
                Dim ISR_30, ISR_21, ISR_29 As Double

                ' This tax on the salary base alone is the reference subtracted for all three
                ' payment types.
                mISR_30.CalculoReglamento113SinSubsEmp_(SDIBasePromedio)

                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B skips the concept 30 calculation. The 21 and 29 parts are
                    ' still computed, but 51B later takes the captured value anyway.
                    If .Item("51B").Capturado Then
                        ISR_30 = .Item("51B").Cap1

                    Else
                        Dim Importe_30_SinExento As Double = .Item("30").Total - .Item("EX30").Total
                        Dim Importe_30_a_365Dias As Double = Importe_30_SinExento / 365 * Dias365

                        Dim BaseConFactorIntegrado_30y21_Liquidacion As Double = SDIBasePromedio + Importe_30_a_365Dias
                        mISR_30_y_21_Liquidacion.CalculoReglamento113SinSubsEmp_(BaseConFactorIntegrado_30y21_Liquidacion)

                        Dim DiferenciaEntre_ISR_30y21_y_ISR_30 As Double = mISR_30_y_21_Liquidacion.ISPT - mISR_30.ISPT

                        Dim FactorEvaluacion_30 As Double
                        If Importe_30_a_365Dias <> 0 Then
                            FactorEvaluacion_30 = DiferenciaEntre_ISR_30y21_y_ISR_30 / Importe_30_a_365Dias

                            ' For example, salary 200 a day gives a base of 6000. A payment of
                            ' 36500 gives a monthly share of 3000. If the tax on 9000 is 1200 and
                            ' on 6000 is 700, the rate is 500/3000 and ISR_30 = 36500 * 500 / 3000
                            ' ≈ 6083.33.
                            ISR_30 = Importe_30_SinExento * FactorEvaluacion_30
                        Else
                            ' A zero monthly share skips the division and yields no tax.
                            ISR_30 = 0
                        End If

                        ' ISR_30 is cancelled when either adjustment concept is captured and
                        ' either one has a nonzero captured value.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And _
                           (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ISR_30 = 0
                        End If
                    End If
                Else
                    ISR_30 = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    'ISR 21 Transitorio, separando proviene del sueldo y del exento
                    Dim Importe_21_SinExento As Double = .Item("21").Total - .Item("EX21").Total
                    ' Concept 21 follows the same steps as concept 30, using its own exempt amount
                    ' EX21.
                    Dim Importe_21_a_365Dias As Double = Importe_21_SinExento / 365 * Dias365

                    Dim BaseConFactorIntegrado_30y21_Liquidacion As Double = SDIBasePromedio + Importe_21_a_365Dias
                    mISR_30y21.CalculoReglamento113SinSubsEmp_(BaseConFactorIntegrado_30y21_Liquidacion)

                    Dim DiferenciaEntre_ISR_30y21_y_ISR_30 As Double = mISR_30y21.ISPT - mISR_30.ISPT

                    Dim FactorEvaluacion_21 As Double
                    If Importe_21_a_365Dias <> 0 Then
                        FactorEvaluacion_21 = DiferenciaEntre_ISR_30y21_y_ISR_30 / Importe_21_a_365Dias

                        ISR_21 = Importe_21_SinExento * FactorEvaluacion_21
                    Else
                        ISR_21 = 0
                    End If
                Else
                    ISR_21 = 0
                End If

                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses its full total, with no exempt amount subtracted.
                    Dim Importe_29 As Double = .Item("29").Total
                    Dim Importe_29_a_365Dias As Double = Importe_29 / 365 * Dias365

                    Dim BaseConFactorIntegrado_30y21_Liquidacion As Double = SDIBasePromedio + Importe_29_a_365Dias
                    ' Reuses the same tax object as concept 21, overwriting it. This is harmless
                    ' because ISR_21 has already been computed.
                    mISR_30y21.CalculoReglamento113SinSubsEmp_(BaseConFactorIntegrado_30y21_Liquidacion)

                    Dim DiferenciaEntre_ISR_30y21_y_ISR_30 As Double = mISR_30y21.ISPT - mISR_30.ISPT

                    Dim FactorEvaluacion_21 As Double
                    If Importe_29_a_365Dias <> 0 Then
                        FactorEvaluacion_21 = DiferenciaEntre_ISR_30y21_y_ISR_30 / Importe_29_a_365Dias

                        ISR_29 = Importe_29 * FactorEvaluacion_21
                    Else
                        ISR_29 = 0
                    End If
                Else
                    ISR_29 = 0
                End If

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'Sumar todos los montos de ISR Transitorio por reglamento 86
                    .Item("51B").Total = ISR_30 + ISR_21 + ISR_29
                    ' A negative sum is floored at zero.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                'Dejar ISR 51 de nomina normal en cero (Regla de integracion de ISR)

                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    ' Applies only in periods that are special but not IsEspecial2. Here IMP1 and
                    ' CRED are cleared as well as 51 and 51A, so 51B is the only tax withheld.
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
    ''' Turns a captured annual adjustment on 51D into an adjustment concept. A negative value
    ''' becomes a positive 890Z total and a positive value becomes a 590Z total; for example, Cap1
    ''' -500 gives 890Z = 500. A zero capture writes nothing but is still cleared.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If oCONCEPTO.Capturado Then
                If Not oCONCEPTO.Cap1 = 0 Then
                    If oCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = oCONCEPTO.Cap1 * (-1)
                    ElseIf oCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = oCONCEPTO.Cap1
                    End If
                End If

                ' Clearing the capture makes this a one-time step: a second call finds Capturado
                ' False and does nothing. Gravado is not reset here.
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


#End Region

#End Region

End Class
