' Computes payroll concept amounts for one employee in one period: earnings (44Z, 45, 45A, 46, 50,
' 56B, 890Z), deductions (590Z, 51B) and the withheld or credited income tax (IMP1, CRED, 51, 51A,
' 800). Each method reads captured overrides (Capturado, Cap1 to Cap3) and other concept totals
' from mCONCEPTOS, and monthly accumulations from mANUALES, then writes Total, Exento and Gravado
' back into the same shared mCONCEPTOS collection. The functions return no value, so all results
' travel through that collection. Several earnings methods add their taxable part to PGR1 or PSGR,
' which the tax methods later read, so those earnings must run before d_51_ISPT_ or
' d_51_ISPT_Proyecta. Every method catches its own exceptions and shows a message box, so a
' failure can leave concepts partly updated while later formulas still run.
Imports ESPIRIT.MOD_GLOBAL
Imports ESPIRIT.FUNC_ESPIRIT 'funciones
Imports LORVAVEX.MOD_GLOBAL
Imports NASATYPES.MOD_NASATYPES_FUNCS
Imports NASATYPES
Partial Public Class CLS_CRYSTAL_B2B_513
    Implements FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z. When 44Z is captured, its Total takes the first
    ''' non-zero of Cap1, Cap2, Cap3; if all three are zero, the existing Total is kept. Otherwise
    ''' it is the sum, e.g. 44=100, 44A=50, 28=25 gives 44Z=175.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source totals are zeroed in both branches, so when 44Z is captured their
                ' computed amounts are discarded rather than added. 44Z itself is left with no
                ' exempt or taxable split.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            ' The exception is only displayed; the caller continues and receives no error signal.
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from days paid and the daily salary, limits it by a period cap, and
    ''' splits it into an exempt part (also copied to 49 and EX49) and a taxable excess added to
    ''' PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim dbl_DiasLaborados As Double
                    With mCONCEPTOS
                        ' Days paid are the period's days (DVIG, DVAC, SEPD, DPEND) minus DAUS net
                        ' of DIASO, e.g. 15+0+0+0-(2-1) = 14.
                        dbl_DiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        dbl_DiasLaborados = dbl_DiasLaborados - (.Item("DAUS").Total - .Item("DIASO").Total)
                    End With
                    ' An employee hired inside the period is instead credited with calendar days
                    ' from the hire date to the period end, inclusive, e.g. hired on the 10th of a
                    ' period ending the 15th gives 6.
                    If .FechaIngreso >= mPERIODO.FechaInicial And .FechaIngreso <= mPERIODO.FechaFinal Then
                        dbl_DiasLaborados = DateDiff(DateInterval.Day, .FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If
                    Dim dblAcumuladas_DiasLaborados As Double
                    With mANUALES
                        dblAcumuladas_DiasLaborados = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                        dblAcumuladas_DiasLaborados = dblAcumuladas_DiasLaborados - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)
                    End With
                    Dim dbldiasmes As Double
                    dbldiasmes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' The amount cap and the exempt cap can use different bases: AplicaUma = "SI"
                    ' selects UMA_Diario for the amount cap, while the Exento_UMA flag selects it
                    ' for the exempt cap; otherwise SalarioMinimoDf is used.
                    Dim dblBase As Double = CDbl(IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim dblBaseEx As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' The amount cap is the base times 15 plus the DPEND days, e.g. base 100 with
                    ' DPEND 2 gives 1700.
                    Dim dblValeMaximo15 As Double = dblBase * (15 + mCONCEPTOS.Item("DPEND").Total)
                    ' The exempt cap is 30 days of the exempt base minus the EX49 already
                    ' accumulated this month, floored at zero, e.g. 3000 - 2500 leaves 500 still
                    ' exempt.
                    Dim dblValeMaximoMensual As Double = dblBaseEx * 30
                    dblValeMaximoMensual = dblValeMaximoMensual - mANUALES.Item("EX49").AcumuladoMensual
                    dblValeMaximoMensual = IIf(dblValeMaximoMensual <= 0, 0, dblValeMaximoMensual)

                    Dim val_45 As Double = 0,
                        PorcentajeValesDespensa As Double = 0,
                        ValeDespensaExento As Double = 0

                    ' A captured value uses only Cap1 and is not limited by the amount cap; only
                    ' its exempt part is limited.
                    If mCONCEPTOS.Item("45").Capturado = True Then
                        ' Si capturò el vale aquí mero
                        If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                            val_45 = mCONCEPTOS.Item("45").Cap1
                        Else
                            val_45 = 0
                        End If
                        If val_45 > dblValeMaximoMensual Then
                            ValeDespensaExento = dblValeMaximoMensual
                        Else
                            ValeDespensaExento = val_45
                        End If
                    Else
                        ' Without a capture, only employees whose trimmed CategoriaFactor is "S"
                        ' get an amount, e.g. 500 daily × 14 days × 0.1 = 700; all others keep
                        ' val_45 at 0 and nothing is written below.
                        If mTRABAJADOR.CategoriaFactor.Trim = ("S") Then
                            PorcentajeValesDespensa = gPARAMS02.ValesDespensaSP
                            ' Nuevo calculo de Vales basado en el factor
                            val_45 = (mTRABAJADOR.SueldoDiario * dbl_DiasLaborados) * PorcentajeValesDespensa
                        End If

                        ' The amount cap is applied first and the monthly exempt cap second, so
                        ' the exempt part never exceeds the capped amount.
                        If val_45 > dblValeMaximo15 Then
                            val_45 = dblValeMaximo15
                        End If

                        If val_45 > dblValeMaximoMensual Then
                            ValeDespensaExento = dblValeMaximoMensual
                        Else
                            ValeDespensaExento = val_45
                        End If
                    End If

                    ' Concepts are written only for a positive amount; otherwise 45, 49, EX49 and
                    ' PSGR keep whatever they held. Example: 700 with 500 exempt adds 200 to PSGR.
                    ' Because PSGR uses +=, running this twice in one calculation adds the excess
                    ' twice.
                    If val_45 > 0 Then
                        mCONCEPTOS.Item("45").Total = val_45
                        mCONCEPTOS.Item("45").Exento = ValeDespensaExento
                        mCONCEPTOS.Item("49").Total = ValeDespensaExento
                        mCONCEPTOS.Item("EX49").Total = ValeDespensaExento
                        mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 45A as 10% of the salary for days paid, or a captured Cap1, capped at the
    ''' chosen daily base times days paid, and treats it as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is reset first, so an exception later in the method leaves 45A at zero
                ' instead of a stale value.
                .Item("45A").Total = 0
                ' Primero definimos los dias laborados
                mTRABAJADOR.LoadKardexBasico()

                Dim dbldiasmes As Double
                dbldiasmes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim DiasPagados As Double
                ' Same days-paid formula as p_45_ValesDespensa, but there is no hire-date
                ' adjustment here.
                DiasPagados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasPagados = DiasPagados - (.Item("DAUS").Total - .Item("DIASO").Total)

                Dim dblAcumuladas_DiasLaborados As Double
                With mANUALES
                    dblAcumuladas_DiasLaborados = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    ' Here DIASO is subtracted together with DAUS, unlike the current-period sum
                    ' above, where it offsets DAUS.
                    dblAcumuladas_DiasLaborados = dblAcumuladas_DiasLaborados - (.Item("DAUS").AcumuladoMensual + .Item("DIASO").AcumuladoMensual)
                End With

                Dim dblTopeQuincenalEx As Double

                ' The cap uses UMA_Diario when AplicaUma = "SI", else SalarioMinimoDf, times days
                ' paid, e.g. 100 × 15 = 1500.
                dblTopeQuincenalEx = (CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasPagados)

                ' A captured Cap1 is still subject to the cap. Uncaptured example: 400 daily × 15
                ' days × 0.1 = 600, which is under a 1500 cap and is kept.
                If .Item("45A").Capturado = True Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else
                    .Item("45A").Total = mTRABAJADOR.SueldoDiario * DiasPagados * 0.1
                End If
                If .Item("45A").Total > dblTopeQuincenalEx Then
                    .Item("45A").Total = dblTopeQuincenalEx
                End If
                ' The whole amount is taxable, but it is not added to PGR1 or PSGR here.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when Subsidio_Incap is non-zero. Cap1 is days paid at 40% of the
    ''' daily salary (500 × 0.4 × 3 = 600), Cap2 is days at the full salary, and Cap3 is a fixed
    ''' amount. If all three are zero, the previous Total stays.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Subsidio_Incap 1 makes the amount fully taxable and 2 fully exempt; any
                    ' other non-zero value leaves Exento and Gravado untouched.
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

    ''' <summary>
    ''' Takes the first non-zero capture as the Total of concept 50 and adds it to PGR1, so it must
    ''' run before the tax methods. If all captures are zero, the prior Total is still added to
    ''' PGR1.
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
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_50_AJUSTE_SUELDOS_NETOS_ for concept 56B: first non-zero capture, added in
    ''' full to PGR1 and treated as fully taxable.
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

                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 890Z is set, from Cap1; otherwise its Total is left unchanged. No exempt or
    ''' taxable split is made, and nothing is added to PGR1.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Mirror of p_890Z_AJUSTE_ for concept 590Z: a captured Cap1 replaces the Total, otherwise the
    ''' Total is untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes deduction 51B as the extra tax owed on concepts 08A, 31 and 31A when their
    ''' Reglamento is 86. For each one, the amount is spread to a monthly share and an effective
    ''' marginal rate is derived. That rate is then applied to the full amount, and the results are
    ''' summed.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ClsImpuestos As New CLS_IMPUESTOS
        Dim ClsImpuestosPTU As New CLS_IMPUESTOS
        Dim ClsImpuestosQ As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                Dim dbldiasmes As Double,
                    SueldoDiario As Double,
                    CalcNormal As Double,
                    PTU86 As Double,
                    ISR_PTU As Double,
                    Impuesto_Suel As Double,
                    base113PTU As Double,
                    CalcPTU As Double,
                    Reg86Qnas As Double, ' CALCULO DEL REGLAMENTO 86 PARA ISR DE QUINCENAS ANTERIORES, SI LO HAY.
                    Reg86SemPTU As Double

                dbldiasmes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Despite its name, this variable holds a monthly salary (daily × 30), which is
                ' the base every comparison below is measured against.
                SueldoDiario = mTRABAJADOR.SueldoDiario * 30
                Reg86SemPTU = 0
                Reg86Qnas = 0
                ' The tax on the salary alone is computed once into ClsImpuestos.ISPT and is
                ' subtracted from every later calculation.
                ClsImpuestos.CalculoReglamento113SinSubsEmp_(SueldoDiario)

                ' A captured 51B takes Cap1 and skips the whole calculation.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        PTU86 = .Item("08A").Total
                        ' The annual amount is turned into a monthly share, e.g. 3650 / 365 × 30.4
                        ' = 304. The tax on salary plus that share, minus the tax on salary alone,
                        ' is the extra tax caused by the share.
                        CalcPTU = PTU86 / 365 * 30.4
                        base113PTU = SueldoDiario + CalcPTU
                        ClsImpuestosPTU.CalculoReglamento113SinSubsEmp_(base113PTU)
                        Impuesto_Suel = ClsImpuestosPTU.ISPT - ClsImpuestos.ISPT
                        ' Dividing the extra tax by the share gives a rate, e.g. 30.4 / 304 = 0.1,
                        ' which is applied to the whole 3650 to give 365. The zero check avoids
                        ' dividing when 08A's Total is zero.
                        If CalcPTU <> 0 Then
                            ISR_PTU = Impuesto_Suel / CalcPTU
                            Reg86SemPTU = PTU86 * ISR_PTU
                        Else
                            Reg86SemPTU = 0
                        End If
                    Else
                        Reg86SemPTU = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the taxable part (Total minus EX31's Total) is used; for
                        ' 31A below, the full Total is used. ClsImpuestosPTU is recalculated for
                        ' each concept, so reusing it is safe as long as ISPT is read right after
                        ' each call.
                        CalcNormal = (.Item("31").Total - .Item("EX31").Total)
                        CalcPTU = CalcNormal / 365 * 30.4
                        base113PTU = SueldoDiario + CalcPTU
                        ClsImpuestosPTU.CalculoReglamento113SinSubsEmp_(base113PTU)
                        Impuesto_Suel = ClsImpuestosPTU.ISPT - ClsImpuestos.ISPT
                        If CalcPTU <> 0 Then
                            ISR_PTU = Impuesto_Suel / CalcPTU
                            Reg86Qnas += CalcNormal * ISR_PTU
                        Else
                            Reg86Qnas += 0
                        End If
                    Else
                        Reg86Qnas += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        CalcNormal = .Item("31A").Total
                        CalcPTU = CalcNormal / 365 * 30.4
                        base113PTU = SueldoDiario + CalcPTU
                        ClsImpuestosPTU.CalculoReglamento113SinSubsEmp_(base113PTU)
                        Impuesto_Suel = ClsImpuestosPTU.ISPT - ClsImpuestos.ISPT
                        If CalcPTU <> 0 Then
                            ISR_PTU = Impuesto_Suel / CalcPTU
                            Reg86Qnas += CalcNormal * ISR_PTU
                        Else
                            Reg86Qnas += 0
                        End If
                    Else
                        Reg86Qnas += 0
                    End If
                    ' The results for 31 and 31A plus the 08A result form 51B, which is floored at
                    ' zero.
                    .Item("51B").Total = Reg86Qnas + Reg86SemPTU
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole tax calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla, which works
    ''' on the same collections. It is Overridable, so a derived formula class can substitute its
    ''' own.
    ''' </summary>
    Overridable Public Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the income tax (IMP1) and employment credit (CRED) from the tax tables, then splits
    ''' the net into 51 (to withhold) or 51A (negative, in the employee's favour). Mid-month it
    ''' projects the month's taxable base from the days worked so far; at month end it uses the
    ''' actual accumulated base and subtracts tax and credit already applied. Captured values
    ''' override each stage.
    ''' </summary>
    Overridable Public Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            Dim base113 As Double,
                                cuota113 As Double,
                                porcentaje113 As Double,
                                calculo113 As Double,
                                credito115 As Double,
                                ISR As Double,
                                ClsImpuestos113 As CLS_TABLAS_IMPUESTOS,
                                ClsImpuestos114 As CLS_TABLAS_IMPUESTOS,
                                ClsImpuestos115 As CLS_TABLAS_IMPUESTOS
                            Dim dbldiasmesProyecta As Double
                            Dim baseGravada As Double
                            Dim DiasLaborados As Double

                            dbldiasmesProyecta = gPARAMS02.DiasProyecta

                            With mCONCEPTOS


                                ' Days counted here include DIASC and subtract DAUS only; DIASO is
                                ' not considered.
                                DiasLaborados = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                                DiasLaborados = DiasLaborados - .Item("DAUS").Total
                                Dim DiasLaboradosAcumulados As Double
                                DiasLaboradosAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                                DiasLaboradosAcumulados = DiasLaboradosAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
                                ' The tax is computed only when the current period has taxable
                                ' earnings in PGR1 or PSGR; otherwise IMP1, SUBS and CRED are
                                ' zeroed in the Else branch.
                                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then
                                    If mPERIODO.IsMesFin Then
                                        ' At month end the base is the actual monthly total of
                                        ' PGR1 and PSGR, accumulated plus current. Mid-month it is
                                        ' projected: e.g. 20000 earned over 15 + 15 days with
                                        ' DiasProyecta 30 gives 20000 / 30 × 30 = 20000. Either
                                        ' way it is 0 when the current days are not positive.
                                        baseGravada = IIf(DiasLaborados > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                                    Else
                                        baseGravada = IIf(DiasLaborados > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (DiasLaborados + DiasLaboradosAcumulados) * dbldiasmesProyecta, 0)
                                    End If
                                    ' A captured PGR1 replaces both the concept and the base
                                    ' outright, with no projection and no PSGR.
                                    If .Item("PGR1").Cap1 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap1
                                        baseGravada = .Item("PGR1").Total
                                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap2
                                        baseGravada = .Item("PGR1").Total
                                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap3
                                        baseGravada = .Item("PGR1").Total
                                    End If

                                    ClsImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravada)
                                    ClsImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravada)
                                    ClsImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravada)

                                    base113 = ClsImpuestos113.LimiteInferior
                                    cuota113 = ClsImpuestos113.CuotaFija
                                    porcentaje113 = ClsImpuestos113.Excedente / 100
                                    ' Table tax is (base - LimiteInferior) × Excedente% +
                                    ' CuotaFija, e.g. (20000 - 15000) × 0.20 + 1000 = 2000.
                                    calculo113 = ((baseGravada - base113) * porcentaje113) + cuota113
                                    ISR = calculo113
                                    ' At month end, the tax already applied this month is
                                    ' subtracted. Mid-month, the projected monthly tax is prorated
                                    ' to the current days, e.g. 2000 / 30 × 15 = 1000.
                                    If mPERIODO.IsMesFin Then
                                        ISR -= mANUALES.Item("IMP1").AcumuladoMensual

                                    Else
                                        ISR = ISR / dbldiasmesProyecta * DiasLaborados
                                    End If
                                    .Item("IMP1").Total = ISR


                                    ' A captured IMP1 replaces the calculated value before it is
                                    ' netted against the credit.
                                    If .Item("IMP1").Capturado Then

                                        .Item("IMP1").Total = .Item("IMP1").Cap1

                                    End If
                                    .Item("SUBS").Total = 0

                                    ' The credit is the CuotaFija of table 115. At month end, the
                                    ' accumulated CRED is subtracted and the rest is prorated by
                                    ' current days over the period's Dias; mid-month it is
                                    ' prorated over DiasProyecta.
                                    credito115 = ClsImpuestos115.CuotaFija
                                    If mPERIODO.IsMesFin Then
                                        credito115 -= mANUALES.Item("CRED").AcumuladoMensual
                                        credito115 = credito115 / mPERIODO.Dias * DiasLaborados
                                    Else
                                        credito115 = credito115 / dbldiasmesProyecta * DiasLaborados
                                    End If
                                    .Item("CRED").Total = credito115

                                    If .Item("CRED").Capturado Then
                                        .Item("CRED").Total = .Item("CRED").Cap1
                                    End If
                                Else
                                    .Item("IMP1").Total = 0
                                    .Item("SUBS").Total = 0
                                    .Item("CRED").Total = 0
                                End If

                                Dim dblImpuestoaRetener As Double
                                ' The net goes to 51 when positive and to 51A when negative. When
                                ' the net is exactly zero, neither is written and both keep their
                                ' previous values.
                                dblImpuestoaRetener = .Item("IMP1").Total - .Item("CRED").Total
                                If dblImpuestoaRetener > 0 Then
                                    .Item("51").Total = dblImpuestoaRetener
                                    .Item("51A").Total = 0
                                ElseIf dblImpuestoaRetener < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = dblImpuestoaRetener
                                End If


                                ' Month-end adjustment, applied only when PERC is positive: the
                                ' days worked in the month count current and accumulated days,
                                ' minus absences and the absolute value of DINCAP.
                                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                                    Dim diasmes As Integer
                                    diasmes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                    Dim DiasLab As Double
                                    DiasLab = 0
                                    DiasLab += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                    DiasLab -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                                    DiasLab += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                                    DiasLab -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)
                                    ' For employees flagged with Aplica_Dev_ISR whose month-end
                                    ' tax is negative, the excess goes to 800 as a positive
                                    ' amount. 51 is cleared, and 51A becomes the credit prorated
                                    ' by DiasLab over the calendar days, negated.
                                    If (mTRABAJADOR.Aplica_Dev_ISR = True) And .Item("IMP1").Total < 0 Then
                                        .Item("800").Total = .Item("IMP1").Total * -1
                                        .Item("51").Total = 0
                                        .Item("51A").Total = (.Item("CRED").Total / diasmes * DiasLab) * -1
                                        If .Item("PERC").Total <= 0 Then
                                            .Item("IMP1").Total = 0
                                            .Item("CRED").Total = 0
                                            .Item("800").Total = 0
                                        End If
                                    ElseIf (mTRABAJADOR.Aplica_Dev_ISR = False) And .Item("IMP1").Total < 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("51").Total = 0
                                        .Item("51A").Total = 0
                                    End If
                                End If

                                ' Captured 51 and 51A are applied last and override everything
                                ' above; if both are captured, 51A wins because it is applied
                                ' second and zeroes 51.
                                If .Item("51").Capturado Then
                                    .Item("51").Total = .Item("51").Cap1
                                    .Item("51A").Total = 0
                                End If
                                If .Item("51A").Capturado = True Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = .Item("51A").Cap1
                                End If
                            End With

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 and CRED by projecting the current PGR1 over the payroll runs left in the
    ''' month, taxing the projected monthly total, subtracting what was already applied, and
    ''' spreading the remainder evenly over those runs. PSGR is not included in this base.
    ''' </summary>
    Overridable Public Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            Dim base113 As Double,
                                cuota113 As Double,
                                porcentaje113 As Double,
                                calculo113 As Double,
                                credito115 As Double,
                                ClsImpuestos113 As CLS_TABLAS_IMPUESTOS,
                                ClsImpuestos114 As CLS_TABLAS_IMPUESTOS,
                                ClsImpuestos115 As CLS_TABLAS_IMPUESTOS
                            Dim baseGravada As Double
                            Dim Sec As Integer

                            ' Sec is the number of runs left in the month including this one, e.g.
                            ' 2 runs with the current one first gives 2, the last one gives 1. It
                            ' is never below 1, which also keeps the divisions below away from
                            ' zero.
                            Sec = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual

                            Sec += 1

                            If Sec <= 0 Then
                                Sec = 1
                            End If

                            With mCONCEPTOS
                                ' A captured PGR1 Cap1 becomes the whole base with no projection.
                                ' Otherwise the base is the current PGR1 × Sec plus the
                                ' accumulated PGR1, e.g. 10000 × 2 + 0 = 20000.
                                If .Item("PGR1").Capturado = True Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    baseGravada = .Item("PGR1").Total
                                Else
                                    baseGravada = .Item("PGR1").Total * Sec
                                    baseGravada += mANUALES.Item("PGR1").AcumuladoMensual
                                End If

                                ' No tax or credit is computed unless the current PGR1 is
                                ' positive; this is checked after any capture has replaced it.
                                If .Item("PGR1").Total > 0 Then

                                    ClsImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravada)
                                    ClsImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravada)
                                    ClsImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravada)

                                    If .Item("IMP1").Capturado = True Then
                                        .Item("IMP1").Total = .Item("IMP1").Cap1
                                    Else
                                        base113 = ClsImpuestos113.LimiteInferior
                                        cuota113 = ClsImpuestos113.CuotaFija
                                        porcentaje113 = ClsImpuestos113.Excedente / 100
                                        calculo113 = ((baseGravada - base113) * porcentaje113) + cuota113
                                        ' The monthly table tax minus the IMP1 already applied
                                        ' this month is the tax still owed; the credit below is
                                        ' handled the same way against accumulated CRED.
                                        .Item("IMP1").Total = calculo113 - mANUALES.Item("IMP1").AcumuladoMensual
                                    End If

                                    If .Item("CRED").Capturado = True Then
                                        .Item("CRED").Total = .Item("CRED").Cap1
                                    Else
                                        credito115 = ClsImpuestos115.CuotaFija
                                        .Item("CRED").Total = credito115 - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                    ' Both amounts are divided by Sec, captured values included,
                                    ' e.g. 2000 monthly tax - 800 already applied = 1200, over 2
                                    ' runs gives 600 now.
                                    .Item("IMP1").Total = .Item("IMP1").Total / Sec
                                    .Item("CRED").Total = .Item("CRED").Total / Sec

                                Else
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("SUBS").Total = 0
                                End If

                                Dim dblImpuestoaRetener As Double
                                ' Same split as d_51_ISPT_: positive net to 51, negative to 51A,
                                ' and an exact zero leaves both as they were.
                                dblImpuestoaRetener = .Item("IMP1").Total - .Item("CRED").Total
                                If dblImpuestoaRetener > 0 Then
                                    .Item("51").Total = dblImpuestoaRetener
                                    .Item("51A").Total = 0
                                ElseIf dblImpuestoaRetener < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = dblImpuestoaRetener
                                End If

                                ' Captured 51 takes its first non-zero Cap1 to Cap3 (all zero
                                ' keeps the computed value) and always clears 51A. A captured 51A
                                ' is applied afterwards, so it wins if both are captured.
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
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the same collections, passing
    ''' the Operacion string through unchanged.
    ''' </summary>
    Overridable Public Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

End Class
