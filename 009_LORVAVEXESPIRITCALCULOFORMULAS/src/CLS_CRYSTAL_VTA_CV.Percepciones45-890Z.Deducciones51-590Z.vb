' Computes per-worker concept amounts for one period by reading and writing entries of a shared
' concept collection keyed by code, with the results stored in each entry's Total, Exento and
' Gravado instead of being returned. Each method takes the worker, the period and the
' current-period collection, and some also take a second collection whose AcumuladoMensual values
' hold what was already accumulated in the month. Several methods build running bases: 45 adds to
' PSGR, and 50 and 56B add to PGR1, so they must run before d_51_ISPT_ or d_51_ISPT_Proyecta,
' which turn those bases into IMP1, CRED, 51 and 51A through the CLS_TABLAS_IMPUESTOS tables.
' d_51x reads 08A, 31, EX31 and 31A, so those must already hold their totals. Captured entries
' (Capturado, Cap1 to Cap3) override computed values throughout, and every method only shows a
' message box on an exception, so totals written before the failure stay in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Computes Total and Exento for concept 45, mirrors the exempt part into 49 and EX49, and adds
    ''' the non-exempt remainder to PSGR. The amount is either captured (Cap1) or, for "S" periods,
    ''' derived from gPARAMS02 by worker category. mTIEMPoEXTRA, mSALDOS and mANUALES are accepted
    ''' but only mANUALES is read.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With Me
                Dim mCon As CLS_PERIODO = mPERIODO
                Dim mUSUARIO As CLS_TRABAJADORc = mTRABAJADOR
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim ValorReferencia As Double
                Dim vCompara1 As Double

                Dim vNumDias As Double

                Dim Valor_Exento As Double

                Dim ValorTotal As Double


                ' AplicaUma is compared as the string "SI" here, while Exento_UMA on the next line
                ' is a Boolean. The two can pick different references, so the overall cap
                ' (vNumDias) and the exemption cap (vCompara1) may rest on different daily values.
                ' IIf evaluates both branches before choosing.
                ValorReferencia = IIf(COLECCION("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim ValorReferencia_2 As Double
                ValorReferencia_2 = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' Monthly cap on the amount itself: 30 times the daily reference, e.g. a reference
                ' of 100 gives 3000.
                vNumDias = ValorReferencia * 30


                vCompara1 = ValorReferencia_2 * 30

                ' The exemption cap is reduced by whatever EX49 already exempted earlier in the
                ' month and floored at zero. For example, a cap of 3000 with 2200 already exempt
                ' leaves 800, and 3500 already exempt leaves 0.
                vCompara1 = vCompara1 - cMANUALES("EX49").AcumuladoMensual

                vCompara1 = IIf(vCompara1 <= 0, 0, vCompara1)


                'Se Aplica en la primera quincena 3500
                If COLECCION("45").Capturado = True Then
                    ' A captured amount is taken as is and only the exempt part is limited. It is
                    ' not checked against vNumDias.
                    ValorTotal = COLECCION("45").Cap1

                    If ValorTotal > vCompara1 Then
                        Valor_Exento = vCompara1
                    Else
                        Valor_Exento = ValorTotal
                    End If

                Else
                    ' Without a capture, nothing is produced unless the period category starts
                    ' with "S", so ValorTotal stays 0 and the block at the end is skipped.
                    Valor_Exento = 0


                    If Mid(mCon.Categoria, 1, 1) = "S" Then
                        ' CategoriaFactor "S" selects ValesDespensaSc and any other value selects
                        ' ValesDespensaCc. The monthly value is then scaled to seven days, e.g.
                        ' 3000 / 30 * 7 = 700.
                        ValorTotal = IIf(mTRABAJADOR.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc)
                        ValorTotal = ValorTotal / 30 * 7
                        ' The seven-day amount is capped at the monthly reference amount, and the
                        ' exempt part is then the smaller of that amount and the remaining
                        ' exemption room.
                        If ValorTotal > vNumDias Then
                            ValorTotal = vNumDias
                        End If
                        If ValorTotal > vCompara1 Then
                            Valor_Exento = vCompara1
                        Else
                            Valor_Exento = ValorTotal
                        End If

                        ' At month end, the month's accumulated 45 plus this call's amount is
                        ' compared with the monthly exemption base. With a daily value of 100,
                        ' 2500 accumulated plus 700 gives 3200, and 200 goes to PSGR here in
                        ' addition to the addition made below.
                        If mCon.IsMesFin = True Then
                            ' ValorTotal holds this call's amount; mCONCEPTOS("45").Total is
                            ' assigned further down.
                            Dim vMonto = cMANUALES("45").AcumuladoMensual + ValorTotal

                            If vMonto > ValorReferencia_2 * 30 Then
                                mCONCEPTOS("PSGR").Total += vMonto - ValorReferencia_2 * 30
                            End If

                        End If


                    End If

                End If

                ' Totals are written only for a positive amount. With zero, the entries for 45, 49
                ' and EX49 keep whatever they held before this call.
                If ValorTotal > 0 Then

                    mCONCEPTOS("45").Total = ValorTotal
                    mCONCEPTOS("45").Exento = Valor_Exento

                    mCONCEPTOS("49").Total = Valor_Exento
                    mCONCEPTOS("EX49").Total = Valor_Exento

                    ' PSGR accumulates across calls with +=, so it must be reset elsewhere before
                    ' each run. For example, Total 700 with Exento 500 adds 200.
                    mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento

                End If
            End With
        Catch ex As Exception
            ' Any exception leaves the entries written before it and only reports the worker key.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A as a day-proportional share of a captured monthly value, with no exempt
    ''' part. Only mCONCEPTOS, mANUALES and mPERIODO are read from the parameters.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mUSUARIO As CLS_TRABAJADORc = mTRABAJADOR
                Dim cMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim cPERIODOS As CLS_PERIODO = mPERIODO

                Dim ValorReferencia As Double

                Dim vNumDiasMes As Double
                Dim vTotalDias As Double
                Dim vTotalDiasManual As Double


                'Limpiamos las variables a calcular
                mCONCEPTOS("45A").Total = 0


                mUSUARIO.LoadKardexBasico()

                vNumDiasMes = System.DateTime.DaysInMonth(Year(cPERIODOS.FechaInicial), Month(cPERIODOS.FechaInicial))
                ' Days this period are the sum of the DNOM, DIASO and DPEND totals, and they drive
                ' the proration below.
                vTotalDias = COLECCION("DNOM").Total + COLECCION("DIASO").Total + COLECCION("DPEND").Total
                vTotalDiasManual = cMANUALES("DNOM").AcumuladoMensual + cMANUALES("DIASO").AcumuladoMensual + cMANUALES("DPEND").AcumuladoMensual


                'Obtiene el Valor de Referencia
                ValorReferencia = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'Se Aplica en la primera quincena 3500
                If mCONCEPTOS("45A").Capturado = True Then

                    'Obtiene el Total para calcular el exento
                    If mUSUARIO.CategoriaFactor.Trim = "C" Then
                        ' Cap1 is treated as a 30-day amount and prorated to the days worked. For
                        ' example, Cap1 900 with 15 days gives 450. Both category branches use the
                        ' same formula.
                        COLECCION("45A").Total = (COLECCION("45A").Cap1 / 30) * vTotalDias
                    Else
                        COLECCION("45A").Total = (COLECCION("45A").Cap1 / 30) * vTotalDias
                    End If

                End If

                'Obtiene el Exento
                COLECCION("45A").Exento = 0
                ' When 45A is not captured, Total stays at the zero set at the start, so Gravado
                ' is zero as well.
                COLECCION("45A").Gravado = COLECCION("45A").Total - COLECCION("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 from the first nonzero capture, then splits it into taxed or exempt
    ''' according to gPARAMS02.Subsidio_Incap. A value of 0 skips the concept entirely.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mUSUARIO As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If COLECCION("46").Cap1 <> 0 Then
                        ' Cap1 is multiplied by 40% of the daily salary, e.g. a daily salary of
                        ' 500 with Cap1 3 gives 500 * 0.4 * 3 = 600. Cap2 uses the full daily
                        ' salary, and Cap3 is a fixed amount.
                        COLECCION("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * COLECCION("46").Cap1
                    ElseIf COLECCION("46").Cap2 <> 0 Then
                        COLECCION("46").Total = mTRABAJADOR.SueldoDiario * COLECCION("46").Cap2
                    ElseIf COLECCION("46").Cap3 <> 0 Then
                        COLECCION("46").Total = COLECCION("46").Cap3
                    End If

                    ' A mode of 1 makes the whole amount taxed and 2 makes it exempt. Any other
                    ' nonzero mode sets Total but leaves Exento and Gravado unchanged.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        COLECCION("46").Exento = 0
                        COLECCION("46").Gravado = COLECCION("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        COLECCION("46").Exento = COLECCION("46").Total
                        COLECCION("46").Gravado = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Sets concept 50 from the first nonzero of Cap1, Cap2 and Cap3 and adds it in full to the
    ''' taxable base PGR1. If all three are zero, Total keeps its previous value, and that value is
    ''' still added.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If COLECCION("50").Cap1 <> 0 Then
                    COLECCION("50").Total = COLECCION("50").Cap1
                ElseIf COLECCION("50").Cap2 <> 0 Then
                    COLECCION("50").Total = COLECCION("50").Cap2
                ElseIf COLECCION("50").Cap3 <> 0 Then
                    COLECCION("50").Total = COLECCION("50").Cap3
                End If

                ' Runs with +=, so calling this twice in one run adds the amount to PGR1 twice.
                COLECCION("PGR1").Total += COLECCION("50").Total

                COLECCION("50").Exento = 0
                COLECCION("50").Gravado = COLECCION("50").Total - COLECCION("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 50 but for 56B: the first nonzero capture becomes Total, the full
    ''' amount joins PGR1, and nothing is exempt.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                If COLECCION("56B").Cap1 <> 0 Then
                    COLECCION("56B").Total = COLECCION("56B").Cap1
                ElseIf COLECCION("56B").Cap2 <> 0 Then
                    COLECCION("56B").Total = COLECCION("56B").Cap2
                ElseIf COLECCION("56B").Cap3 <> 0 Then
                    COLECCION("56B").Total = COLECCION("56B").Cap3
                End If

                'Se Inyectan en la Percepcion Gravable
                COLECCION("PGR1").Total += COLECCION("56B").Total

                'Calcula el Excento e Gravable
                COLECCION("56B").Exento = 0
                COLECCION("56B").Gravado = COLECCION("56B").Total - COLECCION("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS EXTRAS"

    ''' <summary>
    ''' Copies Cap1 into 890Z only when the concept is captured. Otherwise its Total is left
    ''' untouched, and no base is updated.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If COLECCION("890Z").Capturado = True Then
                    COLECCION("890Z").Total = COLECCION("890Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Deduction counterpart of 890Z: a captured 590Z takes Cap1, and otherwise it keeps its
    ''' current Total.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If COLECCION("590Z").Capturado = True Then
                    COLECCION("590Z").Total = COLECCION("590Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes deduction 51B as the extra tax attributable to entries 08A, 31 and 31A when their
    ''' Reglamento is 86. For each one, the tax table result at monthly salary plus the amount
    ''' spread over 30.4 days is compared with the result at monthly salary alone. A captured 51B
    ''' bypasses all of this.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' tabla_OBT holds the ISPT for the base monthly salary and is computed once. tabla_OBT_1
        ' is recalculated for each concept, so each delta is measured against the same base.
        Dim tabla_OBT As New CLS_IMPUESTOS
        Dim tabla_OBT_1 As New CLS_IMPUESTOS
        Dim tabla_OBT_2 As New CLS_IMPUESTOS

        Try
            With Me
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim vNumDiasMes As Double
                vNumDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                ' Monthly salary is fixed at 30 daily salaries regardless of the month length.
                Dim vSueldoMensual As Double = mTRABAJADOR.SueldoDiario * 30

                Dim vMontoPTU As Double
                Dim vMontoPTU_Obtenido As Double

                Dim cPTU As Double
                Dim vFactor As Double
                Dim vDeltaGravado As Double
                Dim DiasMes As Double
                Dim Alfa As Double

                vMontoPTU = 0

                vMontoPTU_Obtenido = 0

                'Calcula la tabla origen
                tabla_OBT.CalculoReglamento113SinSubsEmp_(vSueldoMensual)

                If COLECCION("51B").Capturado = True Then

                    COLECCION("51B").Total = COLECCION("51B").Cap1

                Else

                    If COLECCION("08A").Reglamento = 86 Then

                        cPTU = COLECCION("08A").Total

                        ' The amount is converted to its monthly equivalent over a 30.4-day month,
                        ' e.g. 3650 / 365 * 30.4 = 304.
                        DiasMes = (cPTU / 365) * 30.4

                        Alfa = vSueldoMensual + DiasMes

                        'Lee los Datos con el Que Obtiene PTU
                        tabla_OBT_1.CalculoReglamento113SinSubsEmp_(Alfa)

                        'Obtiene el delta Gravado, el Anterior para el Mensual
                        vDeltaGravado = tabla_OBT_1.ISPT - tabla_OBT.ISPT

                        '2020-Agosto-07
                        'Evita dividirente 0
                        If DiasMes <> 0 Then
                            ' The factor is the tax increase per unit of monthly equivalent. With
                            ' a daily salary of 300 (monthly 9000), 3650 gives 304, and an ISPT
                            ' rise of 60 between 9000 and 9304 gives a factor of about 0.197, so
                            ' 3650 * 0.197 ≈ 720.
                            vFactor = vDeltaGravado / DiasMes
                            'Aplica el Porcentaje Obtenido sobre el Valor
                            vMontoPTU_Obtenido = cPTU * vFactor
                        Else
                            vMontoPTU_Obtenido = 0
                        End If

                    Else
                        vMontoPTU_Obtenido = 0
                    End If


                    If COLECCION("31").Reglamento = 86 Then

                        ' For 31, only the part not covered by EX31 is used. Its result, and that
                        ' of 31A, is added to vMontoPTU, while the 08A result is held separately
                        ' in vMontoPTU_Obtenido.
                        cPTU = COLECCION("31").Total - COLECCION("EX31").Total

                        DiasMes = (cPTU / 365) * 30.4

                        Alfa = vSueldoMensual + DiasMes

                        'Lee los Datos con el Que Obtiene PTU
                        tabla_OBT_1.CalculoReglamento113SinSubsEmp_(Alfa)

                        'Obtiene el delta Gravado, el Anterior para el Mensual
                        vDeltaGravado = tabla_OBT_1.ISPT - tabla_OBT.ISPT

                        '2020-Agosto-07
                        'Evita dividirente 0
                        If DiasMes <> 0 Then
                            vFactor = vDeltaGravado / DiasMes
                            'Aplica el Porcentaje Obtenido sobre el Valor
                            vMontoPTU += cPTU * vFactor
                        Else
                            vMontoPTU += 0
                        End If

                    Else
                        vMontoPTU += 0
                    End If

                    If COLECCION("31A").Reglamento = 86 Then

                        'Mantiene la Misma Formula a Calcular
                        cPTU = COLECCION("31A").Total

                        DiasMes = (cPTU / 365) * 30.4

                        Alfa = vSueldoMensual + DiasMes

                        'Lee los Datos con el Que Obtiene PTU
                        tabla_OBT_1.CalculoReglamento113SinSubsEmp_(Alfa)

                        'Obtiene el delta Gravado, el Anterior para el Mensual
                        vDeltaGravado = tabla_OBT_1.ISPT - tabla_OBT.ISPT

                        '2020-Agosto-07
                        'Evita dividirente 0
                        If DiasMes <> 0 Then
                            vFactor = vDeltaGravado / DiasMes
                            'Aplica el Porcentaje Obtenido sobre el Valor
                            vMontoPTU += cPTU * vFactor
                        Else
                            vMontoPTU += 0
                        End If

                    Else
                        vMontoPTU += 0
                    End If

                    ' The two partial results are summed and any negative total is floored at
                    ' zero.
                    COLECCION("51B").Total = vMontoPTU + vMontoPTU_Obtenido

                    If COLECCION("51B").Total < 0 Then
                        COLECCION("51B").Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    'Se Agrego por separado la llamada para no brear 09 ENE 2015
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the period tax IMP1 and credit CRED from PGR1 plus PSGR, then nets them into 51
    ''' (amount due) or 51A (negative balance). At month end it settles against the month's
    ''' accumulated values, and otherwise it projects the period to gPARAMS02.DiasProyecta days and
    ''' prorates back. PERC, DINCAP and the worker's Aplica_Dev_ISR add a month-end adjustment, and
    ''' captures override the results at several points.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With Me
                Dim mUSUARIO As CLS_TRABAJADORc = mTRABAJADOR
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cPERIODOS As CLS_PERIODO = mPERIODO
                Dim cMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim vDiasProyectar As Double
                vDiasProyectar = gPARAMS02.DiasProyecta


                Dim vAcumuladoDias As Double
                Dim vAcumuladoDiasManual As Double

                ' Period days are DVIG + SEPD + DPEND + DVAC + DIASC minus DAUS. They are the
                ' divisor of the projection and the multiplier of the proration below, and a zero
                ' or negative count makes the taxable base zero.
                vAcumuladoDias = COLECCION("DVIG").Total + COLECCION("SEPD").Total + COLECCION("DPEND").Total + COLECCION("DVAC").Total + COLECCION("DIASC").Total
                vAcumuladoDias = vAcumuladoDias - COLECCION("DAUS").Total

                vAcumuladoDiasManual = cMANUALES("DVIG").AcumuladoMensual + cMANUALES("SEPD").AcumuladoMensual + cMANUALES("DPEND").AcumuladoMensual + cMANUALES("DVAC").AcumuladoMensual + cMANUALES("DIASC").AcumuladoMensual
                vAcumuladoDiasManual = vAcumuladoDiasManual - cMANUALES("DAUS").AcumuladoMensual


                Dim vTotalGravable_Periodo As Double

                Dim vLimiteInferior As Double
                Dim vCuotaFija As Double
                Dim vExcedente As Double
                Dim vImpuesto As Double

                Dim vSubsidio As Double

                Dim vResultado As Double

                '2019-Julio-01
                If COLECCION("PGR1").Total + COLECCION("PSGR").Total > 0 Then

                    If cPERIODOS.IsMesFin = True Then
                        ' At month end, the base is the whole month's income: the accumulated
                        ' amounts plus the current ones for both PGR1 and PSGR.
                        vTotalGravable_Periodo = IIf(vAcumuladoDias > 0, cMANUALES("PGR1").AcumuladoMensual + COLECCION("PGR1").Total + cMANUALES("PSGR").AcumuladoMensual + COLECCION("PSGR").Total, 0)
                    Else
                        'Cambio Agos 2021
                        vTotalGravable_Periodo = IIf(vAcumuladoDias > 0, ((cMANUALES("PGR1").AcumuladoMensual + COLECCION("PGR1").Total + cMANUALES("PSGR").AcumuladoMensual + COLECCION("PSGR").Total) / vAcumuladoDias) * vDiasProyectar, 0)

                    End If

                    'Obtiene el Importe de la Retención
                    '2020-Agosto-04
                    '1) Si Esix CAP1, lo usamos en Tabla 115 y concepto 53 registro 98
                    If COLECCION("PGR1").Cap1 <> 0 Then
                        COLECCION("PGR1").Total = COLECCION("PGR1").Cap1 : vTotalGravable_Periodo = COLECCION("PGR1").Total
                    '2) Si ESCAPT 2
                    ElseIf COLECCION("PGR1").Cap2 <> 0 Then
                        COLECCION("PGR1").Total = COLECCION("PGR1").Cap2 : vTotalGravable_Periodo = COLECCION("PGR1").Total
                    '3) Si ESCAPT 3
                    ElseIf COLECCION("PGR1").Cap3 <> 0 Then
                        COLECCION("PGR1").Total = COLECCION("PGR1").Cap3 : vTotalGravable_Periodo = COLECCION("PGR1").Total
                    End If

                    'Obtiene el Importe de la Retención
                    Dim tabla_Impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vTotalGravable_Periodo)
                    Dim tabla_Subsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vTotalGravable_Periodo)
                    Dim tabla_Subsidio_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vTotalGravable_Periodo)

                    vLimiteInferior = tabla_Impuestos.LimiteInferior
                    vCuotaFija = tabla_Impuestos.CuotaFija
                    vExcedente = tabla_Impuestos.Excedente / 100

                    ' Tax is the bracket's fixed fee plus its percentage applied to the excess
                    ' over the lower limit. For example, a base of 10000 with a limit of 8000, a
                    ' rate of 20 and a fee of 500 gives 2000 * 0.2 + 500 = 900.
                    vImpuesto = ((vTotalGravable_Periodo - vLimiteInferior) * vExcedente) + vCuotaFija

                    If cPERIODOS.IsMesFin = True Then

                        ' At month end, the tax already withheld this month is subtracted, so the
                        ' result is only what remains and can be negative. Otherwise the projected
                        ' tax is scaled back to this period's days, e.g. 900 / 30 * 15 = 450.
                        vImpuesto = vImpuesto - cMANUALES("IMP1").AcumuladoMensual

                    Else

                        vImpuesto = (vImpuesto / vDiasProyectar) * vAcumuladoDias

                    End If

                    COLECCION("IMP1").Total = vImpuesto

                    'Checa Los Conceptos Capturados
                    If COLECCION("IMP1").Capturado = True Then
                        ' A captured IMP1 replaces the computed tax with Cap1.
                        COLECCION("IMP1").Total = COLECCION("IMP1").Cap1
                    End If


                    '2020-Marzo-16
                    'Subsidio al Empleo no se usa
                    COLECCION("SUBS").Total = 0

                    vSubsidio = tabla_Subsidio_113.CuotaFija

                    If cPERIODOS.IsMesFin = True Then

                        ' At month end, the credit already granted is subtracted and the rest is
                        ' scaled by period days over cPERIODOS.Dias. For example, 400 minus 150
                        ' leaves 250, and 15 days over 15 gives 250.
                        vSubsidio = vSubsidio - cMANUALES("CRED").AcumuladoMensual

                        vSubsidio = vSubsidio / cPERIODOS.Dias * vAcumuladoDias

                    Else
                        ' Outside month end, the credit is prorated like the tax: CuotaFija /
                        ' DiasProyecta * period days.
                        vSubsidio = (vSubsidio / vDiasProyectar) * vAcumuladoDias
                    End If

                    COLECCION("CRED").Total = vSubsidio

                    If COLECCION("CRED").Capturado = True Then
                        COLECCION("CRED").Total = COLECCION("CRED").Cap1
                    End If

                Else

                    COLECCION("IMP1").Total = 0
                    COLECCION("SUBS").Total = 0
                    COLECCION("CRED").Total = 0

                End If


                ' A positive net goes to 51, and a negative one goes to 51A as a negative number.
                ' An exact zero leaves both entries with their previous values.
                vResultado = COLECCION("IMP1").Total - COLECCION("CRED").Total

                If vResultado > 0 Then

                    COLECCION("51").Total = vResultado
                    COLECCION("51A").Total = 0

                Else
                    'Cancela la Percepcion, Anula todo
                    'Asume que es a Favor
                    If vResultado < 0 Then
                        COLECCION("51").Total = 0
                        COLECCION("51A").Total = vResultado
                    End If
                End If

                '2020-Abril-14
                If cPERIODOS.IsMesFin = True And COLECCION("PERC").Total > 0 Then

                    Dim NumDiasMes As Integer

                    NumDiasMes = System.DateTime.DaysInMonth(Year(cPERIODOS.FechaInicial), Month(cPERIODOS.FechaInicial))

                    Dim NumDias As Double = 0.0

                    'Total de los Dias Ordinarios Proporcional a los Dias De Inasistencias y Ordinarios
                    NumDias = NumDias + COLECCION("DVIG").Total + COLECCION("SEPD").Total + COLECCION("DPEND").Total + COLECCION("DVAC").Total
                    NumDias = NumDias - (COLECCION("DAUS").Total + IIf(COLECCION("DINCAP").Total < 0, COLECCION("DINCAP").Total * -1, COLECCION("DINCAP").Total))


                    NumDias = NumDias + cMANUALES("DVIG").AcumuladoMensual + cMANUALES("SEPD").AcumuladoMensual + cMANUALES("DPEND").AcumuladoMensual + cMANUALES("DVAC").AcumuladoMensual
                    NumDias = NumDias - (cMANUALES("DAUS").AcumuladoMensual + IIf(cMANUALES("DINCAP").AcumuladoMensual < 0, cMANUALES("DINCAP").AcumuladoMensual * -1, cMANUALES("DINCAP").AcumuladoMensual))


                    '31-Julio-2014
                    'Para las Clientes Nuevas -  puede que sea haga a Reversa
                    If mUSUARIO.Aplica_Dev_ISR = True And COLECCION("IMP1").Total < 0 Then
                        COLECCION("800").Total = COLECCION("IMP1").Total * -1
                        COLECCION("51").Total = 0
                        COLECCION("51A").Total = (COLECCION("CRED").Total / NumDiasMes * NumDias) * -1

                        '2020-Mayo-19
                        'Anula Si no Tiene Percepciones 
                        If COLECCION("PERC").Total <= 0 Then
                            COLECCION("IMP1").Total = 0 : COLECCION("CRED").Total = 0 : COLECCION("800").Total = 0
                        End If

                        '31-Julio-2014
                        'Para las Clientes Nuevas
                    ElseIf mUSUARIO.Aplica_Dev_ISR = False And COLECCION("IMP1").Total < 0 Then
                        COLECCION("IMP1").Total = 0
                        COLECCION("CRED").Total = 0
                        COLECCION("51").Total = 0
                        COLECCION("51A").Total = 0
                    End If

                End If

                'Checa Los Conceptos Capturados  
                If COLECCION("51").Capturado = True Then
                    COLECCION("51").Total = COLECCION("51").Cap1
                    COLECCION("51A").Total = 0
                End If

                If COLECCION("51A").Capturado = True Then
                    COLECCION("51").Total = 0
                    COLECCION("51A").Total = COLECCION("51A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the monthly tax over the month's remaining payment sequences. It projects the
    ''' current PGR1 over those sequences, adds what was accumulated, subtracts the tax and credit
    ''' already applied, and divides the remainder evenly. PSGR plays no part here.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With Me
                Dim mUSUARIO As CLS_TRABAJADORc = mTRABAJADOR
                Dim COLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cPERIODOS As CLS_PERIODO = mPERIODO
                Dim cMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim vTotalGravable_Periodo As Double

                Dim vLimiteInferior As Double
                Dim vCuotaFija As Double
                Dim vExcedente As Double
                Dim vImpuesto As Double

                Dim vSubsidio As Double

                Dim vResultado As Double
                ' Remaining sequences include the current one. With SecuenciasMes 2, sequence 1
                ' gives 2 and sequence 2 gives 1, and anything past the end is clamped to 1 to
                ' keep the divisions below valid.
                Dim vSecuencias As Integer = cPERIODOS.SecuenciasMes - cPERIODOS.SecuenciaActual + 1

                If vSecuencias <= 0 Then vSecuencias = 1

                '27-Junio-2016
                If COLECCION("PGR1").Capturado = True Then
                    COLECCION("PGR1").Total = COLECCION("PGR1").Cap1
                    vTotalGravable_Periodo = COLECCION("PGR1").Total
                Else
                    ' For example, a current PGR1 of 5000 with 2 remaining sequences and nothing
                    ' accumulated gives a monthly base of 10000.
                    vTotalGravable_Periodo = (COLECCION("PGR1").Total * vSecuencias) + cMANUALES("PGR1").AcumuladoMensual
                End If

                If COLECCION("PGR1").Total > 0 Then
                    'Obtiene el Importe de la Retención

                    Dim tabla_Impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vTotalGravable_Periodo)
                    Dim tabla_Subsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vTotalGravable_Periodo)
                    Dim tabla_Subsidio_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vTotalGravable_Periodo)

                    If COLECCION("IMP1").Capturado = True Then
                        COLECCION("IMP1").Total = COLECCION("IMP1").Cap1
                    Else
                        vLimiteInferior = tabla_Impuestos.LimiteInferior
                        vCuotaFija = tabla_Impuestos.CuotaFija
                        vExcedente = tabla_Impuestos.Excedente / 100

                        vImpuesto = ((vTotalGravable_Periodo - vLimiteInferior) * vExcedente) + vCuotaFija

                        ' The monthly tax minus what was already withheld this month. For example,
                        ' 900 minus 300 leaves 600.
                        COLECCION("IMP1").Total = vImpuesto - cMANUALES("IMP1").AcumuladoMensual

                    End If

                    'Checa Los Conceptos Capturados
                    If COLECCION("CRED").Capturado = True Then
                        COLECCION("CRED").Total = COLECCION("CRED").Cap1
                    Else
                        vSubsidio = tabla_Subsidio_115.CuotaFija
                        ' The credit is the CuotaFija of the 115 table row for the base, minus the
                        ' credit already given this month.
                        COLECCION("CRED").Total = vSubsidio - cMANUALES("CRED").AcumuladoMensual
                    End If

                    ' The remainder is split across the remaining sequences, e.g. 600 / 2 = 300
                    ' this period. Captured IMP1 and CRED values are divided as well.
                    COLECCION("IMP1").Total = COLECCION("IMP1").Total / vSecuencias
                    COLECCION("CRED").Total = COLECCION("CRED").Total / vSecuencias

                End If

                'Si no tiene la Percepcion Gravable no hay Calculo de ISR
                If COLECCION("PGR1").Total <= 0 Then
                    COLECCION("IMP1").Total = 0
                    COLECCION("CRED").Total = 0
                    COLECCION("SUBS").Total = 0
                End If

                ' Same netting as d_51_ISPT_: a positive net goes to 51, a negative one to 51A,
                ' and zero leaves both unchanged.
                vResultado = COLECCION("IMP1").Total - COLECCION("CRED").Total

                If vResultado > 0 Then

                    COLECCION("51").Total = vResultado
                    COLECCION("51A").Total = 0

                Else
                    'Cancela la Percepcion, Anula todo
                    'Asume que es a Favor
                    If vResultado < 0 Then
                        COLECCION("51").Total = 0
                        COLECCION("51A").Total = vResultado
                    End If
                End If

                'Checa Los Conceptos Capturados  
                If COLECCION("51").Capturado = True Then
                    'Aplica la Validacion Para que el Concepto puede tener Cero
                    If COLECCION("51").Cap1 <> 0 Then
                        COLECCION("51").Total = COLECCION("51").Cap1
                    ElseIf COLECCION("51").Cap2 <> 0 Then
                        COLECCION("51").Total = COLECCION("51").Cap2
                    ElseIf COLECCION("51").Cap3 <> 0 Then
                        COLECCION("51").Total = COLECCION("51").Cap3
                    End If
                    COLECCION("51A").Total = 0
                End If

                ' Checked after 51, so when both are captured, 51A takes its first nonzero Cap
                ' value and 51 ends at zero.
                If COLECCION("51A").Capturado = True Then
                    'Aplica la Validacion Para que el Concepto puede tener Cero
                    If COLECCION("51A").Cap1 <> 0 Then
                        COLECCION("51A").Total = COLECCION("51A").Cap1
                    ElseIf COLECCION("51A").Cap2 <> 0 Then
                        COLECCION("51A").Total = COLECCION("51A").Cap2
                    ElseIf COLECCION("51A").Cap3 <> 0 Then
                        COLECCION("51A").Total = COLECCION("51A").Cap3
                    End If
                    COLECCION("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion through unchanged
    ''' along with the accumulated collection.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


#End Region

End Class
