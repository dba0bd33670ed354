' Computes payroll concept totals for one worker in one period and writes them into mCONCEPTOS,
' keyed by concept code. The codes covered are perceptions 45, 46 and 50 and deductions 51 (with
' 51A to 51D), 52 and 53. The methods share that collection, so the order of calls matters: the
' perception methods add their taxable part to "PGR1" (and p_45 adds its exempt part to "EXEN"),
' the tax methods then read "PGR1" as their base, and d_53 copies "45", so it must run after p_45.
' Captured values Cap1, Cap2 and Cap3 generally override computed totals, checked in that order
' with the first nonzero one winning. Each method catches its own exceptions and shows them in a
' message box, and any totals already written stay in place.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb

Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes the food-voucher perception 45 and splits it into exempt and taxable parts. It uses
    ''' the captured amount when "45" is captured; otherwise it uses daily salary times
    ''' current-period days times a factor chosen by worker type. The result is then capped at the
    ''' minimum-wage limit and rounded to whole units.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Counts current-period valid days (DVIG) plus vacation days (DVAC);
                        ' pending days are not included here, unlike in d_51_ISPT_.
                        Dim DIAS_MENSUAL As Integer = .Item("DVIG").Total + .Item("DVAC").Total
                        Dim DIASA_VALE As Integer = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        ' The exemption cap is the worker's minimum wage times 15.2, rounded to
                        ' whole units on the next line. For example, a minimum wage of 100 gives a
                        ' limit of 1520.
                        Dim LIMITE_EXENCION_SUELDO_MINIMO As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 15.2
                        LIMITE_EXENCION_SUELDO_MINIMO = Math.Round(LIMITE_EXENCION_SUELDO_MINIMO, 0)
                        Dim VALES_DESPENSA As Double = 0

                        ' A captured concept whose Cap1 is zero yields 0 here; Cap2 and Cap3 are
                        ' not consulted for this concept.
                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                VALES_DESPENSA = .Item("45").Cap1
                            Else
                                VALES_DESPENSA = 0

                            End If
                        Else

                            ' Only the first character of the trimmed worker type is tested. For
                            ' example, with "S", SueldoDiario 200, 15 days and a factor of 0.1,
                            ' the vouchers come to 300.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Dim FACTOR As Double = gPARAMS02.ValesDespensaSp
                                VALES_DESPENSA = mTRABAJADOR.SueldoDiario * DIAS_MENSUAL * FACTOR
                            Else
                                Dim FACTOR As Double = gPARAMS02.ValesDespensaCp
                                VALES_DESPENSA = mTRABAJADOR.SueldoDiario * DIAS_MENSUAL * FACTOR
                            End If
                        End If

                        ' The cap applies to captured amounts as well as computed ones.
                        If VALES_DESPENSA > LIMITE_EXENCION_SUELDO_MINIMO Then VALES_DESPENSA = LIMITE_EXENCION_SUELDO_MINIMO
                        '-- REGLA DE TRUNCAR A 1
                        If (VALES_DESPENSA - Decimal.Truncate(VALES_DESPENSA)) > 0.5 Then
                            ' Fractions strictly above one half round up and anything else
                            ' truncates: 300.51 becomes 301, while 300.5 becomes 300. Because the
                            ' limit was already rounded to an integer, the rounded value cannot
                            ' exceed it.
                            VALES_DESPENSA = Decimal.Truncate(VALES_DESPENSA) + 1
                        Else
                            VALES_DESPENSA = Decimal.Truncate(VALES_DESPENSA)
                        End If
                        .Item("45").Total = VALES_DESPENSA

                        Dim LIMITE_EXENCION_MENSUAL As Double = IIf(.Item("45").Total <= LIMITE_EXENCION_SUELDO_MINIMO, .Item("45").Total, LIMITE_EXENCION_SUELDO_MINIMO)
                        .Item("EX49").Total = LIMITE_EXENCION_MENSUAL

                        ' EXEN and PGR1 are running totals shared with the other perception
                        ' methods, so they are incremented here rather than assigned.
                        .Item("EXEN").Total += (.Item("EX49").Total)
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        .Item("45").Exento = LIMITE_EXENCION_MENSUAL
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            ' Includes the worker's key so the failing worker can be identified.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes incapacity subsidy 46 from whichever capture is set first. Cap1 counts days paid at
    ''' 40% of the daily salary, Cap2 counts days at the full daily salary, and Cap3 is a fixed
    ''' amount. For example, SueldoDiario 300 with Cap1 3 gives 360. When all three captures are
    ''' zero, the existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SUBSIDIO_POR_INCAP As Double = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' The whole amount is treated as taxable and added to the shared taxable base.
                    .Item("PGR1").Total += .Item("46").Total
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net-salary adjustment 50 takes the first nonzero capture as its amount and is treated as
    ''' fully taxable. With no capture, the existing Total is kept and is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AJUSTE_SUELDOS_NETOS As Double = 0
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
    ''' Computes 51B as the tax attributable to the taxable part of concept 31 when that concept is
    ''' marked Reglamento 86. It taxes the monthly salary alone and then the salary plus a monthly
    ''' slice of the taxable amount. The difference divided by the slice gives an effective rate,
    ''' which is applied to the full taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim IMPUESTOS_ANUAL_DIARIO As New CLS_IMPUESTOS

        ' IMPUESTOS CALCULADOS SOBRE EL SUELDO
        Dim IMPUESTOS_ANUAL As New CLS_IMPUESTOS
        Dim IMPUESTOS_ANUAL_DIARIO2 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' DIAS DEL MES
                Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' SUELDOS MENSUALES
                Dim SUELDO_MENSUAL As Double = (mTRABAJADOR.SueldoDiario * DIAS_MES)
                ' IMPUESTOS CALCULADOS SOBRE EL SUELDO
                IMPUESTOS_ANUAL_DIARIO.CalculoReglamento113SinSubsEmp_(SUELDO_MENSUAL)

                Dim VALOR_REGLAMENTO86, PTU_GRAVADO_MES As Double
                Dim __51B As Double

                If .Item("31").Reglamento = 86 Then
                    VALOR_REGLAMENTO86 = .Item("31").Total - .Item("EX31").Total

                    ' Prorates the yearly taxable amount to a month. For example, 36500 / 365 *
                    ' 30.4 gives 3040.
                    PTU_GRAVADO_MES = (VALOR_REGLAMENTO86 / 365) * 30.4

                    Dim OTROS_INGRESOS As Double = (SUELDO_MENSUAL + PTU_GRAVADO_MES)
                    'CALCULAMOS EL 51 SOBRE EL PTU + EL SUELDO
                    IMPUESTOS_ANUAL.CalculoReglamento113SinSubsEmp_(OTROS_INGRESOS)

                    ' ISPT on each CLS_IMPUESTOS instance holds the result of its
                    ' CalculoReglamento113SinSubsEmp_ call. Continuing the example, if the two
                    ' calls differ by 500, the rate is 500 / 3040, about 0.1645, and 51B comes to
                    ' about 6003 on 36500.
                    Dim DIFERENCIA_IMPUESTOS As Double = (IMPUESTOS_ANUAL.ISPT - IMPUESTOS_ANUAL_DIARIO.ISPT)
                    Dim VALOR_IMPUESTO_POR_PTU As Double = 0

                    ' A zero slice, for example when the exempt part equals the total, skips the
                    ' division and leaves 51B at zero.
                    If PTU_GRAVADO_MES <> 0 Then
                        VALOR_IMPUESTO_POR_PTU = DIFERENCIA_IMPUESTOS / PTU_GRAVADO_MES
                        __51B = VALOR_REGLAMENTO86 * VALOR_IMPUESTO_POR_PTU
                    Else
                        __51B = 0
                    End If
                Else
                    __51B = 0
                End If

                ' Assigns 51B unconditionally, so this method replaces whatever an earlier method
                ' stored there.
                .Item("51B").Total = __51B
            End With
        Catch exc As Exception
            ' The message text names the Reglamento 86 routine rather than the PTU variant.
            MessageBox.Show("CLS_SOLVER.d__REGLAMENTO_86_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes income-tax withholding from the period's ISPT table. It uses PGR1 as the base,
    ''' stores the table tax in IMP1 and the subsidy in CRED, and puts their positive difference in
    ''' 51 or their negative difference in 51A. Captures on 51 or 51A then override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------------------------
        'SEGUN LO MANDADO POR LA LEY DEL ISR DEL 2016.
        '---------------------------------------------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim BASE_TOTAL As Double = .Item("PGR1").Total
                    Dim ISPT As Double = 0
                    Dim SUBSIDIO As Double = 0
                    ' A base of zero or less skips the table lookups, so IMP1 and CRED are both
                    ' set to zero.
                    If BASE_TOTAL > 0 Then
                        ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE_TOTAL)
                        SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE_TOTAL)
                    End If
                    .Item("IMP1").Total = ISPT
                    .Item("CRED").Total = SUBSIDIO

                    Dim ISPT__ As Double = .Item("IMP1").Total - .Item("CRED").Total

                    ' For example, IMP1 500 and CRED 200 give 51 = 300 and 51A = 0. IMP1 100 and
                    ' CRED 250 give 51 = 0 and 51A = -150, stored negative. A difference of
                    ' exactly zero writes neither concept, so their earlier values remain.
                    If ISPT__ > 0 Then
                        .Item("51").Total = ISPT__
                        .Item("51A").Total = 0
                    Else
                        If ISPT__ < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = ISPT__
                        End If
                    End If

                    ' Capturing 51 clears 51A. If every Cap is zero, 51 keeps the computed value.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' Runs after the 51 check, so when both are captured, 51A wins and 51 ends at
                    ' zero.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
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
            ' Reports the worker key together with the exception text.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes withholding on a monthly basis spread over the two halves of a month. It projects a
    ''' monthly base from taxable income per day, applies table 113 for tax and table 115 for
    ''' credit, and prorates both by days. In the second half, it subtracts what was already
    ''' accumulated for the month. The net amount of IMP1 minus SUBS and CRED goes to 51 when
    ''' positive and to 51A otherwise.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------------------------
        'CALCULA EL IMPUESTO A RETENER
        '---------------------------------------------------------------------------------------------------------
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            ' Unlike p_45, this day count also includes pending days (DPEND).
                            Dim DIAS_MENSUAL As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                            Dim DIASA_MENSUAL As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            Dim BASE_MENSUAL As Double

                            ' IsMesInicio selects the first-half formula. For example, PGR1 6000
                            ' over 15 days gives 6000 / 15 * 30.4166 = 12166.64.
                            If mPERIODO.IsMesInicio Then
                                If DIAS_MENSUAL > 0 Then
                                    BASE_MENSUAL = (.Item("PGR1").Total() / DIAS_MENSUAL) * 30.4166
                                Else
                                    BASE_MENSUAL = 0
                                End If
                            Else
                                ' The second half combines this period with the month's
                                ' accumulated PGR1 and days. For example, (6000 + 6000) / 30 *
                                ' 30.4166 again gives 12166.64.
                                BASE_MENSUAL = (.Item("PGR1").Total() + mANUALES.Item("PGR1").AcumuladoMensual)
                                ' Under Option Strict Off, the Double sum is tested as a Boolean:
                                ' any nonzero value is True and zero is False, which keeps the
                                ' division from running on zero days.
                                If (DIAS_MENSUAL + DIASA_MENSUAL) Then
                                    BASE_MENSUAL = BASE_MENSUAL / (DIAS_MENSUAL + DIASA_MENSUAL)
                                    BASE_MENSUAL = BASE_MENSUAL * 30.4166
                                Else
                                    BASE_MENSUAL = 0

                                End If
                            End If

                            ' A PGR1 capture replaces both the period's PGR1 and the base. The
                            ' base is recomputed from this period's days only, even in the second
                            ' half.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                BASE_MENSUAL = (.Item("PGR1").Total / DIAS_MENSUAL) * 30.4166
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                BASE_MENSUAL = (.Item("PGR1").Total / DIAS_MENSUAL) * 30.4166
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                BASE_MENSUAL = (.Item("PGR1").Total / DIAS_MENSUAL) * 30.4166
                            End If

                            '-- ISPT TODO SUELDO -----------------------------------------
                            Dim reglamento113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE_MENSUAL)
                            Dim reglamento114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE_MENSUAL)
                            Dim reglamento115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE_MENSUAL)
                            '-- DATOS  --------------------------------------------------------
                            Dim LI1 As Double = reglamento113.LimiteInferior
                            Dim TOTAL1 As Double = reglamento113.CuotaFija
                            Dim MARGINAL1 As Double = reglamento113.Excedente / 100
                            ' Applies the marginal formula to the table-113 row. For example, with
                            ' base 12166.64, LimiteInferior 10000, Excedente 20 and CuotaFija
                            ' 1000, the monthly tax is 2166.64 * 0.2 + 1000 = 1433.33.
                            Dim ISPT_MENSUAL_T113_ As Double = (BASE_MENSUAL - LI1) * MARGINAL1 + TOTAL1
                            '-- IMPUESTO --------------------------
                            If mPERIODO.IsMesInicio Then '-- PRIMERA QUINCENA
                                ' Prorates the monthly tax to the period's days. For example,
                                ' 1433.33 / 30.4166 * 15 is about 706.85.
                                .Item("IMP1").Total = (ISPT_MENSUAL_T113_ / 30.4166) * DIAS_MENSUAL
                            Else '-- SEGUNDA QUINCENA
                                ' Computes tax for all days of the month so far and subtracts the
                                ' IMP1 already withheld, so the two halves add up to the monthly
                                ' figure. A larger earlier withholding can make this negative.
                                .Item("IMP1").Total = (ISPT_MENSUAL_T113_ / 30.4166) * (DIAS_MENSUAL + DIASA_MENSUAL) - mANUALES.Item("IMP1").AcumuladoMensual
                            End If

                            ' IMP1 captures take effect only when IMP1 is flagged as captured.
                            If .Item("IMP1").Capturado Then
                                If .Item("IMP1").Cap1 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                ElseIf .Item("IMP1").Cap2 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap2
                                ElseIf .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If

                            '-- CREDITO    ------------------------------------------------------
                            Dim TOTAL2 As Double = reglamento115.CuotaFija
                            ' The credit is the table-115 fixed amount, prorated and accumulated
                            ' the same way as the tax.
                            If mPERIODO.IsMesInicio Then '-- PRIMERA QUINCENA
                                .Item("CRED").Total = (TOTAL2 / 30.4166) * DIAS_MENSUAL
                            Else '-- SEGUNDA QUINCENA
                                .Item("CRED").Total = (TOTAL2 / 30.4166) * (DIAS_MENSUAL + DIASA_MENSUAL) - mANUALES.Item("CRED").AcumuladoMensual
                            End If

                            ' Unlike IMP1, CRED captures apply without checking the Capturado
                            ' flag.
                            If .Item("CRED").Cap1 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            ElseIf .Item("CRED").Cap2 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap2
                            ElseIf .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If

                            '-- IMPUESTO A RETENER ----------------------------------------
                            Dim __51 As Double = (.Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total))
                            ' SUBS is read as set elsewhere. A net of zero or less is stored in
                            ' 51A as its negative value.
                            If __51 > 0 Then
                                .Item("51").Total = __51
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = __51
                            End If

                            ' A negative IMP1 is stored as a positive amount in concept 800, and
                            ' both 51 and 51A are cleared.
                            If .Item("IMP1").Total() < 0 Then
                                .Item("800").Total = .Item("IMP1").Total() * -1
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If
                            '-- AJUSTE MANUAL DE RETENCION ISR -----------------------------
                            If .Item("51").Capturado Then
                                ' These captures overwrite only 51; 51A keeps its computed value.
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                            End If
                            '-- PAGO -------------------------------------------------------
                            If .Item("51A").Cap1 <> 0 Then
                                ' 51A captures apply without checking Capturado and run last, so
                                ' 51 and 51A can both end nonzero.
                                .Item("51A").Total = .Item("51A").Cap1
                            ElseIf .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Reports the worker key together with the exception text.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B for two concepts under Reglamento 86, 30 and then 21. Each is measured on its
    ''' own against the tax on the monthly salary, and the two results are summed. It then clears
    ''' the tax concepts for periods flagged IsEspecial but not IsEspecial2.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------------------------
        ' SI EL REGLAMENTO194=86 --> ENTONCES CALCULA EL IMPUESTO SEGUN TABLA NORMAL - TABLA REGLAMENTO194
        ' CON DIAS PROPORCIONALES
        '---------------------------------------------------------------------------------------------------------
        Dim IMPUESTOS_ANUAL_DIARIO As New CLS_IMPUESTOS

        ' IMPUESTOS CALCULADOS SOBRE EL SUELDO
        Dim IMPUESTOS_ANUAL As New CLS_IMPUESTOS
        Dim IMPUESTOS_ANUAL_DIARIO2 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' DIAS DEL MES
                Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' SUELDOS MENSUALES
                Dim SUELDO_MENSUAL As Double = (mTRABAJADOR.SueldoDiario * DIAS_MES)
                ' IMPUESTOS CALCULADOS SOBRE EL SUELDO
                IMPUESTOS_ANUAL_DIARIO.CalculoReglamento113SinSubsEmp_(SUELDO_MENSUAL)

                Dim VALOR_REGLAMENTO86, PTU_GRAVADO_MES As Double
                Dim VALOR_REGLAMENTO86_2, PTU_GRAVADO_MES2 As Double
                Dim __51B_1, __51B_2 As Double

                ' Concept 30 uses its own exempt counterpart, EX30, to get the taxable amount.
                If .Item("30").Reglamento = 86 Then
                    VALOR_REGLAMENTO86 = .Item("30").Total - .Item("EX30").Total

                    PTU_GRAVADO_MES = (VALOR_REGLAMENTO86 / 365) * 30.4

                    Dim OTROS_INGRESOS As Double = (SUELDO_MENSUAL + PTU_GRAVADO_MES)
                    'CALCULAMOS EL 51 SOBRE EL PTU + EL SUELDO
                    IMPUESTOS_ANUAL.CalculoReglamento113SinSubsEmp_(OTROS_INGRESOS)

                    Dim DIFERENCIA_IMPUESTOS As Double = (IMPUESTOS_ANUAL.ISPT - IMPUESTOS_ANUAL_DIARIO.ISPT)
                    Dim VALOR_IMPUESTO_POR_PTU As Double = 0

                    If PTU_GRAVADO_MES <> 0 Then
                        VALOR_IMPUESTO_POR_PTU = DIFERENCIA_IMPUESTOS / PTU_GRAVADO_MES
                        __51B_1 = VALOR_REGLAMENTO86 * VALOR_IMPUESTO_POR_PTU
                    Else
                        __51B_1 = 0

                    End If
                Else
                    __51B_1 = 0
                End If
                'SEGUNDO REGLAMENTO 86

                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 uses EX21 and a separate CLS_IMPUESTOS instance, so the first
                    ' result is not overwritten. Both differences are taken against the same
                    ' salary-only tax.
                    VALOR_REGLAMENTO86_2 = .Item("21").Total - .Item("EX21").Total

                    PTU_GRAVADO_MES2 = (VALOR_REGLAMENTO86_2 / 365) * 30.4
                    Dim OTROS_INGRESOS2 As Double = (SUELDO_MENSUAL + PTU_GRAVADO_MES2)
                    'CALCULAMOS EL 51 SOBRE EL PTU + EL SUELDO
                    IMPUESTOS_ANUAL_DIARIO2.CalculoReglamento113SinSubsEmp_(OTROS_INGRESOS2)
                    ' Each concept is priced as if it were the only extra income in the month; the
                    ' second concept is not stacked on top of the first.
                    Dim DIFERENCIA_IMPUESTOS2 As Double = (IMPUESTOS_ANUAL_DIARIO2.ISPT - IMPUESTOS_ANUAL_DIARIO.ISPT)
                    Dim VALOR_IMPUESTO_POR_PTU2 As Double = 0

                    If PTU_GRAVADO_MES2 <> 0 Then
                        VALOR_IMPUESTO_POR_PTU2 = DIFERENCIA_IMPUESTOS2 / PTU_GRAVADO_MES2
                        __51B_2 = VALOR_REGLAMENTO86_2 * VALOR_IMPUESTO_POR_PTU2
                    Else
                        __51B_2 = 0
                    End If
                Else
                    __51B_2 = 0
                End If

                ' For example, 6003 from concept 30 and nothing from concept 21 give 51B = 6003.
                .Item("51B").Total = __51B_1 + __51B_2

                ' And evaluates both sides. The zeroed IMP1, CRED, 51 and 51A keep their value
                ' only if no tax method runs on this collection afterwards.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch exc As Exception
            ' The message text matches the one in d_51x_REGLAMENTO_86_PTU_, so the two routines
            ' cannot be told apart by it.
            MessageBox.Show("CLS_SOLVER.d__REGLAMENTO_86_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C by applying the worker's effective monthly tax rate to PGR3, unless 51C is
    ''' captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        '---------------------------------------------------------------------------------------------------------
        ' SOLO PARA UNA EMPRESA - RECIBOS 33, 93, ETC DE 1ERA QUINCENA DE MARZO
        '---------------------------------------------------------------------------------------------------------
        Dim PORCIENTO_A_RETENER As Double = 0
        Dim IMPUESTOS_ANUAL As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' A captured 51C with all Caps at zero is forced to zero rather than computed.
                If .Item("51C").Capturado Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    ElseIf .Item("51C").Cap2 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap2
                    ElseIf .Item("51C").Cap3 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap3
                    Else
                        .Item("51C").Total = 0
                    End If
                Else

                    Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim SUELDO_MENSUAL As Double = mTRABAJADOR.SueldoDiario * DIAS_MES

                    IMPUESTOS_ANUAL.CalculoReglamento113_(SUELDO_MENSUAL)
                    ' The effective rate is monthly tax over monthly salary. For example, tax 900
                    ' on salary 9000 is 10%, so PGR3 5000 gives 51C = 500.
                    PORCIENTO_A_RETENER = IMPUESTOS_ANUAL.ISPT / SUELDO_MENSUAL
                    Dim _51C As Double = .Item("PGR3").Total * PORCIENTO_A_RETENER
                    .Item("51C").Total = _51C
                End If
            End With


        Catch exc As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 51D is captured. A nonzero Cap1 is moved into 51B, replacing it, and 51D is
    ''' zeroed. Cap2 or Cap3 sets 51D itself, and no nonzero capture sets 51D to zero. When 51D is
    ''' not captured, nothing changes.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                '-- ISPT TODO SUELDO ------------------------------
                If .Item("51D").Capturado Then
                    If .Item("51D").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51B").Total = .Item("51D").Cap1
                        .Item("51D").Total = 0
                    ElseIf .Item("51D").Cap2 <> 0 Then
                        .Item("51D").Total = .Item("51D").Cap2
                    ElseIf .Item("51D").Cap3 <> 0 Then
                        .Item("51D").Total = .Item("51D").Cap3
                    Else
                        .Item("51D").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero capture to 51B without checking Capturado. With none, 51B keeps
    ''' whatever the Reglamento 86 methods or d_51D stored, so it should run after them.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & exc.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' When captured, only Cap1 is used; Cap2 and Cap3 are ignored here.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then

                    ' Each matching balance adds its discount while the balance exceeds it, and
                    ' otherwise adds the remaining balance. For example, Saldo 1000 and Descuento
                    ' 300 add 300 and leave 700. Saldo 200 and Descuento 300 add 200 and leave 0.
                    For Each modSAL As CLS_SALDOS In mSALDOS
                        If modSAL.ClaveConcepto = "51C" Then
                            Dim _51D = modSAL.Saldo - modSAL.Descuento
                            ' The amount is added to the existing Total, which is not reset first.
                            ' With several matching balances, Total accumulates all of them but
                            ' Saldo keeps only the last one's remainder.
                            mCONCEPTOS.Item("51C").Total += (IIf(_51D > 0, modSAL.Descuento, modSAL.Saldo))
                            mCONCEPTOS.Item("51C").Saldo = IIf(_51D > 0, _51D, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '---------------------------------------------------------------------------------------------------------
        'CALCULA EL IMPUESTO DEL SEGURO SOCIAL : INCLUYE SALARIO MINIMO
        '---------------------------------------------------------------------------------------------------------
        Try
            Dim ENFERMEDAD_MATERNIDAD, INVALIDEZ_VIDA_FIXED, INVALIDEZ_VIDA_VARIABLE, RETIRO, APATIAS_MATERNAS_PATRONAL As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The DF minimum wage from gPARAMS02 is used in every formula below; the
                        ' zone minimum wage is fetched but not used in them.
                        Dim SALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf : Dim SALARIO_MINIMO_ZONA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim DIAS_MENSUAL As Integer = .Item("DVIG").Total

                        If .Item("52").Capturado Then
                            If .Item("52").Cap1 <> 0 Then
                                .Item("52").Total = .Item("52").Cap1
                            ElseIf .Item("52").Cap2 <> 0 Then
                                .Item("52").Total = .Item("52").Cap2
                            ElseIf .Item("52").Cap3 <> 0 Then
                                .Item("52").Total = .Item("52").Cap3
                            Else
                                .Item("52").Total = 0
                            End If
                        ElseIf mTRABAJADOR.SueldoIntegrado < SALARIO_MINIMO * 1.0452 Then
                            .Item("52").Total = 0
                        Else
                            Dim _52A As Double = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                            Dim PTU_GRAVADO_DIARIO As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                            Dim salint = mTRABAJADOR.SueldoIntegrado
                            Dim CPT As Double, PDT As Double, CRPT As Double
                            Dim IVT As Double, CVT As Double, CVST As Integer, IVST As Integer

                            ' Selects rate rows dated up to now, sorted newest first, so row 0
                            ' holds the rates in force. With no row, all rates stay zero and the
                            ' total comes out as zero.
                            Dim dbporc As DataRow() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            If dbporc.Length > 0 Then
                                Dim dbporcimss As DataRow
                                dbporcimss = dbporc(0)
                                CPT = IIf(Not IsDBNull(dbporcimss("cpt")), dbporcimss("cpt"), 0)
                                PDT = IIf(Not IsDBNull(dbporcimss("pdt")), dbporcimss("pdt"), 0)
                                CRPT = IIf(Not IsDBNull(dbporcimss("crpt")), dbporcimss("crpt"), 0)
                                IVT = IIf(Not IsDBNull(dbporcimss("ivt")), dbporcimss("ivt"), 0)
                                CVT = IIf(Not IsDBNull(dbporcimss("cvt")), dbporcimss("cvt"), 0)
                                CVST = IIf(Not IsDBNull(dbporcimss("cvst")), dbporcimss("cvst"), 0)
                                IVST = IIf(Not IsDBNull(dbporcimss("ivst")), dbporcimss("ivst"), 0)
                            End If

                            ' PEV counts valid, pending, vacation and DPXP days; PEI counts DAUS
                            ' days. Both are Integers.
                            Dim PEV As Integer = DIAS_MENSUAL + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total
                            Dim PEI As Integer = .Item("DAUS").Total
                            Dim PEINCAP As Integer = .Item("DINCAP").Total
                            ' This contribution applies only to the salary above three minimum
                            ' wages and counts both PEV and PEI days. For example, salint 500,
                            ' minimum wage 100, CPT 0.4 and 15 days give (500 - 300) * 0.004 * 15
                            ' = 12. A negative result is clamped to zero.
                            ENFERMEDAD_MATERNIDAD = (salint - SALARIO_MINIMO * 3) * (CPT / 100) * (PEV + PEI)
                            If ENFERMEDAD_MATERNIDAD < 0 Then
                                ENFERMEDAD_MATERNIDAD = 0
                            End If
                            INVALIDEZ_VIDA_FIXED = salint * (PDT / 100) * (PEV + PEI)
                            APATIAS_MATERNAS_PATRONAL = salint * (CRPT / 100) * (PEV + PEI)

                            ' This contribution is based on salary capped at IVST minimum wages
                            ' and counts PEV days only. For example, IVST 25 with a minimum wage
                            ' of 100 caps the salary at 2500.
                            If (mTRABAJADOR.SueldoIntegrado) >= (SALARIO_MINIMO * IVST) Then
                                INVALIDEZ_VIDA_VARIABLE = SALARIO_MINIMO * IVST * (IVT / 100) * PEV
                            Else
                                INVALIDEZ_VIDA_VARIABLE = mTRABAJADOR.SueldoIntegrado * (IVT / 100) * PEV
                            End If
                            ' The same cap logic applies with CVST and the CVT rate.
                            If (mTRABAJADOR.SueldoIntegrado) >= (SALARIO_MINIMO * CVST) Then
                                RETIRO = SALARIO_MINIMO * CVST * (CVT / 100) * PEV
                            Else
                                RETIRO = mTRABAJADOR.SueldoIntegrado * (CVT / 100) * PEV
                            End If
                            If ENFERMEDAD_MATERNIDAD < 0 Then
                                ENFERMEDAD_MATERNIDAD = 0
                            End If

                            ' The five components are summed, and 52A is reset to zero.
                            .Item("52").Total = ENFERMEDAD_MATERNIDAD + INVALIDEZ_VIDA_FIXED + APATIAS_MATERNAS_PATRONAL + INVALIDEZ_VIDA_VARIABLE + RETIRO
                            .Item("52A").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------------------------
        'CALCULA EL DE VALES 
        ' 45 --> PROPORCIONALES A DIAS VIGENTES + VACACIONES ?=> NO: ABRIL 2107
        '---------------------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------

End Class
