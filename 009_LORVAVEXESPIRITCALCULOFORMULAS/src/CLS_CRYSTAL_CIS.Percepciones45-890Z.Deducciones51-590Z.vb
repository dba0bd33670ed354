' Computes one worker's payroll concepts for one period: food vouchers (45, 45A), incapacity
' subsidy (46), captured adjustments (50, 56B, 890Z, 590Z) and the withholding concepts 51, 51A
' and 51B. Each method reads and writes items of the shared mCONCEPTOS collection by concept key.
' Many also read month-to-date figures from mANUALES and rates from gPARAMS02. The voucher and
' adjustment methods add their taxable parts into PSGR and PGR1, which d_51_ISPT_ and
' d_51_ISPT_Proyecta use as the taxable base, so those amounts count only if they run first.
' Captured values (Capturado, Cap1 to Cap3) override computed ones, and every method shows
' exceptions in a message box instead of rethrowing them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULO_LINEA_DE_CREDITO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULO_IMPUESTOS

Partial Public Class CLS_CRYSTAL_CIS : Implements I_FORMULARIO

#Region "Vales de Despensa"
    '------------------------------------------------------------------------------
    '-----------------------------Vales de despensa--------------------------------
    '------------------------------------------------------------------------------
    Public Function p_45_ValesDespensa(
                   ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Computes concept 45 and its exempt part from either a captured amount or a monthly
        ' voucher parameter prorated by attendance. The exempt part is limited by a monthly
        ' ceiling that shrinks by what EX49 has already accumulated this month. The method then
        ' copies the exempt amount into 49 and EX49 and adds the taxable remainder to PSGR.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim ValueAsistenciaHoy As Double

                        Dim vUMA As Double
                        Dim TopeDespensa As Double
                        Dim ValesDespensa As Double
                        Dim DiasUMADesp As Double
                        Dim TopeDiasUMA_Desp As Double

                        '------------------------------------------------------------------

                        'DIAS DE TRABAJO
                        ValueAsistenciaHoy = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        ' Because of the parentheses, DAUS days are subtracted and DIASO days are
                        ' added back.
                        ValueAsistenciaHoy -= .Item("DAUS").Total - .Item("DIASO").Total

                        'INGRESO PRIMER DIA
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            ' A worker hired inside the period is credited with calendar days from
                            ' the hire date to the period end, inclusive, replacing the attendance
                            ' sum above; hired on the 10th with a period ending on the 15th gives
                            ' 6.
                            ValueAsistenciaHoy = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If

                        Dim ValueAsistenciaACM As Double
                        ValueAsistenciaACM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                        ValueAsistenciaACM -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual 'Horas de Inca


                        '-----------------------------------------------------------------------------------------
                        'UMA
                        '-----------------------------------------------------------------------------------------
                        Dim DiasMes As Integer
                        ' February is forced to 28 days, so in a leap year the monthly amount is
                        ' divided by 28 rather than 29.
                        DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        If DateAndTime.Month(mPERIODO.FechaInicial) = 2 Then
                            DiasMes = 28
                        End If

                        ' The base rate is UMA_Diario when AplicaUma is the string "SI", otherwise
                        ' SalarioMinimoDf; the exempt rate is chosen the same way but from the
                        ' Exento_UMA flag, so the two can differ.
                        vUMA = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vUMA_Exento As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' DiasUMADesp caps the computed voucher at 15 days of the rate plus DPEND
                        ' days. The exempt ceiling is 30 days of the exempt rate, less accumulated
                        ' EX49, floored at zero. With an exempt rate of 100 and 1200 accumulated,
                        ' the ceiling is 3000 - 1200 = 1800.
                        DiasUMADesp = vUMA * (15 + .Item("DPEND").Total)
                        TopeDiasUMA_Desp = vUMA_Exento * 30


                        '-----------------------------------------------------------------------------------------

                        TopeDiasUMA_Desp = TopeDiasUMA_Desp - mANUALES.Item("EX49").AcumuladoMensual
                        If TopeDiasUMA_Desp <= 0 Then TopeDiasUMA_Desp = 0

                        ValesDespensa = 0
                        ' A captured concept takes its amount from Cap1 only; the exempt part is
                        ' the smaller of that amount and the remaining ceiling, and the
                        ' DiasUMADesp cap does not apply here.
                        If .Item("45").Capturado Then

                            If .Item("45").Cap1 <> 0 Then
                                ValesDespensa = .Item("45").Cap1
                            Else
                                ValesDespensa = 0
                            End If

                            If ValesDespensa > TopeDiasUMA_Desp Then
                                TopeDespensa = TopeDiasUMA_Desp
                            Else
                                TopeDespensa = ValesDespensa
                            End If
                        Else

                            ' Without a capture, only workers whose CategoriaFactor is "S" get
                            ' vouchers: ValesDespensaSc / DiasMes × attendance, e.g. 3000 / 30 ×
                            ' 15 = 1500; every other category gets zero.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                ValesDespensa = (gPARAMS02.ValesDespensaSc / DiasMes) * ValueAsistenciaHoy
                            Else
                                ValesDespensa = 0
                            End If

                            ' The computed amount is first capped at DiasUMADesp, and then the
                            ' exempt part is limited to the remaining monthly ceiling.
                            If ValesDespensa > DiasUMADesp Then ValesDespensa = DiasUMADesp
                            If ValesDespensa > TopeDiasUMA_Desp Then
                                TopeDespensa = TopeDiasUMA_Desp
                            Else
                                TopeDespensa = ValesDespensa
                            End If
                        End If


                        '------------------------------------------------------------------------------------------
                        '------------------------------------------------------------------------------------------
                        If ValesDespensa > 0 Then

                            ' Nothing is written when the amount is zero or negative, so 45, 49,
                            ' EX49 and PSGR keep whatever values they already had. Otherwise PSGR
                            ' grows by Total - Exento, e.g. 1500 - 1200 = 300 taxable.
                            .Item("45").Total = ValesDespensa
                            .Item("45").Exento = TopeDespensa

                            'Suma al Salario Diario S/Infonavit
                            With .Item("49")
                                ' 49 and EX49 both receive the exempt amount. EX49 is the same
                                ' concept whose monthly accumulation reduces the ceiling above.
                                .Total = TopeDespensa
                            End With
                            With .Item("EX49")
                                .Total = TopeDespensa
                            End With
                            'IF Para obtener salario GRAVADO.
                            .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's key so the failing record can be found; the
            ' function returns no value either way.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & ") : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A as a fully taxable voucher complement, either from captured values or,
    ''' for mixed-control workers, as 10% of the daily wage per attended day, capped at the
    ''' UMA-or-minimum rate per day.
    ''' </summary>
    Public Function p_45A_ComplementoVales(
                ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' Resetting Total first means every path that assigns nothing leaves 45A at zero
                ' rather than a stale value. LoadKardexBasico is called on the worker before any
                ' figure is read.
                .Item("45A").Total = 0
                With mTRABAJADOR
                    .LoadKardexBasico()
                End With

                Dim ValueAsistenciaHoyM As Double
                Dim ValueAsistenciaAcmM As Double
                Dim vUMA As Double


                Dim DiasMes As Double
                DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))


                ' Attendance here is DVIG + DVAC + SEPD + DPEND - DAUS + DIASO.
                ValueAsistenciaHoyM = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ValueAsistenciaHoyM -= .Item("DAUS").Total
                ValueAsistenciaHoyM += .Item("DIASO").Total


                ValueAsistenciaAcmM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                ValueAsistenciaAcmM -= mANUALES.Item("DAUS").AcumuladoMensual
                ValueAsistenciaAcmM += mANUALES.Item("DIASO").AcumuladoMensual

                vUMA = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ValesDespensa As Double = vUMA * ValueAsistenciaHoyM
                ValesDespensa = Math.Round(ValesDespensa)

                ' When captured, a nonzero Cap3 is used as a fixed amount. Otherwise, only
                ' category "S" workers get Cap1 prorated over the month. Any other category leaves
                ' 45A at zero.
                If .Item("45A").Capturado Then

                    If .Item("45A").Cap3 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap3
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' DiasMes here is the real length of the month, including 29 in a
                        ' leap-year February, unlike p_45_ValesDespensa, which forces 28.
                        .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * ValueAsistenciaHoyM
                    End If
                Else

                    'Si es Control Mixto
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" And (Mid(mPERIODO.Categoria, 1, 1) = "M" Or Mid(mPERIODO.Categoria, 1, 1) = "Q") Then
                        ' Applies only to CategoriaFactor "C" when the period category starts with
                        ' "M" or "Q". ValesDespensa becomes the cap: the rate times attendance
                        ' days.
                        ValesDespensa = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * ValueAsistenciaHoyM

                        ' With a daily wage of 500 and 15 days this gives 50 × 15 = 750; if the
                        ' rate were 40, the cap would be 600 and the total would be cut to 600.
                        .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * ValueAsistenciaHoyM


                        If .Item("45A").Total > ValesDespensa Then
                            .Item("45A").Total = ValesDespensa
                        End If
                    End If
                End If

                ' Nothing in 45A is exempt, so the taxable part equals the total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Subsidio por Incapacidades [46]"
    '------------------------------------------------------------------------------
    '-----------------------------Subsidio por Incapacidad-------------------------
    '------------------------------------------------------------------------------
    Public Function p_46_SUBSIDIO_POR_INCAP_(
                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 46 is computed only when the Subsidio_Incap parameter is nonzero. The first
        ' nonzero capture decides the formula: Cap1 days at 40% of the daily wage, Cap2 days at
        ' the full wage, or Cap3 as a fixed amount. A wage of 400 with Cap1 = 3 gives 400 × 0.4 ×
        ' 3 = 480.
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

                    ' A parameter of 1 makes the whole amount taxable and 2 makes it all exempt.
                    ' Any other nonzero value leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        'Considerando Subsidio por Incapacidad GRAVADO 
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        'Considerando Subsidio por Incapacidad EXENTO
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
#Region "Ajuste de Calculo Neto [50, 51B]"
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as concept 50 and adds it to the taxable
    ''' income total PGR1, so it must run before the tax methods that read PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If all three captures are zero, Total keeps its prior value and that value is
                ' still added to PGR1. The concept is treated as entirely taxable.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If


                'Total Ingresos Gravados
                .Item("PGR1").Total += CDbl(.Item("50").Total)


                '------------------------------------------------------------
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as concept 50, applied to 56B: the first nonzero capture becomes the total, it
    ''' is added to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(
                ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If


                'Total Ingresos Gravados
                .Item("PGR1").Total += CDbl(.Item("56B").Total)


                '------------------------------------------------------------
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when the concept is captured; otherwise its total is left
    ''' untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Deduction counterpart of 890Z: a captured 590Z takes Cap1 as its total, otherwise it is left
    ''' as it was.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes 51B as the extra tax caused by the concepts 08A, 31 and 31A when they are flagged
    ''' with Reglamento 86. For each one, a monthly share is spread over the worker's regular
    ''' monthly salary. The tax on salary plus share is compared with the tax on salary alone, and
    ''' that difference turns into a rate applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(
                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim Salario_Integrado_Diario As Double
        Dim Salario_Integrado_Mensual As Double
        Dim ISR_Reglamento_86_Empleado As Double
        Dim ISR_Reglamento_86_Empresa As Double
        Dim TotalIngresos As Double
        Dim TotalDeducciones As Double
        Dim ISR_Reglamento_86_PTU As Double
        Dim IngresoGravadoMas2MeseAnteriores As Double
        Dim IngresoEtMas2MeseAnteriores As Double
        Dim iTablas As New CLS_IMPUESTOS
        Dim iTablasIng As New CLS_IMPUESTOS
        Dim iTablasEt As New CLS_IMPUESTOS


        Try
            With mCONCEPTOS
                Dim DiasMes As Integer
                DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                '--------------------------------------------------------------------------------------------
                Salario_Integrado_Diario = mTRABAJADOR.SueldoDiario
                ' The regular monthly salary is always 30 daily wages, whatever the length of the
                ' month.
                Salario_Integrado_Mensual = Salario_Integrado_Diario * 30
                ISR_Reglamento_86_Empresa = 0
                ISR_Reglamento_86_PTU = 0
                ' iTablas holds the tax on the regular salary alone; each concept below recomputes
                ' iTablasIng before reading its ISPT, so reusing that one object across the three
                ' blocks is harmless.
                iTablas.CalculoReglamento113SinSubsEmp_(Salario_Integrado_Mensual)
                ' A captured 51B takes Cap1 and skips the whole calculation.
                If .Item("51B").Capturado Then

                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'Aguinaldo
                    If .Item("08A").Reglamento = 86 Then
                        IngresoEtMas2MeseAnteriores = .Item("08A").Total
                        Dim CantidadMensual As Double
                        ' The monthly share is amount / 365 × 30.4. A daily wage of 300 gives a
                        ' 9000 monthly salary. With 08A at 3650 the share is 304. If tax on 9304
                        ' exceeds tax on 9000 by 30.4, the factor is 0.1 and the result is 365. A
                        ' zero share avoids the division and yields zero.
                        CantidadMensual = IngresoEtMas2MeseAnteriores / 365 * 30.4
                        Dim Salario_Integradomas2Meses As Double
                        Salario_Integradomas2Meses = Salario_Integrado_Mensual + CantidadMensual
                        iTablasIng.CalculoReglamento113SinSubsEmp_(Salario_Integradomas2Meses)
                        Dim Dif As Double
                        Dim FactorD As Double
                        Dim BaseGravable As Double
                        Dif = iTablasIng.ISPT - iTablas.ISPT
                        If CantidadMensual <> 0 Then
                            FactorD = Dif / CantidadMensual
                            BaseGravable = IngresoEtMas2MeseAnteriores * FactorD

                            ISR_Reglamento_86_PTU = BaseGravable
                        Else

                            ISR_Reglamento_86_PTU = 0
                        End If
                    Else
                        ISR_Reglamento_86_PTU = 0
                    End If
                    'Prima Dominical
                    If .Item("31").Reglamento = 86 Then 'se agrega el .Reglamento
                        ' For 31 only the taxable part, 31 minus EX31, is spread. Its result is
                        ' added to the running company total rather than assigned.
                        IngresoGravadoMas2MeseAnteriores = .Item("31").Total - .Item("EX31").Total
                        Dim CantidadMensual As Double
                        CantidadMensual = IngresoGravadoMas2MeseAnteriores / 365 * 30.4
                        Dim Salario_Integradomas2Meses As Double
                        Salario_Integradomas2Meses = Salario_Integrado_Mensual + CantidadMensual
                        iTablasIng.CalculoReglamento113SinSubsEmp_(Salario_Integradomas2Meses)
                        Dim Dif As Double
                        Dim FactorD As Double
                        Dim BaseGravable As Double
                        Dif = iTablasIng.ISPT - iTablas.ISPT
                        If CantidadMensual <> 0 Then
                            FactorD = Dif / CantidadMensual
                            BaseGravable = IngresoGravadoMas2MeseAnteriores * FactorD

                            ISR_Reglamento_86_Empresa += BaseGravable
                        Else

                            ISR_Reglamento_86_Empresa += 0
                        End If
                    Else
                        ISR_Reglamento_86_Empresa += 0
                    End If
                    'Prima Vacacional
                    If .Item("31A").Reglamento = 86 Then 'se agrega el .Reglamento
                        ' For 31A the full total is spread, with no exempt part subtracted.
                        IngresoGravadoMas2MeseAnteriores = .Item("31A").Total
                        Dim CantidadMensual As Double
                        CantidadMensual = IngresoGravadoMas2MeseAnteriores / 365 * 30.4
                        Dim Salario_Integradomas2Meses As Double
                        Salario_Integradomas2Meses = Salario_Integrado_Mensual + CantidadMensual
                        iTablasIng.CalculoReglamento113SinSubsEmp_(Salario_Integradomas2Meses)
                        Dim Dif As Double
                        Dim FactorD As Double
                        Dim BaseGravable As Double
                        Dif = iTablasIng.ISPT - iTablas.ISPT
                        If CantidadMensual <> 0 Then
                            FactorD = Dif / CantidadMensual
                            BaseGravable = IngresoGravadoMas2MeseAnteriores * FactorD
                            ISR_Reglamento_86_Empresa += BaseGravable
                        Else

                            ISR_Reglamento_86_Empresa += 0
                        End If
                    Else
                        ISR_Reglamento_86_Empresa += 0
                    End If

                    'Calculo ISPT para concepto 51B
                    .Item("51B").Total = ISR_Reglamento_86_Empresa + ISR_Reglamento_86_PTU
                    ' The 08A result and the 31/31A results are summed, and a negative sum is
                    ' clamped to zero.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla with the same worker, period and concepts. Being
    ''' Overridable, a derived class can replace this rule.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes period tax IMP1, credit CRED and the withholding 51 or balance 51A. When the period
    ''' is not month-end, month-to-date taxable income is projected to a full month using
    ''' DiasProyecta. The monthly tax comes from table 113 and the credit from table 115. The
    ''' results are scaled back to the days attended; at month-end the amounts already withheld this
    ''' month are subtracted instead.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(
                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '-----------------------------------------
                    '-----------------------------------------
                    '------------
                    '[A7]
                    Dim ValueDiasProyecta As Double
                    Dim ValueAsistenciaHoyMs9 As Double
                    Dim ValueBase As Double
                    Dim ValueCuotaFija As Double
                    Dim ValueExcedente As Double
                    Dim CalculoISR As Double
                    Dim ValueAsistenciaAcmM As Double
                    Dim ValueImpuesto As Double
                    Dim ValueCredito As Double

                    Dim tImpuestos As CLS_TABLAS_IMPUESTOS

                    ValueDiasProyecta = gPARAMS02.DiasProyecta


                    '------
                    '[F9,F10,F11,F20,F38]
                    ValueAsistenciaHoyMs9 = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    ' Attendance for this calculation adds DIASC and subtracts DAUS but, unlike
                    ' the voucher methods, ignores DIASO.
                    ValueAsistenciaHoyMs9 = ValueAsistenciaHoyMs9 - .Item("DAUS").Total

                    ValueAsistenciaAcmM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                    ValueAsistenciaAcmM = ValueAsistenciaAcmM - mANUALES.Item("DAUS").AcumuladoMensual


                    '----------------------------------------------
                    If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then
                        'P10+P22
                        Dim ResultadoGravado As Double = 0

                        '----------------------------------------------
                        'Base Gravable para Impuesto a Retener en Aguinaldo
                        '----------------------------------------------
                        If mPERIODO.IsMesFin = True Then
                            ' At month-end the base is the month's actual taxable income:
                            ' accumulated plus current PGR1 and PSGR, with no projection. Zero
                            ' attendance gives a base of zero.
                            ResultadoGravado = IIf(ValueAsistenciaHoyMs9 > 0,
                                                    mANUALES.Item("PGR1").AcumuladoMensual +
                                                    .Item("PGR1").Total +
                                                    mANUALES.Item("PSGR").AcumuladoMensual +
                                                    .Item("PSGR").Total, 0)
                        Else
                            ' Projection example: 6000 of taxable income over 15 days with
                            ' DiasProyecta 30.4 gives 6000 / 15 × 30.4 = 12160. IIf evaluates both
                            ' arms, so the division also runs when attendance is zero. With
                            ' Doubles this gives Infinity or NaN rather than an exception, and the
                            ' 0 arm is what is returned.
                            ResultadoGravado = IIf(ValueAsistenciaHoyMs9 > 0,
                                                   ((mANUALES.Item("PGR1").AcumuladoMensual +
                                                    .Item("PGR1").Total +
                                                    mANUALES.Item("PSGR").AcumuladoMensual +
                                                    .Item("PSGR").Total) /
                                                    ValueAsistenciaHoyMs9 * ValueDiasProyecta), 0)
                        End If

                        'Sobreescribe Valores si es Fijo
                        If .Item("PGR1").Cap1 <> 0 Then
                            ' The first nonzero PGR1 capture replaces both the period total and
                            ' the taxable base, so a captured value is taxed as a monthly base
                            ' without projection.
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            ResultadoGravado = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            ResultadoGravado = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            ResultadoGravado = .Item("PGR1").Total
                        End If

                        '----------------------------------------------

                        tImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ResultadoGravado)
                        CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ResultadoGravado)
                        Dim tCredito As CLS_TABLAS_IMPUESTOS
                        tCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ResultadoGravado)

                        '--------------
                        'LIMITE INFERIOR
                        ValueBase = tImpuestos.LimiteInferior
                        'CUOTA FIJA
                        ValueCuotaFija = tImpuestos.CuotaFija
                        'EXCEDENTE
                        ValueExcedente = tImpuestos.Excedente / 100
                        'Fin Leyendas Formula federales
                        '--------------
                        'Para Aderezos
                        CalculoISR = (ResultadoGravado - ValueBase) * ValueExcedente + ValueCuotaFija
                        'CUOTA FIJA + Valuebase + Valueexedente

                        If mPERIODO.IsMesFin = True Then
                            ' Monthly tax is (base - LimiteInferior) × Excedente% + CuotaFija;
                            ' e.g. (12160 - 10000) × 0.20 + 800 = 1232. At month-end, the IMP1
                            ' already accumulated this month is subtracted, leaving the balance
                            ' still due.
                            CalculoISR = CalculoISR - mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            ' Outside month-end, the projected monthly tax is scaled back: 1232 /
                            ' 30.4 × 15 is about 607.89.
                            CalculoISR = CalculoISR / ValueDiasProyecta * ValueAsistenciaHoyMs9 'Calculo Quincenal
                        End If
                        .Item("IMP1").Total = CalculoISR
                        'Si el IMpuesto1 fue capturado Cap1
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If
                        'SUBSIDIO NO APLICA 
                        .Item("SUBS").Total = 0

                        'P5
                        'Credito Diario Fijo
                        ValueCredito = tCredito.CuotaFija

                        If mPERIODO.IsMesFin = True Then
                            ValueCredito = ValueCredito - mANUALES.Item("CRED").AcumuladoMensual
                            ' At month-end the credit is the table's fixed credit minus CRED
                            ' already accumulated, prorated by mPERIODO.Dias. Otherwise it is
                            ' prorated by DiasProyecta like the tax.
                            ValueCredito = ValueCredito / mPERIODO.Dias * ValueAsistenciaHoyMs9 'Calculo Mensual
                        Else
                            ValueCredito = ValueCredito / ValueDiasProyecta * ValueAsistenciaHoyMs9 'Calculo Quincenal
                        End If

                        .Item("CRED").Total = ValueCredito
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If


                    Else

                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0

                    End If


                    'P6  Impuesto a Retener
                    Dim ResultadoISR As Double
                    ' A positive net goes to 51 and a negative net to 51A as a negative amount. An
                    ' exact zero matches neither branch, so both keep their previous values.
                    ResultadoISR = .Item("IMP1").Total - .Item("CRED").Total
                    If ResultadoISR > 0 Then
                        '  Z.I.22  +K.I.20+9-(S.I.13+M.I.14)>0
                        .Item("51").Total = ResultadoISR
                        .Item("51A").Total = 0


                    ElseIf ResultadoISR < 0 Then ' ZF Anual negativo dice Saldo a Favor.
                        .Item("51").Total = 0
                        .Item("51A").Total = ResultadoISR

                    End If

                    'P7 Calculo Devolucion de ISR teniendo un 51-Impuesto Retenido.
                    If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then
                        ' The month-end refund branch only runs when PERC is positive.
                        ' DiasProyectar counts current plus month-to-date attendance, minus
                        ' absences and incapacity days.
                        Dim DiasMes As Integer
                        DiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        Dim DiasProyectar As Double = 0
                        DiasProyectar += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        ' The IIf takes the absolute value of DINCAP, so incapacity days are
                        ' subtracted whether they are stored as positive or negative.
                        DiasProyectar = DiasProyectar - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        DiasProyectar += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        DiasProyectar = DiasProyectar - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                        If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                            ' For workers with Aplica_Dev_ISR and a negative IMP1, the overpaid
                            ' tax goes to 800 as a positive amount. 51A becomes minus CRED /
                            ' DiasMes × DiasProyectar, replacing the net computed above.
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / DiasMes * DiasProyectar * -1)
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            ' Without Aplica_Dev_ISR, a negative IMP1 is discarded: tax, credit,
                            ' 51 and 51A are all zeroed, so no refund or balance is carried.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If


                    End If

                    ' Captured withholdings override everything computed above. 51A is checked
                    ' last, so if both 51 and 51A are captured, 51A wins and 51 ends at zero.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Projects tax over the remaining pay sequences of the month. The current taxable income is
    ''' multiplied by the sequences still to pay and added to the month's accumulation. The monthly
    ''' tax and credit less what was already accumulated are then spread evenly over those
    ''' sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(
                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '-------------------------------------------------------------------------

                    'IMPUESTOS NO PROMEDIADOS
                    '------------------
                    '53 Z.I.22 (salario gravado sin prom)x Diasdepago
                    Dim DiasPago As Integer
                    ' DiasPago counts the pay sequences left in the month, including this one.
                    ' With two sequences per month, the first gives 2 and the second gives 1. A
                    ' value of zero or less is raised to 1 so the divisions below never divide by
                    ' zero.
                    DiasPago = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If DiasPago <= 0 Then DiasPago = 1

                    Dim ValueBase As Double
                    Dim ValueCuotaFija As Double
                    Dim ValueExcedente As Double
                    Dim SueldoGravadoMensual_113 As Double
                    Dim tImpuestos As CLS_TABLAS_IMPUESTOS
                    Dim tCredito As CLS_TABLAS_IMPUESTOS
                    Dim ValueCredito As Double


                    'Siempre se multiplica por los dias faltantes
                    If .Item("PGR1").Capturado Then
                        ' A captured PGR1 is taken as the complete monthly base, with no
                        ' multiplication or accumulation added.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        SueldoGravadoMensual_113 = .Item("PGR1").Total
                    Else
                        ' With 5000 taxable this period, 2 sequences left and 3000 accumulated,
                        ' the monthly base is 5000 × 2 + 3000 = 13000.
                        SueldoGravadoMensual_113 = (.Item("PGR1").Total * DiasPago) + mANUALES.Item("PGR1").AcumuladoMensual
                    End If
                    ' The test is on the period's PGR1, not the projected base, so zero current
                    ' taxable income zeroes tax, credit and subsidy even if the month has earlier
                    ' income.
                    If .Item("PGR1").Total > 0 Then

                        tImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoGravadoMensual_113)

                        'Aguinaldo Gravado con isr general ref art 142 lisr
                        CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoGravadoMensual_113)
                        tCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoGravadoMensual_113)

                        'Fin Leyendas Formula federales
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            'LIMITE INFERIOR
                            '------------------
                            ValueBase = tImpuestos.LimiteInferior
                            'CUOTA FIJA
                            '------------------
                            ValueCuotaFija = tImpuestos.CuotaFija
                            'EXCEDENTE
                            '------------------
                            ValueExcedente = tImpuestos.Excedente / 100
                            '------------------
                            'Para Aderezos
                            Dim CalculoISR As Double

                            CalculoISR = (SueldoGravadoMensual_113 - ValueBase) * ValueExcedente + ValueCuotaFija
                            ' The month's total tax on the projected base, minus IMP1 already
                            ' accumulated, is what remains to withhold over the rest of the month.
                            .Item("IMP1").Total = CalculoISR - mANUALES.Item("IMP1").AcumuladoMensual


                        End If

                        'Credito Diario Fijo
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            ValueCredito = tCredito.CuotaFija
                            .Item("CRED").Total = ValueCredito - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        '---------------------------------
                        .Item("IMP1").Total = .Item("IMP1").Total / DiasPago
                        ' Both IMP1 and CRED are divided by DiasPago, captured values included, so
                        ' a captured IMP1 or CRED is treated as the amount for the remaining month
                        ' rather than for this period.
                        .Item("CRED").Total = .Item("CRED").Total / DiasPago
                    Else

                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0

                    End If

                    'Impuesto a Retener
                    Dim ResultadoISR As Double
                    ' Positive net goes to 51, negative to 51A, and an exact zero leaves both as
                    ' they were.
                    ResultadoISR = .Item("IMP1").Total - .Item("CRED").Total
                    If ResultadoISR > 0 Then
                        '  Z.I.22  +K.I.20+9-(S.I.13+M.I.14)>0
                        .Item("51").Total = ResultadoISR
                        .Item("51A").Total = 0


                    ElseIf ResultadoISR < 0 Then ' ZF Anual negativo dice Saldo a Favor.
                        .Item("51").Total = 0
                        .Item("51A").Total = ResultadoISR

                    End If


                    '-----------------------------------------------------------
                    If .Item("51").Capturado Then
                        ' A captured 51 takes its first nonzero capture and clears 51A; if all
                        ' captures are zero the computed 51 stays.
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If
                    ' Because this check runs after the one for 51, a captured 51A overrides a
                    ' captured 51 and zeroes it.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If

                    '-------------------------------------------------------------------------

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged. Being
    ''' Overridable, a derived class can substitute its own projection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)


        Try
            'manda llamar a la funcion que proyecta mixtos segun inciso C.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


#End Region

End Class
