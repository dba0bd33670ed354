' Computes deduction concepts in the 51 family and their related concepts for one worker, by
' reading and writing the Total, Cap1 to Cap3, Capturado, Exento, Gravado and Saldo fields of
' concept objects held in the mCONCEPTOS collection. No method returns a value; all results stay
' in those shared concept objects. The projection methods turn the PGR1 base into IMP1, CRED and
' subsidy amounts using rows from CLS_TABLAS_IMPUESTOS, then split the net into 51 when positive
' or 51A otherwise. Captured amounts, taken in the order Cap1, Cap2, Cap3, repeatedly replace
' computed totals. Several methods read or clear totals that others write (51F reads 51J, the
' Reglamento 86 method zeroes IMP1, CRED, 51 and 51A, and d_51D_AjusteAnualIspt fills 890Z or
' 590Z), so the call order decides the final values. Each method catches its own exceptions and
' shows them in a MessageBox, so totals written before a failure are kept.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTO_PERCEPCIONES
Imports Evrera.SERVICEMINETRA


Partial Public Class CLS_DRATEREL : Implements I_FORMULARIO




    ''' <summary>
    ''' Projects the month's tax from the taxable base so far and spreads the result over the
    ''' remaining runs of the month. For example, with SecuenciasMes 4 and SecuenciaActual 2 there
    ''' are 3 runs pending; a PGR1 total of 1000 plus 2000 already accumulated this month gives a
    ''' base of 5000. The table tax on 5000, less the IMP1 already withheld this month, is then
    ''' divided by 3 so that this run carries one third.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside the nested With blocks, the unqualified members SecuenciasMes and
                    ' SecuenciaActual resolve against mPERIODO, the innermost With object.
                    With mPERIODO
                        Dim SecuenciasPendientes As Integer
                        Dim LimiteInferior, CuotaFija, Excedente, isr, cantidadimpuesto As Double

                        Dim BaseGravableProyecta As Double

                        Dim ISR_NOMINA As CLS_TABLAS_IMPUESTOS
                        Dim ISR_FINIQUITOS As CLS_TABLAS_IMPUESTOS
                        Dim CREDITO_AL_SALARIO As CLS_TABLAS_IMPUESTOS

                        SecuenciasPendientes = .SecuenciasMes - .SecuenciaActual + 1
                        ' Keeps the divisor at least 1 when the current run is at or past the
                        ' month's last run, so the later divisions cannot divide by zero or flip
                        ' sign.
                        If SecuenciasPendientes <= 0 Then SecuenciasPendientes = 1

                        ' A captured PGR1 is taken as the whole projected base as it stands: it is
                        ' not multiplied by the pending runs, and the monthly accumulation is not
                        ' added.
                        If mCONCEPTOS.Item("PGR1").Capturado Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            BaseGravableProyecta = mCONCEPTOS.Item("PGR1").Total
                        Else
                            BaseGravableProyecta = (mCONCEPTOS.Item("PGR1").Total * SecuenciasPendientes) + mANUALES("PGR1").AcumuladoMensual
                        End If

                        ' The test uses this run's PGR1 total, not the projected base, so a run
                        ' with no taxable income gets zero IMP1, CRED and SUBS even when earlier
                        ' runs accumulated a base.
                        If mCONCEPTOS.Item("PGR1").Total > 0 Then
                            ISR_NOMINA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravableProyecta)
                            ' ISR_FINIQUITOS is looked up here but not read again in this method.
                            ISR_FINIQUITOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravableProyecta)
                            CREDITO_AL_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravableProyecta)

                            If mCONCEPTOS.Item("IMP1").Capturado Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            Else
                                LimiteInferior = ISR_NOMINA.LimiteInferior
                                CuotaFija = ISR_NOMINA.CuotaFija
                                Excedente = ISR_NOMINA.Excedente / 100
                                ' Standard table formula: the excess over the row's lower limit is
                                ' multiplied by the row's percentage, which is divided by 100
                                ' above, and the row's fixed fee is added.
                                isr = ((BaseGravableProyecta - LimiteInferior) * Excedente) + CuotaFija
                                ' Subtracts the IMP1 already withheld this month so that only the
                                ' remaining amount is spread over the pending runs.
                                mCONCEPTOS.Item("IMP1").Total = isr - mANUALES("IMP1").AcumuladoMensual
                            End If


                            If mCONCEPTOS.Item("CRED").Capturado Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            Else
                                cantidadimpuesto = CREDITO_AL_SALARIO.CuotaFija
                                mCONCEPTOS.Item("CRED").Total = cantidadimpuesto - mANUALES("CRED").AcumuladoMensual
                            End If


                            ' Captured IMP1 and CRED amounts are divided by the pending runs as
                            ' well, so a captured value stands for the rest of the month, not for
                            ' this run alone.
                            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / SecuenciasPendientes
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / SecuenciasPendientes
                        Else
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0
                            mCONCEPTOS.Item("SUBS").Total = 0
                        End If

                        Dim resta As Double
                        resta = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

                        ' When resta is exactly zero, neither branch runs and 51 and 51A keep
                        ' whatever totals they held before.
                        If resta > 0 Then
                            mCONCEPTOS.Item("51").Total = resta
                            mCONCEPTOS.Item("51A").Total = 0
                        ElseIf resta < 0 Then
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = resta
                        End If


                        ' A captured 51 replaces the computed net with its first non-zero capture
                        ' and clears 51A; if all three captures are zero, the computed 51 total
                        ' stays but 51A is still cleared.
                        If mCONCEPTOS.Item("51").Capturado Then          'DIF. TIRA VS ACTUALIZACION
                            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                            ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                            End If
                            mCONCEPTOS.Item("51A").Total = 0
                        End If


                        ' Runs after the 51 override, so when both 51 and 51A are captured, 51A
                        ' wins and 51 ends at zero.
                        If mCONCEPTOS.Item("51A").Capturado Then          'DIF. TIRA VS ACTUALIZACION
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If
                            mCONCEPTOS.Item("51").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' Uses mTRABAJADOR.Clave in the message, so an error caused by a null worker would
            ' fail again here.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only forwards every argument, including Operacion, to CalculaISRNominaIncisoCMixto; an
    ''' exception from that call ends in the message box below and is not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes this run's tax by scaling the run's PGR1 up to a projected month, applying the
    ''' tables, and scaling each amount back down by the days actually worked. For example, a PGR1
    ''' of 3000 over 15 days gives a base of 3000 / 15 * 30.4166 = 6083.32, and the monthly table
    ''' results are then multiplied by 15 / 30.4166.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                    Dim LimiteInferior, CuotaFija, Excedente, subcidio, ISR, LimiteInferiorSubcidio, CuotaFijaSubcidio, ExcedenteSubcidio, Credito, BaseGravableProyecta, diasTrabajados As Double
                    Dim ISR_NOMINA As CLS_TABLAS_IMPUESTOS
                    Dim SUBCIDIO_NOMINA As CLS_TABLAS_IMPUESTOS
                    Dim CREDITO_SALARIO As CLS_TABLAS_IMPUESTOS


                    ' Replaces the value just read from gPARAMS02.DiasProyecta, so the parameter
                    ' has no effect on this method.
                    DiasProyecta = 30.4166

                    ' The days used for scaling are DNOM plus DPEND; every later proration
                    ' multiplies by this sum.
                    diasTrabajados = .Item("DNOM").Total + .Item("DPEND").Total


                    BaseGravableProyecta = .Item("PGR1").Total / diasTrabajados * DiasProyecta

                    ' The first non-zero PGR1 capture replaces the PGR1 total itself, not only the
                    ' local base, whether or not PGR1 is marked as captured; later readers of PGR1
                    ' see the captured value.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        BaseGravableProyecta = .Item("PGR1").Total / diasTrabajados * DiasProyecta
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        BaseGravableProyecta = .Item("PGR1").Total / diasTrabajados * DiasProyecta
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        BaseGravableProyecta = .Item("PGR1").Total / diasTrabajados * DiasProyecta
                    End If


                    ' With no days worked there is nothing to project.
                    If diasTrabajados = 0 Then BaseGravableProyecta = 0

                    ' With a zero base (no days, or no PGR1), the lookups receive 0 and the lowest
                    ' table rows apply; the outputs still end at zero because each is multiplied
                    ' by diasTrabajados.
                    ISR_NOMINA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravableProyecta)
                    SUBCIDIO_NOMINA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravableProyecta)
                    CREDITO_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravableProyecta)

                    '113 CUOTA FIJA
                    LimiteInferior = ISR_NOMINA.LimiteInferior
                    CuotaFija = ISR_NOMINA.CuotaFija
                    Excedente = ISR_NOMINA.Excedente / 100
                    ISR = ((BaseGravableProyecta - LimiteInferior) * Excedente) + CuotaFija
                    ' Scales the monthly tax back to the days worked, for example 600 * 15 /
                    ' 30.4166, which is about 295.89.
                    .Item("IMP1").Total = ISR / DiasProyecta * diasTrabajados


                    ' IMP1 captures only replace the prorated tax when IMP1 is flagged as
                    ' captured, unlike the CRED, PGR1 and 51A captures in this method, which apply
                    ' whenever non-zero.
                    If .Item("IMP1").Capturado Then          'DIF. TIRA VS ACTUALIZACION
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    LimiteInferiorSubcidio = SUBCIDIO_NOMINA.LimiteInferior
                    CuotaFijaSubcidio = SUBCIDIO_NOMINA.CuotaFija
                    ExcedenteSubcidio = SUBCIDIO_NOMINA.Excedente / 100

                    ' The subsidy multiplies the excess by both the ISR row's percentage
                    ' (Excedente) and the subsidy row's percentage, adds the subsidy row's fixed
                    ' fee, and then applies gPARAMS02.FactorSubcidio.
                    subcidio = ((BaseGravableProyecta - LimiteInferiorSubcidio) * Excedente * ExcedenteSubcidio + CuotaFijaSubcidio) * gPARAMS02.FactorSubcidio

                    .Item("SUBS").Total = subcidio / DiasProyecta * diasTrabajados

                    '29/09/2020
                    .Item("SUBN").Total = (((BaseGravableProyecta - LimiteInferiorSubcidio) * Excedente * ExcedenteSubcidio + CuotaFijaSubcidio) - subcidio) / DiasProyecta * diasTrabajados

                    Credito = CREDITO_SALARIO.CuotaFija
                    ' Only the fixed fee of the CREDITO_SALARIO row is used; the row's lower limit
                    ' and percentage are ignored.
                    .Item("CRED").Total = Credito / DiasProyecta * diasTrabajados

                    If .Item("CRED").Cap1 <> 0 Then          'DIF. TIRA VS ACTUALIZACION
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If


                    Dim resta As Double
                    ' Both SUBS and CRED reduce the tax here, whereas d_51_ISPT_Proyecta subtracts
                    ' only CRED.
                    resta = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    ' Unlike the projection method, a zero or negative net goes to 51A, so one of
                    ' 51 and 51A is always written and the other is set to 0.
                    If resta > 0 Then
                        .Item("51").Total = resta
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = resta
                    End If

                    '16/06/2021
                    If .Item("51").Capturado Then          'DIF. TIRA VS ACTUALIZACION
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' The 51A captures apply whenever one is non-zero, regardless of Capturado.
                    If .Item("51A").Cap1 <> 0 Then          'DIF. TIRA VS ACTUALIZACION
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 51B adjustment for concepts 30, 21 and 29 when their Reglamento is 86. Each
    ''' amount is divided by 365 and multiplied by 30 days, and this portion is added to a 30-day
    ''' salary. The rise in ISPT divided by that portion gives a marginal rate, which is then
    ''' applied to the full amount. For example, 3650 gives a portion of 300; if ISPT rises by 30,
    ''' the rate is 0.1 and the result is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim YX As CLS_COLLECTION_CONCEPTOS

        Dim SueldoBase, BaseGravableMes, BaseGravableMesDevolucion, BaseGravable1, DiferenciaISR, DiferenciaBaseGravable, x30, x21, x29 As Double
        Dim DiasMes As Integer

        Dim ISR_DEVOLUCION As New CLS_IMPUESTOS
        Dim ISR_DEVOLUCION1 As New CLS_IMPUESTOS
        Dim ISR_DEVOLUCION2 As New CLS_IMPUESTOS

        Try
            YX = mCONCEPTOS

            x30 = 0
            x21 = 0
            x29 = 0

            ' Months are fixed at 30 days here, while d_51xx_REGLAMENTO_79_ uses the real length
            ' of the month.
            DiasMes = 30

            SueldoBase = mTRABAJADOR.SueldoDiario * DiasMes

            ' ISR_DEVOLUCION keeps the ISPT of the salary alone; each concept's difference below
            ' is measured against it.
            ISR_DEVOLUCION.CalculoReglamento113SinSubsEmp_(SueldoBase)

            If YX("30").Reglamento = 86 Then
                ' A captured 51B short-circuits only concept 30, taking its Cap1; concepts 21 and
                ' 29 are still computed, but at the end a captured 51B replaces the total sum
                ' anyway.
                If YX("51B").Capturado Then
                    x30 = YX("51B").Cap1
                Else
                    BaseGravableMes = YX("30").Total - YX("EX30").Total
                    BaseGravableMesDevolucion = (BaseGravableMes / 365) * DiasMes
                    BaseGravable1 = SueldoBase + BaseGravableMesDevolucion
                    ISR_DEVOLUCION1.CalculoReglamento113SinSubsEmp_(BaseGravable1)
                    DiferenciaISR = ISR_DEVOLUCION1.ISPT - ISR_DEVOLUCION.ISPT

                    ' Guards against dividing by zero when the concept's taxable amount is zero.
                    If BaseGravableMesDevolucion <> 0 Then
                        DiferenciaBaseGravable = DiferenciaISR / BaseGravableMesDevolucion
                        x30 = BaseGravableMes * DiferenciaBaseGravable
                    Else
                        x30 = 0
                    End If

                    ' Concept 30's share is dropped when either 890Z or 590Z is captured and at
                    ' least one of their Cap1 values is non-zero.
                    If (YX("890Z").Capturado = True Or YX("590Z").Capturado = True) And (YX("890Z").Cap1 <> 0 Or YX("590Z").Cap1 <> 0) Then
                        x30 = 0
                    End If


                End If
            Else
                x30 = 0
            End If


            If YX("21").Reglamento = 86 Then


                ' Concept 21 subtracts its exempt part EX21, like concept 30; concept 29 below
                ' uses its whole total.
                BaseGravableMes = YX("21").Total - YX("EX21").Total
                BaseGravableMesDevolucion = (BaseGravableMes / 365) * DiasMes
                BaseGravable1 = SueldoBase + BaseGravableMesDevolucion
                ' ISR_DEVOLUCION2 is reused for concepts 21 and 29; each difference is read right
                ' after its own calculation, so overwriting its ISPT is harmless.
                ISR_DEVOLUCION2.CalculoReglamento113SinSubsEmp_(BaseGravable1)

                DiferenciaISR = ISR_DEVOLUCION2.ISPT - ISR_DEVOLUCION.ISPT
                If BaseGravableMesDevolucion <> 0 Then
                    DiferenciaBaseGravable = DiferenciaISR / BaseGravableMesDevolucion
                    x21 = BaseGravableMes * DiferenciaBaseGravable
                Else
                    x21 = 0
                End If
            Else
                x21 = 0
            End If


            If YX("29").Reglamento = 86 Then
                BaseGravableMes = YX("29").Total
                BaseGravableMesDevolucion = (BaseGravableMes / 365) * DiasMes
                BaseGravable1 = SueldoBase + BaseGravableMesDevolucion
                ISR_DEVOLUCION2.CalculoReglamento113SinSubsEmp_(BaseGravable1)

                DiferenciaISR = ISR_DEVOLUCION2.ISPT - ISR_DEVOLUCION.ISPT
                If BaseGravableMesDevolucion <> 0 Then
                    DiferenciaBaseGravable = DiferenciaISR / BaseGravableMesDevolucion
                    x29 = BaseGravableMes * DiferenciaBaseGravable
                Else
                    x29 = 0
                End If
            Else
                x29 = 0
            End If

            If YX("51B").Capturado Then
                YX("51B").Total = YX("51B").Cap1
            Else
                ' Shares that come out negative reduce the sum, and a negative sum is clamped to
                ' zero, so an uncaptured 51B is never below 0.
                YX("51B").Total = x30 + x21 + x29

                If YX("51B").Total < 0 Then
                    YX("51B").Total = 0
                End If
            End If

            ' In periods where IsEspecial is set and IsEspecial2 is not, the regular tax concepts
            ' are cleared; this only holds if the methods that set IMP1, CRED, 51 and 51A run
            ' before this one.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                YX("51A").Total = 0
                YX("51").Total = 0
                YX("IMP1").Total = 0
                YX("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_DRATEREL.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured value or from an effective tax rate applied to PGR3. The rate is
    ''' the ISPT of a full month's salary, using the actual number of days in the period's starting
    ''' month, divided by that salary. For example, 300 a day over 30 days is 9000; an ISPT of 900
    ''' gives a rate of 0.1, so a PGR3 of 5000 yields 500.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim dias As Integer
        Dim DevolucionISR As Double
        Dim Yx30 As Double = 0
        Dim ISRPrimasBase As Double
        Dim ISR_DEVOLUCION As New CLS_IMPUESTOS

        Try
            Dim YX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim XD As CLS_CONCEPTO = YX("51C")
            ' A captured 51C takes its first non-zero capture, or 0 when all three are zero, and
            ' no rate is computed.
            If XD.Capturado Then
                If XD.Cap1 <> 0 Then
                    XD.Total = XD.Cap1
                ElseIf XD.Cap2 <> 0 Then
                    XD.Total = XD.Cap2
                ElseIf XD.Cap3 <> 0 Then
                    XD.Total = XD.Cap3
                Else
                    XD.Total = 0
                End If
            Else
                ' Year and Month of FechaInicial pick the month, so a period beginning on 15
                ' February uses 28 or 29 days.
                dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                DevolucionISR = mTRABAJADOR.SueldoDiario * dias
                ISR_DEVOLUCION.CalculoReglamento113SinSubsEmp_(DevolucionISR)
                Yx30 = ISR_DEVOLUCION.ISPT / DevolucionISR

                ISRPrimasBase = mCONCEPTOS("PGR3").Total * Yx30


                ' A negative result is moved to concept 800 as a positive amount and 51C is set to
                ' 0; a positive or zero result goes to 51C, and 800 is left untouched.
                If ISRPrimasBase < 0 Then
                    mCONCEPTOS("800").Total = ISRPrimasBase * -1
                    XD.Total = 0
                Else
                    XD.Total = ISRPrimasBase
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes a captured 51D Cap1 and turns it into a positive total on another concept: a negative
    ''' value of -250 gives 890Z 250, and a positive value goes to 590Z unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XC As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If XC.Capturado Then
                If XC.Cap1 <> 0 Then
                    If XC.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = XC.Cap1 * -1
                    ElseIf XC.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = XC.Cap1
                    End If
                End If

                ' Then clears 51D entirely, including Capturado, so the capture is used only once
                ' and any later check of 51D.Capturado, such as in d_51D_ISR_AJUSTE_ANUAL_, sees
                ' False.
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


    ''' <summary>
    ''' The first non-zero capture of 51B replaces its total whether or not 51B is flagged as
    ''' captured; when all three are zero, the existing total is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then          'DIF. TIRA VS ACTUALIZACION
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
    ''' Sets 51C from its Cap1 when captured, otherwise it collects installments from the saldo
    ''' records whose ClaveConcepto is 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If Not mCONCEPTOS.Item("51C").Cap1 = 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim sal As CLS_SALDOS

                    Dim Safet As Double

                    ' For each matching saldo, Safet is what remains after this installment. With
                    ' Saldo 500 and Descuento 200, the total rises by 200 and 300 remains; with
                    ' Saldo 150 and Descuento 200, the total rises by 150 and 0 remains.
                    For Each sal In mSALDOS
                        If sal.ClaveConcepto = "51C" Then
                            Safet = sal.Saldo - sal.Descuento

                            With mCONCEPTOS.Item("51C")
                                ' The total is added to, not set, so it builds on whatever 51C
                                ' already held. When several saldo records match, the totals add
                                ' up, but the Saldo field keeps only the last record's remainder.
                                .Total += IIf(Safet > 0, sal.Descuento, sal.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(Safet > 0, Safet, 0)
                            End With
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as d_51B_AJUSTE_ISPT_, applied to 51E: when all three
    ''' captures are zero, the total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then          'DIF. TIRA VS ACTUALIZACION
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

    ''' <summary>
    ''' When 51B is captured, its total becomes Cap1, even if Cap1 is zero. Exento and Gravado are
    ''' cleared every time, while an uncaptured total is left untouched.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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

    ''' <summary>
    ''' Same rule for 51C: a captured total becomes Cap1, and Exento and Gravado are always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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

    ''' <summary>
    ''' Same rule for 51D; when d_51D_AjusteAnualIspt has already run, 51D is no longer captured and
    ''' its total stays as that method left it.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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

    ''' <summary>
    ''' Same captured-Cap1 rule for 51E, with Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' 51G is always 10 percent of the 01A total, for example 1000 gives 100; 51G has no capture
    ''' check, so captured values are ignored.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim XD As Double
                XD = .Item("01A").Total * 0.1
                .Item("51G").Total = XD

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-Cap1 rule for 51H, with Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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

    ''' <summary>
    ''' Same captured-Cap1 rule for 51I, with Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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

    ''' <summary>
    ''' When not captured, 51J is 16 percent of 01A stored as a negative number, so 1000 gives -160.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = (.Item("01A").Total * 0.16) * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 51F is two thirds of 51J with the sign flipped, so the -160 example gives
    ''' about 106.67. It reads 51J's current total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first
    ''' or a stale value is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = ((.Item("51J").Total / 3) * 2) * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
