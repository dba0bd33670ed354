' Computes payroll concept totals for one worker and one period by reading and rewriting entries
' of a concept collection keyed by code. Some methods also read month-to-date values
' (AcumuladoMensual) from a second collection. A captured value (Capturado with Cap1, or the first
' non-zero of Cap1, Cap2 and Cap3) replaces a computed Total. Errors are shown in a message box
' naming the method and are not raised to the caller. The tax methods choose a base amount, look
' up a bracket row (lower limit, fixed quota, excess percentage) and a credit row in
' CLS_TABLAS_IMPUESTOS, and compute IMP1 and CRED. They put a positive IMP1 minus CRED into 51 and
' a negative one into 51A. They need PGR1, PSGR and the day concepts to hold their totals before
' they are called.
Imports LORVAVEX.ESPIRIT.CONEXION
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FORMULAS_CALCULAR
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MasterConceptos
Imports LORVAVEX.ESPIRIT.TRABAJADORESV4
Imports LORVAVEX.ESPIRIT.GACS.CLS_TABLAS_IMPUESTOS20
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
#Region "Percepciones"
    ''' <summary>
    ''' Only mCONCEPTOS is read or written. A captured 56B takes Cap1 as its total; otherwise the
    ''' Total it already holds is kept.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
                ' NOGR is overwritten, not added to, so after this call it holds exactly the 56B
                ' total. Zeroing Exento and Gravado leaves none of 56B in either the exempt or the
                ' taxable share.
                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0.0R
                .Item("56B").Gravado = 0.0R
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Ajustes e ISPT"
    '!@ Percepciones
    'P890
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 890Z changes only when captured; otherwise its existing Total passes through untouched.
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '!@ Deducciones
    'D590Z - Ajuste a Favor del Empleado
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as 890Z: only a captured 590Z takes Cap1, and an uncaptured one keeps its
        ' current Total.
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 51B adjustment for aguinaldo concepts 31 and 31A whose Reglamento is 86. Each
    ''' one's taxable amount is turned into a monthly share, and the extra tax that share adds to
    ''' the monthly base salary gives an average rate. That rate is applied back to the whole
    ''' taxable amount. A captured 51B skips all of this and takes Cap1.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' CLS_ISPT_SUELDO keeps the tax on the base salary alone for the whole method.
        ' CLS_ISPT_SUELDO_AG is reused for 31 and then 31A, and each call refreshes its ISPT
        ' before it is read.
        Dim CLS_ISPT_SUELDO As New CLS_IMPUESTOS
        Dim CLS_ISPT_SUELDO_AG As New CLS_IMPUESTOS
        Dim ISPT_AGUIN As New CLS_IMPUESTOS
        Try
            Dim DIAS_DEL_MES As Integer
            With mCONCEPTOS
                ' The day count is the length of the calendar month that holds FechaInicial, not
                ' the number of days in the period, so a 31-day month gives a larger base than
                ' February.
                DIAS_DEL_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Example: SueldoDiario 300 in a 30-day month gives SUELDO_BASE 9000.
                Dim SUELDO_BASE As Double = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES
                Dim AJUSTE_ISPT As Double = 0
                Dim Ingresos_Gravables As Double
                Dim Aguinaldo_Grav As Double, Calculo_AnualAguinaldo As Double, ISR_sinAguinaldo As Double, ISR_Aguinaldo As Double, Diferencia_ISR As Double, Prom_DifISR As Double, Ajuste_ISPT_Agui As Double
                Dim ISR_SinPRIMA As Double
                Dim ISR_SUELDO As Double = 0
                Dim ISR_AGUIN As Double = 0
                ' Must run before either aguinaldo branch, because both subtract this ISPT to
                ' isolate the tax the aguinaldo adds.
                CLS_ISPT_SUELDO.CalculoReglamento113SinSubsEmp_(SUELDO_BASE)
                '!@ REGLAMENTO_86_ AGUINALDO
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("31").Reglamento = 86 Then
                        ' Only the taxable part counts: the 31 total less its exempt companion
                        ' EX31.
                        Aguinaldo_Grav = .Item("31").Total - .Item("EX31").Total
                        ' Monthly share of the amount. Example: a taxable 3650 gives 3650 / 365 *
                        ' 30.4 = 304.
                        Calculo_AnualAguinaldo = Aguinaldo_Grav / 365 * 30.4
                        ISR_sinAguinaldo = SUELDO_BASE + Calculo_AnualAguinaldo
                        CLS_ISPT_SUELDO_AG.CalculoReglamento113SinSubsEmp_(ISR_sinAguinaldo)
                        ' Marginal tax of the share. Example: tax on 9304 minus tax on 9000.
                        ISR_Aguinaldo = CLS_ISPT_SUELDO_AG.ISPT - CLS_ISPT_SUELDO.ISPT
                        ' Guards the division below. A zero taxable amount adds nothing instead of
                        ' dividing by zero.
                        If Calculo_AnualAguinaldo <> 0 Then
                            Prom_DifISR = ISR_Aguinaldo / Calculo_AnualAguinaldo
                            ' The average marginal rate times the full taxable amount. Example: if
                            ' the 304 share adds 60 of tax, the rate is about 0.197 and the
                            ' adjustment is about 720.
                            Ajuste_ISPT_Agui += (Aguinaldo_Grav * Prom_DifISR)
                        Else
                            Ajuste_ISPT_Agui += 0
                        End If
                    Else
                        Ajuste_ISPT_Agui += 0
                    End If

                    ' 31A uses its whole Total as taxable; no exempt amount is taken off here.
                    If .Item("31A").Reglamento = 86 Then
                        Aguinaldo_Grav = .Item("31A").Total
                        Calculo_AnualAguinaldo = Aguinaldo_Grav / 365 * 30.4
                        ISR_sinAguinaldo = SUELDO_BASE + Calculo_AnualAguinaldo
                        CLS_ISPT_SUELDO_AG.CalculoReglamento113SinSubsEmp_(ISR_sinAguinaldo)
                        ISR_Aguinaldo = CLS_ISPT_SUELDO_AG.ISPT - CLS_ISPT_SUELDO.ISPT
                        If Calculo_AnualAguinaldo <> 0 Then
                            Prom_DifISR = ISR_Aguinaldo / Calculo_AnualAguinaldo
                            Ajuste_ISPT_Agui += (Aguinaldo_Grav * Prom_DifISR)
                        Else
                            Ajuste_ISPT_Agui += 0
                        End If
                    Else
                        Ajuste_ISPT_Agui += 0
                    End If
                    ' When both 31 and 31A qualify, their adjustments are added together. When
                    ' neither does, 51B is set to 0.
                    .Item("51B").Total = Ajuste_ISPT_Agui
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    '!@ Deducciones
    'D51 ISRSegunTablas
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is delegated to CalculaISRNominaSegunTabla; this wrapper only turns its
            ' exceptions into a message box.
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    '!@ Deducciones
    'D51 ISR
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Chooses one of three tax bases. At month end, or once this period's days plus the
        ' month-to-date days pass Dias_Lim, the base is the accumulated month income. Otherwise
        ' this period's income is projected to DiasProyecta days. The monthly tax and credit are
        ' then either reduced by what the month already withheld or scaled back to the days
        ' worked.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Limite_Inferior As Double
                    Dim Cuota_Fija As Double
                    Dim ISPT_Exedente As Double
                    Dim Resultado As Double
                    Dim salario_impuesto As Double
                    Dim Limite_Inferior_Cred As Double
                    Dim Cuota_Fija_Cred As Double
                    Dim ISPT_Exedente_Cred As Double
                    Dim Resultado_Cred As Double
                    Dim Dias_Mes As Integer
                    Dim Dias_Lim As Integer
                    Dim IMPUESTO_BASE As Double
                    ' The day count that a period's income is projected to, and later divided back
                    ' by, in the non-cumulative case.
                    Dim DIAS_PROYECTADOS_MES As Double = gPARAMS02.DiasProyecta

                    Dias_Mes = mPERIODO.Dias
                    ' A Categoria starting with "S" counts 7 days per sequence, any other 15.
                    ' Example: 4 weekly sequences give 28, 2 sequences of 15 give 30.
                    Dias_Lim = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        Dias_Mes = Dias_Mes + 1
                    End If

                    ' Days worked in this period: the sum of the day concepts, including DIASX,
                    ' which the fixed-days method below leaves out.
                    Dim Dias_Efectivamente_Laborados As Double = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total

                    Dias_Efectivamente_Laborados = Dias_Efectivamente_Laborados - .Item("DAUS").Total

                    ' Absences (DAUS) and incapacity (DINCAP) are both subtracted, so a period
                    ' made only of absences ends at zero or below and gets no tax.
                    Dias_Efectivamente_Laborados = Dias_Efectivamente_Laborados - .Item("DINCAP").Total

                    'dias efectivos laborados - Dev Impuestos
                    Dim DiasEFECTIVOS_DEV_IMPUESTOS As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual

                    ' The same day arithmetic on month-to-date accumulations. It decides whether
                    ' the cumulative base applies before month end.
                    DiasEFECTIVOS_DEV_IMPUESTOS -= mANUALES.Item("DAUS").AcumuladoMensual

                    DiasEFECTIVOS_DEV_IMPUESTOS -= mANUALES.Item("DINCAP").AcumuladoMensual

                    ' Clearing these first means an early exit to the Else branch, or a net of
                    ' exactly zero, leaves all of them at zero.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                    .Item("51").Total = 0
                    .Item("51A").Total = 0

                    ' Both conditions must hold. With no taxable PGR1 or no days worked, IMP1,
                    ' SUBS and CRED are all zeroed.
                    If .Item("PGR1").Total > 0 And Dias_Efectivamente_Laborados > 0 Then

                        If mPERIODO.IsMesFin Then
                            ' Month end: the base is this period's PGR1 and PSGR plus their
                            ' month-to-date accumulations.
                            IMPUESTO_BASE = IIf(Dias_Efectivamente_Laborados > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total) + mANUALES.Item("PSGR").AcumuladoMensual, 0)
                        ElseIf Dias_Efectivamente_Laborados + DiasEFECTIVOS_DEV_IMPUESTOS > Dias_Lim Then

                            ' Past Dias_Lim before month end, the base is cumulative in the same
                            ' way as at month end.
                            IMPUESTO_BASE = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual

                        Else
                            ' Projection example: PGR1 plus PSGR of 3000 over 7 days, with
                            ' DiasProyecta 30.4, gives 3000 / 7 * 30.4 ≈ 13028.57.
                            IMPUESTO_BASE = IIf(Dias_Efectivamente_Laborados > 0, ((.Item("PGR1").Total + .Item("PSGR").Total) / Dias_Efectivamente_Laborados * (DIAS_PROYECTADOS_MES)), 0)
                        End If

                        ' A non-zero capture (Cap1 before Cap2 before Cap3) replaces both the PGR1
                        ' total and the base itself, so the captured base is neither cumulated nor
                        ' projected. The check at the top used the PGR1 total from before this
                        ' replacement.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            IMPUESTO_BASE = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            IMPUESTO_BASE = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            IMPUESTO_BASE = .Item("PGR1").Total
                        End If

                        ' The three rows are looked up by the same base: 113 gives the tax bracket
                        ' and 115 gives the credit row.
                        Dim CLS_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IMPUESTO_BASE)
                        Dim CLS_SUBS_EMPLEO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IMPUESTO_BASE)
                        Dim CLS_CRED_EMP = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IMPUESTO_BASE)

                        Limite_Inferior = CLS_ISPT.LimiteInferior
                        Cuota_Fija = CLS_ISPT.CuotaFija
                        ' Excedente is stored as a percentage. Example: base 10000, lower limit
                        ' 8000, 20 percent and fixed quota 500 give 2000 * 0.20 + 500 = 900.
                        ISPT_Exedente = CLS_ISPT.Excedente / 100
                        Resultado = (IMPUESTO_BASE - Limite_Inferior) * ISPT_Exedente + Cuota_Fija

                        ' In the two cumulative cases the month's IMP1 already withheld is
                        ' subtracted, so only the difference is charged now. In the projected case
                        ' the monthly tax is scaled to days worked: 900 / 30.4 * 7 ≈ 207.24.
                        If mPERIODO.IsMesFin Then
                            Resultado = Resultado - mANUALES.Item("IMP1").AcumuladoMensual
                        ElseIf Dias_Efectivamente_Laborados + DiasEFECTIVOS_DEV_IMPUESTOS > Dias_Lim Then
                            Resultado = Resultado - mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            Resultado = Resultado / DIAS_PROYECTADOS_MES * Dias_Efectivamente_Laborados
                        End If

                        .Item("IMP1").Total = Resultado

                        ' A captured IMP1 replaces the computed tax after the calculation.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If

                        .Item("SUBS").Total = 0.0

                        ' The credit is only the CuotaFija of the 115 row. It gets the same
                        ' three-way treatment as the tax: less the month's CRED, or prorated by
                        ' days worked.
                        Cuota_Fija_Cred = CLS_CRED_EMP.CuotaFija
                        If mPERIODO.IsMesFin Then
                            Cuota_Fija_Cred = Cuota_Fija_Cred - mANUALES.Item("CRED").AcumuladoMensual
                        ElseIf Dias_Efectivamente_Laborados + DiasEFECTIVOS_DEV_IMPUESTOS > Dias_Lim Then
                            Cuota_Fija_Cred = Cuota_Fija_Cred - mANUALES.Item("CRED").AcumuladoMensual
                        Else
                            Cuota_Fija_Cred = Cuota_Fija_Cred / DIAS_PROYECTADOS_MES * Dias_Efectivamente_Laborados
                        End If

                        .Item("CRED").Total = Cuota_Fija_Cred

                        ' A captured CRED replaces the computed credit with Cap1.
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If
                    Else
                        .Item("IMP1").Total = 0.0
                        .Item("SUBS").Total = 0.0
                        .Item("CRED").Total = 0.0
                    End If

                    Dim ResultadoIMPPFIN As Double = .Item("IMP1").Total - .Item("CRED").Total

                    ' A net of exactly zero matches neither branch, and 51 and 51A keep the zeros
                    ' set at the start.
                    If ResultadoIMPPFIN > 0 Then
                        .Item("51").Total = ResultadoIMPPFIN
                        .Item("51A").Total = 0.0
                    ElseIf ResultadoIMPPFIN < 0 Then
                        .Item("51").Total = 0.0
                        .Item("51A").Total = ResultadoIMPPFIN
                    End If

                    ' A month-end adjustment that runs only when PERC is positive. It can turn a
                    ' negative IMP1 into a refund in concept 800.
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        Dim DIAS_DEL_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim CADENA_ISPT_DEV As Double = 0
                        CADENA_ISPT_DEV = 0
                        ' Days for the refund: the current period's DVIG, SEPD, DPEND and DVAC,
                        ' less DAUS and the absolute value of DINCAP. A negative incapacity entry
                        ' still reduces the count.
                        CADENA_ISPT_DEV += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        CADENA_ISPT_DEV = CADENA_ISPT_DEV - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                        ' Month-to-date accumulations of the same day concepts are added, with
                        ' DAUS and absolute DINCAP again subtracted.
                        CADENA_ISPT_DEV += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                        CADENA_ISPT_DEV = CADENA_ISPT_DEV - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                        ' When the month's tax has come out below what was already withheld, 800
                        ' takes the positive excess and 51 is cleared. 51A becomes the credit
                        ' prorated over the calendar month. Example: CRED 400, a 30-day month and
                        ' 15 days give -(400 / 30 * 15) = -200.
                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / DIAS_DEL_MES * CADENA_ISPT_DEV) * -1

                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If

                    ' A captured 51 always zeroes 51A. If Cap1, Cap2 and Cap3 are all zero, 51
                    ' keeps its computed total.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0.0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' This check runs after the 51 check. If both 51 and 51A are captured, 51A
                    ' wins and 51 ends at zero.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0.0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave, so a failure can be traced to one employee.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's salary by adding future periods at the daily salary to what has been
    ''' earned so far. It charges the tax on that projection less the IMP1 and CRED already
    ''' accumulated. At month end the net is prorated by the days actually worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Limite_Inferior As Double
                    Dim Cuota_Fija As Double
                    Dim ISPT_Exedente As Double
                    Dim Resultado As Double
                    Dim salario_impuesto As Double
                    Dim Limite_Inferior_Cred As Double
                    Dim Cuota_Fija_Cred As Double
                    Dim ISPT_Exedente_Cred As Double
                    Dim Resultado_Cred As Double
                    Dim PeriodoTrabBimestre As Integer
                    Dim DiasBimestre As Integer
                    Dim DiasDelPeriodo As Integer
                    Dim DiasEfectivosAcumulados As Integer
                    Dim DiasEfectivosProyectados As Integer
                    Dim CLS_ISPTBIM As CLS_TABLAS_IMPUESTOS
                    Dim CLS_CREDBIM As CLS_TABLAS_IMPUESTOS
                    Dim SalarioBimestre As Double
                    Dim ResultadoIMPPFIN As Double
                    Dim Alterna As Integer

                    ' Periods left in the month, counting the current one. Example: SecuenciasMes
                    ' 4 and SecuenciaActual 2 give 3. A non-positive result is raised to 1 below.
                    PeriodoTrabBimestre = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                    ' Only DVIG, SEPD and DVAC count here, and CInt rounds the sum to a whole
                    ' number of days.
                    DiasEfectivosAcumulados = CInt(.Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total)
                    ' Projected days are this period's rounded days plus the month-to-date
                    ' accumulations of the same three concepts.
                    DiasEfectivosProyectados = CInt(((DiasEfectivosAcumulados + mANUALES.Item("DVIG").AcumuladoMensual) + mANUALES.Item("SEPD").AcumuladoMensual) + mANUALES.Item("DVAC").AcumuladoMensual)

                    If PeriodoTrabBimestre <= 0 Then PeriodoTrabBimestre = 1
                    ' For TipoNomina "6" the period length is the days actually counted. Otherwise
                    ' it is 7 only when Categoria is exactly "SEMANAL", and 15 for anything else.
                    If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        DiasDelPeriodo = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                    Else
                        DiasDelPeriodo = DiasEfectivosAcumulados
                    End If
                    ' Days still to come after the current period, which is 0 at month end.
                    ' Example: 3 periods of 7 give 21, less the current 7, leaving 14.
                    Alterna = IIf(mPERIODO.IsMesFin, 0, PeriodoTrabBimestre * DiasDelPeriodo)
                    If Alterna > 0 Then
                        Alterna = Alterna - DiasDelPeriodo
                    End If
                    ' Full-month days for prorating. Example: 4 weekly sequences give 28.
                    DiasBimestre = mPERIODO.SecuenciasMes * IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

                    ' A captured PGR1 uses Cap1 alone as the whole monthly salary, with no
                    ' accumulation or projection added.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        SalarioBimestre = .Item("PGR1").Total
                    Else
                        ' Example: current 2100, month-to-date 2100, SueldoDiario 300 and 14
                        ' future days give 2100 + 2100 + 4200 = 8400.
                        SalarioBimestre = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * Alterna
                    End If

                    ' The check uses the PGR1 total after any capture, so a captured zero leaves
                    ' IMP1, CRED and SUBS at zero.
                    If .Item("PGR1").Total > 0 Then
                        CLS_ISPTBIM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SalarioBimestre)
                        CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SalarioBimestre)
                        CLS_CREDBIM = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SalarioBimestre)
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            Limite_Inferior = CLS_ISPTBIM.LimiteInferior
                            Cuota_Fija = CLS_ISPTBIM.CuotaFija
                            ISPT_Exedente = CLS_ISPTBIM.Excedente / 100
                            Resultado = (SalarioBimestre - Limite_Inferior) * ISPT_Exedente + Cuota_Fija
                            ' The tax on the projected month less the IMP1 already accumulated in
                            ' it.
                            .Item("IMP1").Total = Resultado - mANUALES.Item("IMP1").AcumuladoMensual
                        End If
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            Resultado_Cred = CLS_CREDBIM.CuotaFija
                            ' The credit row's CuotaFija less the CRED already accumulated this
                            ' month.
                            .Item("CRED").Total = Resultado_Cred - mANUALES.Item("CRED").AcumuladoMensual

                        End If
                    Else
                        .Item("IMP1").Total = 0.0
                        .Item("CRED").Total = 0.0
                        .Item("SUBS").Total = 0.0
                    End If

                    ResultadoIMPPFIN = .Item("IMP1").Total - .Item("CRED").Total

                    ' A net of exactly zero sets both 51 and 51A to zero.
                    If ResultadoIMPPFIN > 0 Then
                        ' Before month end, 51 is the net less the 51A accumulated this month. At
                        ' month end that amount is prorated. Example: 600 over DiasBimestre 28,
                        ' with 28 projected days and DAUS 2, gives 600 / 28 * 26 ≈ 557.14.
                        If Not mPERIODO.IsMesFin Then
                            .Item("51").Total = ResultadoIMPPFIN - mANUALES.Item("51A").AcumuladoMensual
                        Else
                            .Item("51").Total = (ResultadoIMPPFIN - mANUALES.Item("51A").AcumuladoMensual) / DiasBimestre * (DiasEfectivosProyectados - .Item("DAUS").Total)
                        End If
                        .Item("51A").Total = 0
                    ElseIf ResultadoIMPPFIN < 0 Then
                        If Not mPERIODO.IsMesFin Then
                            ' For TipoNomina "6" the negative net is scaled by the share of
                            ' counted days not absent. Other payroll types take it whole.
                            .Item("51A").Total = If(mPERIODO.TipoNomina.ToString.Trim <> "6", ResultadoIMPPFIN, ResultadoIMPPFIN / DiasEfectivosAcumulados * (DiasEfectivosAcumulados - .Item("DAUS").Total))
                        Else
                            ' At month end a negative net is prorated in the same way as a
                            ' positive one, by projected days less DAUS over DiasBimestre.
                            .Item("51A").Total = ResultadoIMPPFIN / DiasBimestre * (DiasEfectivosProyectados - .Item("DAUS").Total)
                        End If
                        .Item("51").Total = 0.0
                    Else
                        .Item("51").Total = 0.0
                        .Item("51A").Total = 0.0
                    End If

                    ' Same precedence as in d_51_ISPT_: a captured 51 clears 51A, and a captured
                    ' 51A checked afterwards clears 51, so 51A wins when both are captured.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0.0
                    End If

                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0.0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All the work is delegated to CalculaISRNominaIncisoCMixto with Operacion passed
            ' through unchanged; only its exceptions are handled here.
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects each period on its own, with no month-to-date values. The period income is scaled
    ''' to DiasProyecta days, taxed by the bracket and by the credit row, and both amounts are
    ''' scaled back to the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Limite_Inferior As Double
                    Dim Cuota_Fija As Double
                    Dim ISPT_Exedente As Double
                    Dim Resultado As Double
                    Dim salario_impuesto As Double
                    Dim Limite_Inferior_Cred As Double
                    Dim Cuota_Fija_Cred As Double
                    Dim ISPT_Exedente_Cred As Double
                    Dim Resultado_Cred As Double
                    Dim ResultadoISPTSinSUBS As Double
                    Dim CLS_IMPUESTOS20 As CLS_TABLAS_IMPUESTOS
                    Dim CLS_SUBSIDIOS20 As CLS_TABLAS_IMPUESTOS
                    Dim DIAS_PROYECTADOS_MES As Double = gPARAMS02.DiasProyecta

                    Dim Dias_Efectivamente_Laborados As Double

                    ' Unlike d_51_ISPT_, DIASX is not counted and only DAUS is subtracted;
                    ' incapacity days do not lower the count.
                    Dias_Efectivamente_Laborados = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total

                    Dias_Efectivamente_Laborados = Dias_Efectivamente_Laborados - .Item("DAUS").Total

                    'Laborados
                    If .Item("PGR1").Total > 0 Then

                        ' With zero or negative days the projected base is 0 instead of a division
                        ' by zero. Example: PGR1 of 2100 over 7 days with DiasProyecta 30.4 gives
                        ' 9120.
                        salario_impuesto = IIf(Dias_Efectivamente_Laborados > 0, (.Item("PGR1").Total / Dias_Efectivamente_Laborados * DIAS_PROYECTADOS_MES), 0)

                        ' The first non-zero capture of PGR1 replaces both its total and the base.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            salario_impuesto = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            salario_impuesto = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            salario_impuesto = .Item("PGR1").Total
                        End If

                        CLS_IMPUESTOS20 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(salario_impuesto)
                        CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(salario_impuesto)
                        CLS_SUBSIDIOS20 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(salario_impuesto)

                        Limite_Inferior = CLS_IMPUESTOS20.LimiteInferior
                        Cuota_Fija = CLS_IMPUESTOS20.CuotaFija
                        ISPT_Exedente = CLS_IMPUESTOS20.Excedente / 100

                        ' (base − lower limit) × rate + fixed quota, the same bracket formula as
                        ' the other tax methods.
                        Resultado = (salario_impuesto - Limite_Inferior) * ISPT_Exedente + Cuota_Fija

                        ' Scaled back to days worked. Example: a monthly tax of 900 with
                        ' DiasProyecta 30.4 and 7 days gives about 207.24.
                        Resultado = Resultado / DIAS_PROYECTADOS_MES * Dias_Efectivamente_Laborados

                        .Item("IMP1").Total = Resultado

                        ' A captured IMP1 takes the first non-zero of Cap1, Cap2 and Cap3; if all
                        ' are zero the computed tax stays.
                        If .Item("IMP1").Capturado Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        .Item("SUBS").Total = 0.0

                        Cuota_Fija_Cred = CLS_SUBSIDIOS20.CuotaFija
                        ' The credit is prorated by days worked in the same way as the tax.
                        Cuota_Fija_Cred = Cuota_Fija_Cred / DIAS_PROYECTADOS_MES * Dias_Efectivamente_Laborados

                        .Item("CRED").Total = Cuota_Fija_Cred

                        ' Any non-zero Cap on CRED replaces the prorated credit, whether or not
                        ' CRED is flagged as captured.
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If

                    Else
                        .Item("IMP1").Total = 0.0
                        .Item("SUBS").Total = 0.0
                        .Item("CRED").Total = 0.0
                    End If

                    ' SUBS is always zero by this point, so this is IMP1 less CRED. A net of
                    ' exactly zero sets both 51 and 51A to zero.
                    ResultadoISPTSinSUBS = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    If ResultadoISPTSinSUBS > 0 Then
                        .Item("51").Total = ResultadoISPTSinSUBS
                        .Item("51A").Total = 0
                    ElseIf ResultadoISPTSinSUBS < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ResultadoISPTSinSUBS
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    ' A captured 51 clears 51A and then takes the first non-zero capture.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0.0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' Checked last, so a captured 51A overrides a captured 51 and leaves 51 at
                    ' zero.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0.0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave in the message identifies which employee's calculation failed.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
End Class
