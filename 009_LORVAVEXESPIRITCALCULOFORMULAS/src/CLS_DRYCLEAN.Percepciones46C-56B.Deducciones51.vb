' Turns captured and accumulated payroll amounts into concept totals for one worker and period,
' working inside the concept collection each method receives. The p_ methods set an income
' concept's Total from its captures, add it to the PGR1 running base and mark it fully gravado.
' The d_51 methods then read PGR1, the day-count concepts and the monthly accumulations to fill
' IMP1, CRED, 51 and 51A, so the p_ methods must run first for their amounts to reach the tax
' base. d_51x_REGLAMENTO_86_PTU_ separately fills 51B. The income methods and d_51x show errors in
' a message box and carry on, while the three d_51 tax methods also rethrow.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.SQL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO


#Region "Compensaciones"
    ''' <summary>
    ''' Sets concept 46C and adds it to the PGR1 base. When 46C is flagged Capturado its Total
    ''' becomes Cap1, even if Cap1 is zero. Otherwise the Total already in the collection is kept
    ''' and still added. Each call adds again, so calling it twice for one worker counts 46C twice
    ''' in PGR1.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado = True Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
            End With
            ' PGR1 is the base the d_51 methods tax, so this addition must happen before any of
            ' them runs. An error in an earlier line skips it.
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("46C").Total
            ' No part is exempt, so Gravado equals Total. For example, Cap1 1,500 gives Total
            ' 1,500, Exento 0 and Gravado 1,500, and PGR1 grows by 1,500.
            mCONCEPTOS.Item("46C").Exento = 0
            mCONCEPTOS.Item("46C").Gravado = mCONCEPTOS.Item("46C").Total - mCONCEPTOS.Item("46C").Exento
        Catch ex As Exception
            ' Errors are shown but not rethrown, so the run continues with whatever totals were
            ' already written.
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as p_46C_INC_R_TRABAJO for concept 46D: Total comes from Cap1 only when
    ''' Capturado, then is added in full to PGR1 and marked wholly gravado.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado = True Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("46D").Total
            mCONCEPTOS.Item("46D").Exento = 0
            mCONCEPTOS.Item("46D").Gravado = mCONCEPTOS.Item("46D").Total - mCONCEPTOS.Item("46D").Exento
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 46E. An uncaptured 46E still adds its existing Total to PGR1.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado = True Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("46E").Total
            mCONCEPTOS.Item("46E").Exento = 0
            mCONCEPTOS.Item("46E").Gravado = mCONCEPTOS.Item("46E").Total - mCONCEPTOS.Item("46E").Exento
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 47, which is added to PGR1 and marked fully gravado.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado = True Then
                    .Item("47").Total = .Item("47").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("47").Total
            mCONCEPTOS.Item("47").Exento = 0
            mCONCEPTOS.Item("47").Gravado = mCONCEPTOS.Item("47").Total - mCONCEPTOS.Item("47").Exento
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 48.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado = True Then
                    .Item("48").Total = .Item("48").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("48").Total
            mCONCEPTOS.Item("48").Exento = 0
            mCONCEPTOS.Item("48").Gravado = mCONCEPTOS.Item("48").Total - mCONCEPTOS.Item("48").Exento
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 49Y.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado = True Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("49Y").Total
            mCONCEPTOS.Item("49Y").Exento = 0
            mCONCEPTOS.Item("49Y").Gravado = mCONCEPTOS.Item("49Y").Total - mCONCEPTOS.Item("49Y").Exento
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 49Z.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado = True Then
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("49Z").Total
            mCONCEPTOS.Item("49Z").Exento = 0
            mCONCEPTOS.Item("49Z").Gravado = mCONCEPTOS.Item("49Z").Total - mCONCEPTOS.Item("49Z").Exento
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the Total of concept 50 from the first non-zero capture in the order Cap1, Cap2, Cap3,
    ''' without checking Capturado. Unlike its neighbours, it takes only three parameters. For Cap1
    ''' 0, Cap2 250 and Cap3 100 the Total is 250. If all three are zero, the existing Total stays
    ''' and is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
            End With

            With mCONCEPTOS
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Capturado and Cap1 pattern as 46C, for concept 50B.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("50B").Capturado = True Then
                    .Item("50B").Total = .Item("50B").Cap1
                End If
            End With
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("50B").Total
            mCONCEPTOS.Item("50B").Exento = 0
            mCONCEPTOS.Item("50B").Gravado = mCONCEPTOS.Item("50B").Total - mCONCEPTOS.Item("50B").Exento
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the 56B Total the way p_50_AJUSTE_SUELDOS_NETOS_ does, by the first non-zero
    ''' capture. A negative capture also counts as non-zero, so Cap1 −200 lowers PGR1 by 200.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
            End With

            With mCONCEPTOS
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


#End Region

#Region "Impuestos"
    ''' <summary>
    ''' Estimates the ISPT attributable to concepts 31 and 31A when their Reglamento is 86, and
    ''' stores the sum in 51B. A monthly salary of SueldoDiario × 30 is taxed once as a baseline.
    ''' Each qualifying amount is scaled to a monthly slice, added to that salary and taxed again,
    ''' and the extra tax per unit of slice is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Calculo de Impuestos sobre la diferencia de Reglamento 86 y 113 - PR
        Dim LvCtos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        ' tblImpuestosAC keeps the baseline tax for the whole method. tblImpuestosAP is
        ' recalculated in each branch, so the 31A block replaces the 31 figures after they have
        ' been used.
        Dim tblImpuestosAC As New CLS_IMPUESTOS
        Dim tblImpuestosAP As New CLS_IMPUESTOS
        Dim tblImpuestosAI As New CLS_IMPUESTOS
        Try
            With LvCtos
                Dim LvdiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Example: SueldoDiario 300 gives 9,000, the salary both ISPT values are measured
                ' against.
                Dim LvSueldoMensual As Double = mTRABAJADOR.SueldoDiario * 30
                Dim LvIsptSeparado As Double = 0
                'CALCULAMOS EL IMPUESTOS SOBRE EL SUELDO MENSUAL ACTUAL
                tblImpuestosAC.CalculoReglamento113SinSubsEmp_(LvSueldoMensual)
                If .Item("31").Reglamento = 86 Then
                    'CALCULAMOS EL IMPUESTOS POR PDIF POR EL REGLAMENTO 86
                    Dim Lvbase As Double = .Item("31").Total - .Item("EX31").Total
                    ' Scales the amount to a monthly slice: 36,500 / 365 × 30.4 = 3,040, which is
                    ' added to 9,000 to give 12,040.
                    Dim lvBase30 As Double = Lvbase / 365 * 30.4
                    Dim LvIspt30 As Double
                    'SUMAMOS PDIF MÁS SUELDO MENSUAL ACTUAL
                    Dim LvSueldoMasBase As Double = LvSueldoMensual + lvBase30
                    'CALCULAMOS EL IMPUESTOS MENSUAL DEL Sueldo mensual más pdt_I_Puesta a dispocion
                    tblImpuestosAP.CalculoReglamento113SinSubsEmp_(LvSueldoMasBase)
                    ' The marginal tax of the slice. If ISPT on 12,040 exceeds ISPT on 9,000 by
                    ' 700, LvIspt30 is 700.
                    LvIspt30 = tblImpuestosAP.ISPT - tblImpuestosAC.ISPT
                    ' The guard keeps a zero base from producing 0/0, which for Double gives NaN
                    ' rather than an error and would spread into 51B.
                    If lvBase30 <> 0 Then
                        ' Tax per unit of slice, applied to the full amount: 700 / 3,040 ≈ 0.2303,
                        ' and 0.2303 × 36,500 ≈ 8,405 is added to LvIsptSeparado.
                        Dim LvIsptProporcional As Double = LvIspt30 / lvBase30
                        'Conservamos el ispt Separado por Reglamento 86 para mult por acumulado de I_Puesta: iv_Puesta * IsptSeparado
                        LvIsptSeparado = LvIsptSeparado + (Lvbase * LvIsptProporcional)
                    Else
                        LvIsptSeparado = LvIsptSeparado + 0
                    End If
                Else
                    LvIsptSeparado = LvIsptSeparado + 0
                End If
                If .Item("31A").Reglamento = 86 Then
                    'CALCULAMOS EL IMPUESTOS POR PDIF POR EL REGLAMENTO 86
                    Dim Lvbase As Double = .Item("31A").Total
                    Dim lvBase30 As Double = Lvbase / 365 * 30.4
                    Dim LvIspt30 As Double
                    'SUMAMOS PDIF MÁS SUELDO MENSUAL ACTUAL
                    Dim LvSueldoMasBase As Double = LvSueldoMensual + lvBase30
                    'CALCULAMOS EL IMPUESTOS MENSUAL DEL Sueldo mensual más pdt_P
                    tblImpuestosAP.CalculoReglamento113SinSubsEmp_(LvSueldoMasBase)
                    LvIspt30 = tblImpuestosAP.ISPT - tblImpuestosAC.ISPT
                    If lvBase30 <> 0 Then
                        Dim LvIsptProporcional As Double = LvIspt30 / lvBase30
                        'Conservamos el ispt Separado por Reglamento 86 para mult por acumulado de I_Puesta: iv_Puesta * IsptSeparado
                        LvIsptSeparado = LvIsptSeparado + (Lvbase * LvIsptProporcional)
                    Else
                        LvIsptSeparado = LvIsptSeparado + 0
                    End If
                Else
                    LvIsptSeparado = LvIsptSeparado + 0
                End If
                ' Assigned rather than added, so each run replaces 51B. With neither concept on
                ' Reglamento 86 it becomes 0.
                .Item("51B").Total = LvIsptSeparado
            End With
        Catch ex As Exception
            ' Errors are shown and not rethrown. Because the assignment is the last step, 51B
            ' keeps its previous value after a failure.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tax directly on this period's PGR1, with no projection or monthly accumulation.
    ''' IMP1 and CRED come from the table named by the period's Tabla_Ispt. Their difference goes to
    ''' 51 when positive, or to 51A, kept negative, when the subsidy is larger. Captured values for
    ''' 51 or 51A then override the calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Buscando Subsidio - ISPT en la Tabla
        Dim LvSueldoProyectado As Double
        Dim LvImpuesto113, LvSubsidio114 As Double
        Dim LvIspt As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    LvSueldoProyectado = .Item("PGR1").Total
                    LvImpuesto113 = 0
                    LvSubsidio114 = 0
                    ' A zero or negative base skips both table lookups, leaving IMP1 and CRED at
                    ' 0.
                    If LvSueldoProyectado > 0 Then
                        LvImpuesto113 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, LvSueldoProyectado)
                        LvSubsidio114 = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, LvSueldoProyectado)
                    End If
                    .Item("IMP1").Total = LvImpuesto113
                    .Item("CRED").Total = LvSubsidio114
                    ' Example: IMP1 800 and CRED 300 give 500 in 51 with 51A at 0, while IMP1 200
                    ' and CRED 450 give 51A −250 with 51 at 0. A difference of exactly 0 takes
                    ' neither branch, so 51 and 51A keep whatever totals they had.
                    LvIspt = .Item("IMP1").Total - .Item("CRED").Total
                    If LvIspt > 0 Then
                        .Item("51").Total = LvIspt
                        .Item("51A").Total = 0
                    ElseIf LvIspt < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = LvIspt
                    End If
                    ' A captured 51 clears 51A and takes the first non-zero of Cap1, Cap2, Cap3.
                    ' If all are zero, the calculated 51 stays.
                    If .Item("51").Capturado = True Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        Else
                            If .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                    End If
                    ' Checked after 51, so when both are captured 51A wins and 51 ends at 0.
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        Else
                            If .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Shows the worker's Clave with the error, then rethrows so the caller sees the
            ' failure, unlike the income methods.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Computes the period's tax by projecting PGR1 to a full month, taxing the projection with
    ''' table 113 and taking the subsidy from table 115's CuotaFija, then scaling both back to this
    ''' period. Three cases choose the scaling. Month-end periods settle against the month's
    ''' accumulated IMP1 and CRED. Periods whose combined days pass the month's base days pay the
    ''' full-month figure less those accumulations. Other periods take a day-proportional share.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'TABLAS DE IMPUESTOS 
        Dim LvInferior113 As Double
        Dim LvCuotaFija113 As Double
        Dim LvExedente113 As Double
        Dim LvIsrGravado As Double
        Dim LvSueldoProyectado As Double
        Dim LvImpuesto113, LvSubsidio114 As Double
        'VARIABLES PARA LA PROYECCION DE IMPUESTOS
        Dim DiasProyectado As Double
        Dim DiasDelPeriodo As Integer
        Dim DiasBaseMaximo As Integer
        Dim DiasTotal As Double
        Try
            Dim LvCtos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LvPeriodo As CLS_PERIODO = mPERIODO
            Dim LvAcumlados As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The number of days a period's pay is projected to, read from gPARAMS02.
            DiasProyectado = gPARAMS02.DiasProyecta
            DiasDelPeriodo = LvPeriodo.Dias
            ' Base days of the month: a Categoria starting with S gives 7 per sequence, any other
            ' gives 15. For example, 4 weekly sequences give 28 and 2 others give 30.
            DiasBaseMaximo = IIf(Mid(LvPeriodo.Categoria, 1, 1) = "S", 7 * LvPeriodo.SecuenciasMes, 15 * LvPeriodo.SecuenciasMes)
            If Mid(LvPeriodo.Categoria, 1, 1) = "S" Then
                DiasDelPeriodo = DiasDelPeriodo + 1
            End If
            'Acumulado Dias de la quincena
            DiasTotal = LvCtos.Item("DVIG").Total + LvCtos.Item("DPEND").Total + LvCtos.Item("DVAC").Total +
                            LvCtos.Item("DIASC").Total + LvCtos.Item("SEPD").Total + LvCtos.Item("DFXV").Total +
                            LvCtos.Item("DIASX").Total
            ' DiasTotal sums this period's day concepts and takes off DAUS. For example, DVIG 15
            ' with DAUS 1 gives 14.
            DiasTotal = DiasTotal - LvCtos.Item("DAUS").Total
            'Acumuladmo de Dias del periodo
            Dim TotalDiasAcuP As Double = LvAcumlados.Item("DVIG").AcumuladoMensual + LvAcumlados.Item("DPEND").AcumuladoMensual + LvAcumlados.Item("DVAC").AcumuladoMensual +
               LvAcumlados.Item("DIASC").AcumuladoMensual + LvAcumlados.Item("SEPD").AcumuladoMensual + LvAcumlados.Item("DFXV").AcumuladoMensual +
               LvAcumlados.Item("DIASX").AcumuladoMensual
            ' The same day sum, taken from the month's accumulated values, covers earlier periods
            ' of the month.
            TotalDiasAcuP = TotalDiasAcuP - LvAcumlados.Item("DAUS").AcumuladoMensual
            ' The combined days are capped at the base, so 32 against 30 becomes 30. The capped
            ' value is used only in the month-end scaling.
            Dim DiasTotalPeriodo As Double = DiasTotal + TotalDiasAcuP
            If DiasTotalPeriodo > DiasBaseMaximo Then
                DiasTotalPeriodo = DiasBaseMaximo
            End If
            ' With no positive PGR1 the whole calculation is skipped, and IMP1, SUBS and CRED are
            ' zeroed below.
            If LvCtos.Item("PGR1").Total > 0 Then
                ' At month end the projection is the real month total, accumulated PGR1 plus this
                ' period; past the base days it is the same sum. Otherwise the daily rate is
                ' projected: 6,000 over 15 days with DiasProyectado 30 gives 12,000. IIf evaluates
                ' both branches, but a Double division by zero gives a non-finite value rather
                ' than an error, and the 0 branch is taken.
                If LvPeriodo.IsMesFin = True Then
                    LvSueldoProyectado = IIf(DiasTotal > 0, LvAcumlados.Item("PGR1").AcumuladoMensual + LvCtos.Item("PGR1").Total, 0)
                Else
                    If DiasTotal + TotalDiasAcuP > DiasBaseMaximo Then
                        LvSueldoProyectado = LvCtos.Item("PGR1").Total + LvAcumlados.Item("PGR1").AcumuladoMensual
                    Else
                        LvSueldoProyectado = IIf(DiasTotal > 0, (LvCtos.Item("PGR1").Total / DiasTotal) * DiasProyectado, 0)
                    End If
                End If
                ' A non-zero capture on PGR1, checked in the order Cap1, Cap2, Cap3 without the
                ' Capturado flag, replaces both the stored PGR1 Total and the projection. The
                ' capture is therefore taxed as the full-month base.
                If LvCtos.Item("PGR1").Cap1 <> 0 Then
                    LvCtos.Item("PGR1").Total = LvCtos.Item("PGR1").Cap1
                    LvSueldoProyectado = LvCtos.Item("PGR1").Total
                Else
                    If LvCtos.Item("PGR1").Cap2 <> 0 Then
                        LvCtos.Item("PGR1").Total = LvCtos.Item("PGR1").Cap2
                        LvSueldoProyectado = LvCtos.Item("PGR1").Total
                    ElseIf LvCtos.Item("PGR1").Cap3 <> 0 Then
                        LvCtos.Item("PGR1").Total = LvCtos.Item("PGR1").Cap3
                        LvSueldoProyectado = LvCtos.Item("PGR1").Total
                    End If
                End If

                ' Rows are looked up by the projected amount. Table 113 supplies the tax and table
                ' 115 the subsidy.
                Dim LvTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(LvSueldoProyectado)
                Dim LvTabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(LvSueldoProyectado)
                Dim LvTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(LvSueldoProyectado)
                LvInferior113 = LvTabla113.LimiteInferior
                LvCuotaFija113 = LvTabla113.CuotaFija
                LvExedente113 = LvTabla113.Excedente / 100
                ' Example: a projection of 12,000 in a row with LimiteInferior 10,000, Excedente
                ' 20 and CuotaFija 1,000 gives 2,000 × 0.20 + 1,000 = 1,400 for the month.
                LvImpuesto113 = ((LvSueldoProyectado - LvInferior113) * LvExedente113) + LvCuotaFija113
                ' Scaling to this period. At month end, 1,400 / 30 base days × 30 days, less 700
                ' already accumulated, leaves 700. Past the base it is 1,400 less the
                ' accumulation. Otherwise it is 1,400 / DiasProyectado 30 × 15 days = 700.
                If LvPeriodo.IsMesFin = True Then
                    LvImpuesto113 = (LvImpuesto113 / DiasBaseMaximo * DiasTotalPeriodo) - LvAcumlados.Item("IMP1").AcumuladoMensual
                Else
                    If DiasTotal + TotalDiasAcuP > DiasBaseMaximo Then
                        LvImpuesto113 = LvImpuesto113 - LvAcumlados.Item("IMP1").AcumuladoMensual
                    Else
                        LvImpuesto113 = (LvImpuesto113 / DiasProyectado) * DiasTotal
                    End If
                End If
                LvCtos.Item("IMP1").Total = LvImpuesto113

                ' A captured IMP1 takes its first non-zero capture. If all captures are zero, the
                ' calculated value stays.
                If LvCtos.Item("IMP1").Capturado = True Then
                    If LvCtos.Item("IMP1").Cap1 <> 0 Then
                        LvCtos.Item("IMP1").Total = LvCtos.Item("IMP1").Cap1
                    ElseIf LvCtos.Item("IMP1").Cap2 <> 0 Then
                        LvCtos.Item("IMP1").Total = LvCtos.Item("IMP1").Cap2
                    ElseIf LvCtos.Item("IMP1").Cap3 <> 0 Then
                        LvCtos.Item("IMP1").Total = LvCtos.Item("IMP1").Cap3
                    End If
                End If
                LvCtos.Item("SUBS").Total = 0
                'APLICAMOS EL CREDITO AL SALARIO SI LA TABLA LO PERMITE
                LvSubsidio114 = LvTabla115.CuotaFija
                If LvPeriodo.IsMesFin = True Then
                    LvSubsidio114 = LvSubsidio114 / DiasBaseMaximo * DiasTotalPeriodo - LvAcumlados.Item("CRED").AcumuladoMensual
                Else
                    If DiasTotal + TotalDiasAcuP > DiasBaseMaximo Then
                        LvSubsidio114 = LvSubsidio114 - LvAcumlados.Item("CRED").AcumuladoMensual
                    Else
                        LvSubsidio114 = (LvSubsidio114 / DiasProyectado) * DiasTotal
                    End If
                End If
                LvCtos.Item("CRED").Total = LvSubsidio114
                ' CRED is overridden by any non-zero capture even when it is not flagged
                ' Capturado, unlike IMP1.
                If LvCtos.Item("CRED").Cap1 <> 0 Then
                    LvCtos.Item("CRED").Total = LvCtos.Item("CRED").Cap1
                ElseIf LvCtos.Item("CRED").Cap2 <> 0 Then
                    LvCtos.Item("CRED").Total = LvCtos.Item("CRED").Cap2
                ElseIf LvCtos.Item("CRED").Cap3 <> 0 Then
                    LvCtos.Item("CRED").Total = LvCtos.Item("CRED").Cap3
                End If
            Else
                LvCtos.Item("IMP1").Total = 0
                LvCtos.Item("SUBS").Total = 0
                LvCtos.Item("CRED").Total = 0
            End If


            ' Same split as the table method: a positive net goes to 51, a negative one stays in
            ' 51A, and exactly zero leaves both unchanged.
            LvIsrGravado = LvCtos.Item("IMP1").Total - LvCtos.Item("CRED").Total
            If LvIsrGravado > 0 Then
                LvCtos.Item("51").Total = LvIsrGravado
                LvCtos.Item("51A").Total = 0
            ElseIf LvIsrGravado < 0 Then
                LvCtos.Item("51").Total = 0
                LvCtos.Item("51A").Total = LvIsrGravado
            End If
            ' A negative IMP1 can arise when the month's accumulated IMP1 exceeds the scaled tax.
            ' Its size is moved to 800, so −120 gives 800 = 120, and 51 and 51A are cleared even
            ' though the net was already written.
            If LvCtos.Item("IMP1").Total < 0 Then
                LvCtos.Item("800").Total = (LvCtos.Item("IMP1").Total) * -1
                LvCtos.Item("51").Total = 0
                LvCtos.Item("51A").Total = 0
            End If
            ' Captures then override. A captured 51 clears 51A, and a captured 51A, checked last,
            ' clears 51, so 51A wins when both are flagged.
            If LvCtos.Item("51").Capturado = True Then
                LvCtos.Item("51A").Total = 0
                If LvCtos.Item("51").Cap1 <> 0 Then
                    LvCtos.Item("51").Total = LvCtos.Item("51").Cap1
                Else
                    If LvCtos.Item("51").Cap2 <> 0 Then
                        LvCtos.Item("51").Total = LvCtos.Item("51").Cap2
                    ElseIf LvCtos.Item("51").Cap3 <> 0 Then
                        LvCtos.Item("51").Total = LvCtos.Item("51").Cap3
                    End If
                End If
            End If
            If LvCtos.Item("51A").Capturado = True Then
                LvCtos.Item("51").Total = 0
                If LvCtos.Item("51A").Cap1 <> 0 Then
                    LvCtos.Item("51A").Total = LvCtos.Item("51A").Cap1
                Else
                    If LvCtos.Item("51A").Cap2 <> 0 Then
                        LvCtos.Item("51A").Total = LvCtos.Item("51A").Cap2
                    ElseIf LvCtos.Item("51A").Cap3 <> 0 Then
                        LvCtos.Item("51A").Total = LvCtos.Item("51A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message uses the label d_51_ISR_ with the worker's Clave, and the exception is
            ' rethrown.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Projects the month's taxable base as this period's PGR1, plus the month's accumulated PGR1,
    ''' plus SueldoDiario for the days of later periods. It then taxes the full month and subtracts
    ''' what earlier periods already booked. Day-proportional scaling applies only at month end and,
    ''' for payroll type 6, to a negative net. Captures on PGR1, IMP1 and CRED take Cap1 only.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'La Proyeccion de Impuestos 
        Try
            With mTRABAJADOR
                Dim LvCtos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim LvPeriodo As CLS_PERIODO = mPERIODO
                Dim LvAcumlados As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim LvSueldoProyectado As Double
                Dim LvTabla113 As CLS_TABLAS_IMPUESTOS
                Dim LvTabla114 As CLS_TABLAS_IMPUESTOS
                Dim LvTabla115 As CLS_TABLAS_IMPUESTOS
                Dim LvInferior113, LvCuotaFija113, LvExedente113, LvImpuesto113 As Double
                Dim LvCuotaFija114 As Double
                Dim LvIsrGravado As Double
                'VARIABLES PARA LA PROYECCION DE IMPUESTOS
                Dim SecuenciasRestantes As Integer = LvPeriodo.SecuenciasMes - LvPeriodo.SecuenciaActual + 1
                Dim DiasDelPeriodo As Integer
                ' CInt rounds the day sums to whole days. Unlike d_51_ISPT_, absences are not
                ' removed here; DAUS is subtracted only in the later scaling steps.
                Dim DiasTotal As Integer = CInt(LvCtos.Item("DVIG").Total + LvCtos.Item("SEPD").Total + LvCtos.Item("DVAC").Total) 'SUMA DE LAS SECUENCIAS DEL MES CONTENIDAS EN EL PERIODO
                Dim DiasTotalP As Integer = CInt(DiasTotal + LvAcumlados.Item("DVIG").AcumuladoMensual + LvAcumlados.Item("SEPD").AcumuladoMensual + LvAcumlados.Item("DVAC").AcumuladoMensual) ' DIAS TOTAL + los dias de Secuencias Anterioresd del Periodo
                Dim DiasBaseMax As Integer
                Dim DiasExcedentes As Integer
                'SE VA A PROYECTAR SALARIO_ GRAVABLE PARA EL IMPUESTOS
                'NOMINA QUINCENAL
                If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1
                ' Outside payroll type 6, a period counts 7 days when Categoria is exactly SEMANAL
                ' and 15 otherwise. This compares the whole text, whereas d_51_ISPT_ checks only
                ' the first letter. Type 6 uses the period's own day total.
                If LvPeriodo.TipoNomina.ToString.Trim <> "6" Then
                    DiasDelPeriodo = IIf(LvPeriodo.Categoria = "SEMANAL", 7, 15)
                Else
                    DiasDelPeriodo = DiasTotal
                End If
                ' Days of later periods still to be earned: 0 at month end, otherwise remaining
                ' periods times period days, less the current period. For example, weekly with 3
                ' periods left gives 21 − 7 = 14.
                DiasExcedentes = IIf(LvPeriodo.IsMesFin = True, 0, SecuenciasRestantes * DiasDelPeriodo)
                If DiasExcedentes > 0 Then DiasExcedentes = DiasExcedentes - DiasDelPeriodo

                ' Base days of the month, so 2 sequences of 15 give 30. Used only in the month-end
                ' scaling.
                DiasBaseMax = LvPeriodo.SecuenciasMes * IIf(LvPeriodo.Categoria = "SEMANAL", 7, 15)

                ' A captured PGR1 replaces both Total and projection with Cap1, even if Cap1 is 0.
                ' Otherwise, 3,000 now, 3,000 accumulated and SueldoDiario 400 × 14 days give
                ' 11,600.
                If LvCtos.Item("PGR1").Capturado = True Then
                    LvCtos.Item("PGR1").Total = LvCtos.Item("PGR1").Cap1
                    LvSueldoProyectado = LvCtos.Item("PGR1").Total
                Else
                    LvSueldoProyectado = LvCtos.Item("PGR1").Total + LvAcumlados.Item("PGR1").AcumuladoMensual + (.SueldoDiario * DiasExcedentes)
                End If

                'CALCULO DE LA BASE PARA EL IMPUESTOS SEGUN LA TABAL VIGENTE
                If LvCtos.Item("PGR1").Total > 0 Then
                    ' The gate above tests this period's PGR1, not the projection. A period with
                    ' no positive pay therefore books no tax or subsidy even when earlier periods
                    ' had pay.
                    LvTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(LvSueldoProyectado)
                    LvTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(LvSueldoProyectado)
                    LvTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(LvSueldoProyectado)
                    'CALCULO DEL IMPUESTOS SEGUN LA TABAL VIGENTE
                    If LvCtos.Item("IMP1").Capturado = True Then
                        LvCtos.Item("IMP1").Total = LvCtos.Item("IMP1").Cap1
                    Else
                        LvInferior113 = LvTabla113.LimiteInferior
                        LvCuotaFija113 = LvTabla113.CuotaFija
                        LvExedente113 = LvTabla113.Excedente / 100
                        ' The month's tax on the projection, less IMP1 already booked this month,
                        ' becomes this period's IMP1. No day scaling is needed because the
                        ' projection already spans the month.
                        LvImpuesto113 = ((LvSueldoProyectado - LvInferior113) * LvExedente113) + LvCuotaFija113
                        LvCtos.Item("IMP1").Total = LvImpuesto113 - LvAcumlados.Item("IMP1").AcumuladoMensual

                    End If
                    'CALCULO DEL SUBSIDIO SEGUN LA TABL VIGENTE
                    If LvCtos.Item("CRED").Capturado = True Then
                        LvCtos.Item("CRED").Total = LvCtos.Item("CRED").Cap1
                    Else
                        LvCuotaFija114 = LvTabla115.CuotaFija
                        ' Likewise, the subsidy is table 115's CuotaFija less CRED already booked.
                        LvCtos.Item("CRED").Total = LvCuotaFija114 - LvAcumlados.Item("CRED").AcumuladoMensual
                    End If
                Else
                    LvCtos.Item("IMP1").Total = 0
                    LvCtos.Item("CRED").Total = 0
                    LvCtos.Item("SUBS").Total = 0
                End If
                'CALCULO IMPUESTO A RETENER O EN SU CASO SUBSIDIO PAGADO
                LvIsrGravado = LvCtos.Item("IMP1").Total - LvCtos.Item("CRED").Total
                ' Positive net before month end: 51 is the net less accumulated 51A, and since 51A
                ' holds negatives this raises 51, as in 500 − (−100) = 600. At month end that
                ' value is prorated by days over base days, with DAUS removed, so 600 / 30 × 28 =
                ' 560.
                If LvIsrGravado > 0 Then
                    If LvPeriodo.IsMesFin = False Then
                        LvCtos.Item("51").Total = LvIsrGravado - LvAcumlados.Item("51A").AcumuladoMensual
                    Else
                        LvCtos.Item("51").Total = ((LvIsrGravado - LvAcumlados.Item("51A").AcumuladoMensual) / DiasBaseMax) * (DiasTotalP - LvCtos.Item("DAUS").Total)
                    End If
                    LvCtos.Item("51A").Total = 0
                ElseIf LvIsrGravado < 0 Then
                    If LvPeriodo.IsMesFin = False Then
                        If LvPeriodo.TipoNomina.ToString.Trim <> "6" Then
                            LvCtos.Item("51A").Total = LvIsrGravado
                        Else
                            ' For payroll type 6 the subsidy is scaled by the share of this
                            ' period's days not absent. Example: −300 over 10 days with 2 absent
                            ' gives −240. With no days counted the net is kept whole.
                            LvCtos.Item("51A").Total = If(DiasTotal > 0, (LvIsrGravado / DiasTotal) * (DiasTotal - LvCtos.Item("DAUS").Total), LvIsrGravado)
                        End If
                    Else
                        ' The month-end subsidy is prorated the same way, so −300 / 30 × 27 =
                        ' −270.
                        LvCtos.Item("51A").Total = (LvIsrGravado / DiasBaseMax) * (DiasTotalP - LvCtos.Item("DAUS").Total)
                    End If
                    LvCtos.Item("51").Total = 0
                End If
                ' A captured 51 replaces the calculation with its first non-zero capture and then
                ' clears 51A. A net of exactly zero leaves both totals untouched before these
                ' checks.
                If LvCtos.Item("51").Capturado = True Then
                    If LvCtos.Item("51").Cap1 <> 0 Then
                        LvCtos.Item("51").Total = LvCtos.Item("51").Cap1
                    Else
                        If LvCtos.Item("51").Cap2 <> 0 Then
                            LvCtos.Item("51").Total = LvCtos.Item("51").Cap2
                        ElseIf LvCtos.Item("51").Cap3 <> 0 Then
                            LvCtos.Item("51").Total = LvCtos.Item("51").Cap3
                        End If
                    End If
                    LvCtos.Item("51A").Total = 0
                End If
                ' Checked last, so a captured 51A wins over a captured 51 and leaves 51 at 0.
                If LvCtos.Item("51A").Capturado = True Then
                    If LvCtos.Item("51A").Cap1 <> 0 Then
                        LvCtos.Item("51A").Total = LvCtos.Item("51A").Cap1
                    Else
                        If LvCtos.Item("51A").Cap2 <> 0 Then
                            LvCtos.Item("51A").Total = LvCtos.Item("51A").Cap2
                        ElseIf LvCtos.Item("51A").Cap3 <> 0 Then
                            LvCtos.Item("51A").Total = LvCtos.Item("51A").Cap3
                        End If
                    End If
                    LvCtos.Item("51").Total = 0
                End If
            End With

        Catch ex As Exception
            ' The exception is rethrown after the message, so callers see the failure.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try

    End Function


#End Region

End Class
