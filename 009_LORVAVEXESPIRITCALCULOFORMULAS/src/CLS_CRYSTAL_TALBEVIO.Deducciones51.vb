' Computes the 51-family withholding concepts for one worker and period by reading and overwriting
' totals in a shared concept collection keyed by code strings such as PGR1, IMP1, CRED, SUBS, 51
' and 51A. The two main tax methods look up bracket rows from CLS_TABLAS_IMPUESTOS for a monthly
' gross amount, derive tax and credit from those rows, and put the net result in 51 when positive
' or in 51A when negative. The regulation methods compute extra tax through CLS_IMPUESTOS, and
' most of the other methods copy captured values (Capturado with Cap1, Cap2, Cap3), which take
' priority over computed ones. Several methods write the same concept, such as 51B, 51C, 51D and
' 51E, so whichever runs last decides its total, and d_51F_IVA_RETENIDO_ depends on the 51J total.
' Each method catches its own exceptions and reports them in a message box, so a failure leaves
' the collection partly updated and does not stop the caller.
Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Projects tax over the periods still left in the month. The gross base is the current PGR1
    ''' total times the periods left, plus what the annual collection has already accumulated for
    ''' the month. The month's tax and credit are found for that base, the amounts already withheld
    ''' this month are subtracted, and the remainder is spread evenly over the periods left.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim xTRABAJADOR As CLS_TRABAJADORc
        With mTRABAJADOR
            Try
                ' The catch handler reads xTRABAJADOR.Clave, so this assignment has to stay the
                ' first statement in the Try.
                xTRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim xPERIODO As CLS_PERIODO = mPERIODO
                Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mISPT As Double
                Dim mCreditoE As Double
                Dim mPeriodosFaltantes As Integer
                Dim mPercepGravado As Double
                Dim mTablas113 As CLS_TABLAS_IMPUESTOS
                Dim mTablas115 As CLS_TABLAS_IMPUESTOS

                ' Periods left, counting the current one. For example, SecuenciasMes 4 and
                ' SecuenciaActual 2 give 3. A current sequence past the month end gives zero or
                ' less, which is raised to 1 so the divisions further down never divide by zero.
                mPeriodosFaltantes = xPERIODO.SecuenciasMes - xPERIODO.SecuenciaActual + 1
                If mPeriodosFaltantes <= 0 Then
                    mPeriodosFaltantes = 1
                End If

                ' A captured PGR1 replaces the whole base: Cap1 is used as the month's gravado as
                ' it is, with no projection and no accumulated amount added. Otherwise, for
                ' example, a total of 5000 with 3 periods left and 4000 accumulated gives 19000.
                If CONCEPTOS("PGR1").Capturado Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    mPercepGravado = CONCEPTOS("PGR1").Total
                Else
                    mPercepGravado = (CONCEPTOS("PGR1").Total * mPeriodosFaltantes) + Anuales("PGR1").AcumuladoMensual
                End If

                ' The test uses the current period's PGR1 total, not the projected base. A zero or
                ' negative total skips the tables entirely and zeroes IMP1, CRED and SUBS.
                If CONCEPTOS("PGR1").Total > 0 Then
                    mTablas113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepGravado)
                    Dim mTablas114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepGravado)
                    mTablas115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepGravado)

                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    Else
                        ' Tax is (base minus lower limit) times the excedente percentage divided
                        ' by 100, plus the fixed fee of the 113 row, less the IMP1 already
                        ' accumulated this month. For example, with base 19000, limit 15000,
                        ' excedente 20 and fee 1500 the tax is 2300; with 1000 accumulated, IMP1
                        ' becomes 1300 before the division below.
                        mLimiteInferior = mTablas113.LimiteInferior               'TABLA 1.1. DE LA LEY DE ING. 2021
                        mCuotaFija = mTablas113.CuotaFija
                        mExcedente = mTablas113.Excedente / 100
                        mISPT = (mPercepGravado - mLimiteInferior) * mExcedente + mCuotaFija
                        CONCEPTOS("IMP1").Total = (mISPT - Anuales("IMP1").AcumuladoMensual)
                    End If


                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    Else
                        ' The credit is only the fixed fee of the 115 row, less the CRED already
                        ' accumulated this month.
                        mCreditoE = mTablas115.CuotaFija
                        CONCEPTOS("CRED").Total = mCreditoE - Anuales("CRED").AcumuladoMensual
                    End If

                    ' This division runs after both capture branches, so captured IMP1 and CRED
                    ' amounts are also divided by the periods left. Continuing the example, 1300
                    ' over 3 periods gives about 433.33.
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / mPeriodosFaltantes
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / mPeriodosFaltantes

                Else
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                End If

                'PONEMOS EL RESULTADO FINAL EN EL CONCEPTO CORRESPONDIENTE A FAVOR O CONTRA
                Dim mImpuesto As Double = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                ' A positive net goes to 51 and a negative net goes to 51A, keeping its sign. A
                ' net of exactly zero leaves both totals as they were.
                If mImpuesto > 0 Then
                    CONCEPTOS("51").Total = mImpuesto
                    CONCEPTOS("51A").Total = 0
                ElseIf mImpuesto < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = mImpuesto
                End If

                ' A captured 51 takes its first nonzero Cap1, Cap2 or Cap3, keeping the computed
                ' value if all three are zero, and clears 51A. The 51A block runs afterwards, so
                ' when both are captured 51A wins and 51 ends at zero.
                If CONCEPTOS("51").Capturado Then
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If
                    CONCEPTOS("51A").Total = 0
                End If

                If CONCEPTOS("51A").Capturado Then
                    If CONCEPTOS("51A").Cap1 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                    ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                    ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                        CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                    End If
                    CONCEPTOS("51").Total = 0
                End If


            Catch ex As Exception
                ' Reports the error with the worker key; totals already written before the failure
                ' stay as they are.
                MessageBox.Show("d_51_ISPT_Proyecta (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)

            End Try
        End With
    End Function



    ''' <summary>
    ''' Hands the whole calculation, including the Operacion argument, to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto. Only its exceptions are handled here, and the
    ''' message does not include the worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes this period's tax without annual accumulations. The gravado is scaled from paid
    ''' days to a 30.4166-day month, tax, subsidy and credit are taken from the tables at that
    ''' monthly amount, and each result is scaled back to the paid days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xTRABAJADOR As CLS_TRABAJADORc
        With mTRABAJADOR
            Try
                xTRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mISPT As Double

                Dim mdiasproyecta As Double
                mdiasproyecta = gPARAMS02.DiasProyecta
                mdiasproyecta = 30.4166

                Dim mDiasPagados As Double
                ' Paid days are the DNOM total plus the DPEND total. Every proration below divides
                ' or multiplies by this sum.
                mDiasPagados = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
                Dim mgr As Double


                ' Monthly projection of the gravado. For example, a PGR1 total of 3000 over 15
                ' paid days is 200 a day, and times 30.4166 that is about 6083.32.
                mgr = (CONCEPTOS("PGR1").Total / mDiasPagados) * mdiasproyecta

                ' The first nonzero Cap1, Cap2 or Cap3 on PGR1, in that order, replaces its total,
                ' and the projection is redone; the Capturado flag is not checked. The table rows
                ' are fetched after this step, so a captured gross decides which rows are used.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    mgr = (CONCEPTOS("PGR1").Total / mDiasPagados) * mdiasproyecta
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    mgr = (CONCEPTOS("PGR1").Total / mDiasPagados) * mdiasproyecta
                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    mgr = (CONCEPTOS("PGR1").Total / mDiasPagados) * mdiasproyecta
                End If
                Dim mTablas113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mgr)
                Dim mTablas114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mgr)
                Dim mTablas115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mgr)

                mLimiteInferior = mTablas113.LimiteInferior               'TABLA 1.1. DE LA LEY DE ING. 2021
                mCuotaFija = mTablas113.CuotaFija
                mExcedente = mTablas113.Excedente / 100
                ' Monthly tax from the 113 row, prorated back to the period as tax divided by
                ' 30.4166 times paid days. A monthly tax of 600 with 15 paid days gives about
                ' 295.89.
                mISPT = (mgr - mLimiteInferior) * mExcedente + mCuotaFija
                CONCEPTOS("IMP1").Total = (mISPT / mdiasproyecta) * mDiasPagados

                ' The override applies only when IMP1 is flagged Capturado. If all three captures
                ' are zero, the computed tax stays.
                If CONCEPTOS("IMP1").Capturado Then
                    If CONCEPTOS("IMP1").Cap1 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                    ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                    End If
                End If

                '-----SUBSIDIO------- 
                Dim mLimiteInferior2 As Double = mTablas114.LimiteInferior
                Dim mCuotaFija2 As Double = mTablas114.CuotaFija
                Dim mExcedente2 As Double = mTablas114.Excedente / 100

                ' The subsidy takes the limit and fixed fee from the 114 row and multiplies the
                ' excess by both the 113 row's rate and the 114 row's rate. The result is then
                ' scaled by gPARAMS02.FactorSubcidio.
                Dim mISPTS As Double = (((mgr - mLimiteInferior2) * mExcedente * mExcedente2) + mCuotaFija2) * gPARAMS02.FactorSubcidio

                CONCEPTOS("SUBS").Total = (mISPTS / mdiasproyecta) * mDiasPagados
                ' SUBN takes the part the factor leaves out: the unfactored amount minus mISPTS,
                ' prorated to paid days. SUBS plus SUBN therefore equals the full prorated
                ' unfactored amount.
                CONCEPTOS("SUBN").Total = ((((mgr - mLimiteInferior2) * mExcedente * mExcedente2) + mCuotaFija2 - mISPTS) / mdiasproyecta) * mDiasPagados

                Dim mCreditoE As Double = mTablas115.CuotaFija
                ' The credit is the 115 row's fixed fee prorated to paid days. Its capture
                ' override below does not check the Capturado flag.
                CONCEPTOS("CRED").Total = (mCreditoE / mdiasproyecta) * mDiasPagados


                If CONCEPTOS("CRED").Cap1 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
                ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
                End If

                ' The net subtracts both subsidy and credit from IMP1. Here a zero net falls into
                ' the Else, so both 51 and 51A are always written, unlike in d_51_ISPT_Proyecta.
                Dim mImpuesto As Double = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

                If mImpuesto > 0 Then
                    CONCEPTOS("51").Total = mImpuesto
                    CONCEPTOS("51A").Total = 0
                Else
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = mImpuesto
                End If


                '-------------------------------
                If CONCEPTOS("51").Capturado Then
                    ' A captured 51 is overridden with its first nonzero capture, but unlike
                    ' d_51_ISPT_Proyecta this does not clear 51A, so a negative 51A can remain
                    ' beside it.
                    If CONCEPTOS("51").Cap1 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                    ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                        CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                    End If

                End If
                '------------------------------------------


                'Aplicamos Captura de ISPT
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    ' The 51A override applies whenever any of its captures is nonzero, with no
                    ' Capturado check, and 51 is not cleared.
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SA_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Adds extra tax for the amounts in concepts 30, 21 and 29 when their Reglamento is 86. Each
    ''' amount is reduced to a 30-day share, and the tax on the 30-day salary plus that share is
    ''' compared with the tax on the salary alone. The resulting marginal rate is applied to the
    ''' full amount, and the three results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim Rei_ago_13 As Double
        Dim R30, R21, R29 As Double
        Dim Dias_Reglamento As Integer
        Dim ISPT_as4189 As Double
        Dim Promedio_diario As Double
        Dim Promedio_diario_30 As Double
        Dim Adicional_ISPT As Double
        Dim ISPTCORRECTO As New CLS_IMPUESTOS
        Dim ISPTSUELDOS As New CLS_IMPUESTOS
        Dim ISPT30 As New CLS_IMPUESTOS

        Try
            CONCEPTOS = mCONCEPTOS

            R30 = 0
            R21 = 0

            Dias_Reglamento = 30
            ' Reference base: daily salary times 30. ISPTCORRECTO holds the tax on this base alone
            ' and is subtracted in all three branches; for example, SueldoDiario 200 gives 6000.
            ISPT_as4189 = mTRABAJADOR.SueldoDiario * Dias_Reglamento
            ISPTCORRECTO.CalculoReglamento113SinSubsEmp_(ISPT_as4189)


            If CONCEPTOS("30").Reglamento = 86 Then
                If CONCEPTOS("51B").Capturado Then
                    R30 = CONCEPTOS("51B").Cap1
                Else
                    ' The amount is taken net of its exempt part EX30. For example, 7300 gives a
                    ' share of 7300 / 365 * 30 = 600, and the tax is then computed on 6600.
                    Promedio_diario = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                    Promedio_diario_30 = Promedio_diario / 365 * Dias_Reglamento
                    Adicional_ISPT = ISPT_as4189 + Promedio_diario_30
                    ISPTSUELDOS.CalculoReglamento113SinSubsEmp_(Adicional_ISPT)

                    ' The tax difference divided by the share gives the marginal rate, which is
                    ' applied to the whole amount. If the tax on 6600 exceeded the tax on 6000 by
                    ' 90, the rate is 0.15 and R30 is 7300 * 0.15 = 1095. A zero share gives 0
                    ' instead of a division.
                    Rei_ago_13 = ISPTSUELDOS.ISPT - ISPTCORRECTO.ISPT
                    If Promedio_diario_30 <> 0 Then
                        Rei_ago_13 = Rei_ago_13 / Promedio_diario_30
                        R30 = Promedio_diario * Rei_ago_13
                    Else
                        R30 = 0
                    End If
                    ' R30 drops to zero when at least one of 890Z or 590Z is captured and at least
                    ' one of them has a nonzero Cap1. This check affects only the concept 30 part,
                    ' not 21 or 29.
                    If (CONCEPTOS("890Z").Capturado Or CONCEPTOS("590Z").Capturado) And (CONCEPTOS("890Z").Cap1 <> 0 Or CONCEPTOS("590Z").Cap1 <> 0) Then
                        R30 = 0
                    End If
                End If
            Else
                R30 = 0
            End If

            If CONCEPTOS("21").Reglamento = 86 Then
                ' Same steps for concept 21, taken net of EX21, with ISPT30 holding the tax on the
                ' salary plus the share.
                Promedio_diario = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                Promedio_diario_30 = Promedio_diario / 365 * Dias_Reglamento
                Adicional_ISPT = ISPT_as4189 + Promedio_diario_30
                ISPT30.CalculoReglamento113SinSubsEmp_(Adicional_ISPT)

                Rei_ago_13 = ISPT30.ISPT - ISPTCORRECTO.ISPT
                If Promedio_diario_30 <> 0 Then
                    Rei_ago_13 = Rei_ago_13 / Promedio_diario_30
                    R21 = Promedio_diario * Rei_ago_13
                Else
                    R21 = 0
                End If
            Else
                R21 = 0
            End If

            If CONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 uses its full total with no exempt part subtracted. ISPT30 is
                ' recomputed before it is read, so nothing carries over from the 21 branch.
                Promedio_diario = CONCEPTOS("29").Total
                Promedio_diario_30 = Promedio_diario / 365 * Dias_Reglamento
                Adicional_ISPT = ISPT_as4189 + Promedio_diario_30
                ISPT30.CalculoReglamento113SinSubsEmp_(Adicional_ISPT)

                Rei_ago_13 = ISPT30.ISPT - ISPTCORRECTO.ISPT
                If Promedio_diario_30 <> 0 Then
                    Rei_ago_13 = Rei_ago_13 / Promedio_diario_30
                    R29 = Promedio_diario * Rei_ago_13
                Else
                    R29 = 0
                End If
            Else
                R29 = 0
            End If

            ' A captured 51B takes Cap1 directly, even if it is zero or negative. Otherwise 51B is
            ' the sum of the three parts, floored at zero.
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                CONCEPTOS("51B").Total = R30 + R21 + R29
                If CONCEPTOS("51B").Total < 0 Then
                    CONCEPTOS("51B").Total = 0
                End If
            End If


            ' Periods that are IsEspecial but not IsEspecial2 end with 51, 51A, IMP1 and CRED at
            ' zero, however they were filled before. A method that writes them after this one
            ' would set them again.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_TALBEVIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes withholding on PGR3 at the salary's effective rate. The rate is the tax on
    ''' SueldoDiario times the days in the month of FechaInicial, divided by that base; the result
    ''' is stored in 51C.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        With mCONCEPTOS

            Dim dias As Integer
            Dim Base As Double
            Dim ISPT As New CLS_IMPUESTOS
            Dim PorcImpPer As Double = 0
            Dim Nuevo As Double

            Try
                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

                ' Captured: the first nonzero capture is used, and if all three are zero the total
                ' is forced to 0, unlike the capture blocks that keep the previous total.
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    ' Example: SueldoDiario 200 in a 30-day month gives a base of 6000. If its tax
                    ' were 540, the rate would be 0.09, and a PGR3 of 2000 would give 180.
                    dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Base = mTRABAJADOR.SueldoDiario * dias
                    ISPT.CalculoReglamento113SinSubsEmp_(Base)
                    PorcImpPer = ISPT.ISPT / Base
                    Nuevo = mCONCEPTOS("PGR3").Total * PorcImpPer
                    ' A negative product moves its magnitude into concept 800 and leaves 51C at
                    ' zero. Otherwise concept 800 is not written.
                    If Nuevo < 0 Then
                        mCONCEPTOS("800").Total = Nuevo * -1
                        Concepto.Total = 0
                    Else
                        Concepto.Total = Nuevo
                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
            End Try
        End With


        ''EN ESTE CASO NO IMPORTANDO SI TUVIERA FALTAS SE DESCUENTA SU PTU*ISPT/SU PGR

        'Semestralmente pagan PTU, calcularemos en base a la tabla de ISPT del mes de pago y el % equivalente de PTU/PGR


    End Function

    ''' <summary>
    ''' Sends a captured 51D Cap1 to 890Z as a positive amount when it is negative, or to 590Z when
    ''' it is positive; Cap2 and Cap3 are not read. A Cap1 of zero moves nothing, but 51D is still
    ''' cleared.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    If Concepto.Cap1 < 0 Then
                        ' For example, a Cap1 of -250 sets 890Z to 250.
                        mCONCEPTOS("890Z").Total = Concepto.Cap1 * -1
                    ElseIf Concepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = Concepto.Cap1
                    End If
                End If

                ' All captures, the total, the exempt amount and the Capturado flag of 51D are
                ' reset, so after this call the amount is carried only by 890Z or 590Z.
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
    ''' Sets 51B from the first nonzero Cap1, Cap2 or Cap3, with no Capturado check. If all three
    ''' are zero, whatever total 51B already holds stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C from Cap1 when captured, or 0 if Cap1 is zero. Otherwise it draws an installment
    ''' from each stored balance keyed 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mSaldo As Double
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then

                    For Each xSaldo As CLS_SALDOS In mSALDOS
                        If xSaldo.ClaveConcepto = "51C" Then
                            ' Remaining balance after this installment. With Saldo 1000 and
                            ' Descuento 300 the remainder is 700, so 300 is charged and Saldo
                            ' becomes 700. With Saldo 200 and Descuento 300 the remainder is -100,
                            ' so the whole 200 is charged and Saldo becomes 0.
                            mSaldo = xSaldo.Saldo - xSaldo.Descuento
                            ' The charge is added to whatever 51C already holds, and several
                            ' matching balances add up, while Saldo keeps only the last match's
                            ' remainder. If mSALDOS is Nothing or nothing matches, 51C is left
                            ' unchanged.
                            mCONCEPTOS("51C").Total += IIf(mSaldo > 0, xSaldo.Descuento, xSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSaldo > 0, mSaldo, 0)
                        End If
                    Next

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same override as d_51B_AJUSTE_ISPT_, applied to 51E: the first nonzero capture is used, no
    ''' flag is checked, and with all zero the existing total is kept.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 even when it is zero; when not captured, the total is left as it
    ''' is. Exento and Gravado are zeroed in every case.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            End If
            CONCEPTOS("51B").Exento = 0
            CONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for 51C, which can overwrite what d_51xx_REGLAMENTO_79_ or
    ''' d_51C_AJUSTE_CREDITO_ wrote when captured.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51C").Capturado Then
                CONCEPTOS("51C").Total = CONCEPTOS("51C").Cap1
            End If
            CONCEPTOS("51C").Exento = 0
            CONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51D. After d_51D_AjusteAnualIspt has cleared the Capturado flag, only the
    ''' exempt and gravado zeroing has any effect.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51D").Capturado Then
                CONCEPTOS("51D").Total = CONCEPTOS("51D").Cap1
            End If
            CONCEPTOS("51D").Exento = 0
            CONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern for 51E, alongside d_51E_ComplementoSubsidioEmpleo, which writes the same
    ''' concept.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51E").Capturado Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            End If
            CONCEPTOS("51E").Exento = 0
            CONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Valorresicion As Double
        Try
            CONCEPTOS = mCONCEPTOS
            ' Ten percent of the 01A total, always, with no capture consulted. For example, 10000
            ' gives 1000.
            Valorresicion = CONCEPTOS("01A").Total * 0.1
            CONCEPTOS("51G").Total = Valorresicion
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' Same capture pattern, for 51H.
            If CONCEPTOS("51H").Capturado Then
                CONCEPTOS("51H").Total = CONCEPTOS("51H").Cap1
            End If
            CONCEPTOS("51H").Exento = 0
            CONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' Same capture pattern, for 51I.
            If CONCEPTOS("51I").Capturado Then
                CONCEPTOS("51I").Total = CONCEPTOS("51I").Cap1
            End If
            CONCEPTOS("51I").Exento = 0
            CONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51J").Capturado Then
                CONCEPTOS("51J").Total = CONCEPTOS("51J").Cap1
            Else
                ' Uncaptured, the result is negative: a 01A total of 10000 gives -1600.
                CONCEPTOS("51J").Total = CONCEPTOS("01A").Total * 0.16 * -1
            End If
            CONCEPTOS("51J").Exento = 0
            CONCEPTOS("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51F").Capturado Then
                CONCEPTOS("51F").Total = CONCEPTOS("51F").Cap1
            Else
                ' Two thirds of the 51J total with the sign flipped, so this must run after
                ' d_51J_IVA_CAUSADO_HONORARIOS_ to use this period's value. For example, -1600
                ' gives about 1066.67.
                CONCEPTOS("51F").Total = (CONCEPTOS("51J").Total / 3) * 2 * -1
            End If
            CONCEPTOS("51F").Exento = 0
            CONCEPTOS("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
