' Payroll routines on the partial class CLS_LORVINOR that read and write entries of a concept
' collection keyed by codes such as "46", "PGR1", "IMP1", "CRED", "51" and "51A". The perception
' routines set a concept's Total from its first nonzero capture field, add that Total to PGR1 and
' mark all of it as taxed (Gravado). The 51 routines read PGR1 as the tax base, so the perception
' routines have to run before them. Each 51 variant turns the base into a tax through bracket
' tables (lower limit, fixed quota, percent over the limit) and subtracts a credit, and sometimes
' a subsidy. The net goes to 51 when positive or to 51A when negative, and captured 51 and 51A
' values are applied last. No routine assigns a return value: results exist only in the
' collections passed in, and any exception is shown in a message box and then swallowed.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.BaseDeDatos

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets the Total of concept 46 from the first nonzero capture field. Cap1 counts units of 40%
    ''' of the daily salary, Cap2 counts whole daily salaries, and Cap3 is an amount taken as is. If
    ''' all three are zero, Total keeps whatever value it already had, and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 wins over Cap2, and Cap2 over Cap3. Example: with SueldoDiario 500, Cap1 =
                ' 3 gives 500 * 0.4 * 3 = 600, while Cap1 = 0 and Cap2 = 3 gives 1500.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' PGR1 accumulates with +=, so running this routine twice in one calculation adds
                ' concept 46 to the tax base twice.
                .Item("PGR1").Total += .Item("46").Total
                ' Exento is forced to zero, so Gravado always equals Total.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 46, except that every capture field is a direct amount copied into
    ''' Total. The first nonzero field among Cap1, Cap2 and Cap3 wins.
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
    ''' Same capture-to-Total pattern for concept 56B, and its Total is added to PGR1 in full as
    ''' taxed.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Computes a tax for concepts 31 and 31A when their Reglamento is 86, using a rate approach.
    ''' It taxes a monthly salary with and without a monthly slice of the concept, and takes the
    ''' extra tax per unit of that slice as a rate. The rate is then applied to the whole concept
    ''' amount, and the sum for both concepts is stored in 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim LimiteInferior, CuotaFija, Excedente, ImpuestoSegunTarifaSinSueldoEventual, SueldoDiario, AFEC, AFAC, AINC, ImpuestoProporcional, ImpuestoACalcular, ProporcionImpuestoSinSubsEmp As Double
        Dim DiasMes As Double
        Dim ReglamentoTotal As Double
        Dim OBJI_SUELDO As New CLS_IMPUESTOS
        Dim OBJI_NUEVO_SUELDO As New CLS_IMPUESTOS
        Dim IMPUESTO_POR_REGLAMENTO As New CLS_IMPUESTOS

        Try
            CONCEPTOS = mCONCEPTOS

            ' Dias del mes
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Sueldo Mensual
            SueldoDiario = mTRABAJADOR.SueldoDiario * 30

            ' Starts the accumulator at zero. 51B is overwritten at the end rather than added to,
            ' so calling this routine again gives the same result.
            ReglamentoTotal = 0

            ' The tax on the monthly salary alone (daily salary times 30) is the baseline. Both
            ' concepts measure their extra tax against it through ISPT.
            OBJI_SUELDO.CalculoReglamento113SinSubsEmp_(SueldoDiario)

            If CONCEPTOS.Item("31").Reglamento = 86 Then
                ' For concept 31, only the part above its exempt counterpart EX31 is used.
                AFEC = CONCEPTOS.Item("31").Total - CONCEPTOS.Item("EX31").Total

                ' Daria segmento gravado en funcion de AFAC (Sin Nec)
                AFAC = AFEC / 365 * 30.4

                ' The monthly slice is AFEC / 365 * 30.4. Example: AFEC 3650 gives a slice of 304,
                ' and the salary plus 304 is taxed again.
                ImpuestoACalcular = SueldoDiario + AFAC

                OBJI_NUEVO_SUELDO.CalculoReglamento113SinSubsEmp_(ImpuestoACalcular)

                AINC = OBJI_NUEVO_SUELDO.ISPT - OBJI_SUELDO.ISPT
                If AFAC <> 0 Then
                    ' Rate = extra tax / slice. Example: an extra tax of 30.4 on a slice of 304
                    ' gives 0.1, so AFEC 3650 adds 365 to the total. A zero slice adds nothing,
                    ' which avoids dividing by zero.
                    ProporcionImpuestoSinSubsEmp = AINC / AFAC
                    ReglamentoTotal += (AFEC * ProporcionImpuestoSinSubsEmp)
                Else
                    ReglamentoTotal += 0
                End If
            Else
                ReglamentoTotal += 0
            End If


            If CONCEPTOS.Item("31A").Reglamento = 86 Then
                ' Concept 31A uses its full Total with no exempt part subtracted. It then follows
                ' the same slice, rate and accumulate steps as concept 31.
                AFEC = CONCEPTOS.Item("31A").Total

                ' Daria segmento gravado en funcion de AFAC (Sin Nec)
                AFAC = AFEC / 365 * 30.4

                ImpuestoACalcular = SueldoDiario + AFAC

                ' The same CLS_IMPUESTOS object is reused, so its ISPT now reflects the 31A
                ' computation. OBJI_SUELDO still holds the salary-only baseline.
                OBJI_NUEVO_SUELDO.CalculoReglamento113SinSubsEmp_(ImpuestoACalcular)

                AINC = OBJI_NUEVO_SUELDO.ISPT - OBJI_SUELDO.ISPT
                If AFAC <> 0 Then
                    ProporcionImpuestoSinSubsEmp = AINC / AFAC
                    ReglamentoTotal += (AFEC * ProporcionImpuestoSinSubsEmp)
                Else
                    ReglamentoTotal += 0
                End If
            Else
                ReglamentoTotal += 0
            End If

            ' PTU POR REGLAMENTO 86
            CONCEPTOS.Item("51B").Total = ReglamentoTotal

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the income tax for the period from PGR1. Outside month end, it projects the income
    ''' accumulated so far in the month to DiasProyecta days, taxes that amount and prorates the tax
    ''' by the days in this period. At month end, it taxes the real monthly total and subtracts the
    ''' tax and credit already applied earlier in the month.
    ''' </summary>
    Overridable Public Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_TRABAJADOR As CLS_TRABAJADORc
        Try
            With mTRABAJADOR
                OBJ_TRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim DATA As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim LimiteInferior, CuotaFija, Excedente, SUBS_EMP, ImpuestoACalcular, ImpuestoFinal, IMPUESTO_FINAL, SEMP, C_INDIV, DIAS_NOM, DIAS_PEND, DN, DiasProyecta As Double
                Dim TablaIMPUESTO As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBSIDIO_Empleo As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDITO_AL_SALARIO As CLS_TABLAS_IMPUESTOS


                ' DiasProyecta comes from the global parameters and serves both as the projection
                ' horizon and as the proration divisor.
                DiasProyecta = gPARAMS02.DiasProyecta

                ' DN is the number of days counted in this period: days in force, pending,
                ' vacation, DIASC and SEPD, minus absences (DAUS).
                DN = (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("SEPD").Total)
                DN = DN - CONCEPTOS.Item("DAUS").Total


                ' DIAS_NOM holds the days accumulated earlier in the month from mANUALES, and
                ' DIAS_PEND adds this period's DN to them.
                DIAS_NOM = (DATA.Item("DVIG").AcumuladoMensual + DATA.Item("DPEND").AcumuladoMensual + DATA.Item("DVAC").AcumuladoMensual)
                DIAS_PEND = DN + DIAS_NOM
                ' Base del impuesto o Hacienda
                If CONCEPTOS.Item("PGR1").Total > 0 Then

                    ' At month end, the base is the real monthly income: PGR1 accumulated this
                    ' month plus this period's PGR1. When DN is zero or negative, the base is
                    ' zero.
                    If PERIODO.IsMesFin Then
                        ImpuestoACalcular = IIf(DN > 0, DATA.Item("PGR1").AcumuladoMensual + CONCEPTOS.Item("PGR1").Total, 0)
                    Else
                        ' Projection example: if 7000 is accumulated, 7000 comes from this period,
                        ' DIAS_PEND is 14 and DiasProyecta is 30, then 14000 / 14 * 30 = 30000 is
                        ' taxed.
                        ImpuestoACalcular = IIf(DN > 0, (DATA.Item("PGR1").AcumuladoMensual + CONCEPTOS.Item("PGR1").Total) / DIAS_PEND * DiasProyecta, 0)
                    End If


                    ' A nonzero PGR1 capture replaces both the stored PGR1 Total and the base,
                    ' with no projection. This check is only reached when the computed PGR1 was
                    ' already positive.
                    If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                        ImpuestoACalcular = CONCEPTOS.Item("PGR1").Total
                    ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
                        ImpuestoACalcular = CONCEPTOS.Item("PGR1").Total
                    ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
                        ImpuestoACalcular = CONCEPTOS.Item("PGR1").Total
                    End If



                    ' Impuesto
                    TablaIMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpuestoACalcular)
                    'Reglamento SUBSIDIO AL EMPLEO
                    TablaSUBSIDIO_Empleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpuestoACalcular)
                    'Reglamento CREDITO AL SALARIO
                    TablaCREDITO_AL_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpuestoACalcular)

                    LimiteInferior = TablaIMPUESTO.LimiteInferior
                    CuotaFija = TablaIMPUESTO.CuotaFija
                    Excedente = TablaIMPUESTO.Excedente / 100

                    ' Bracket tax: (base - LimiteInferior) * Excedente% + CuotaFija. Example: base
                    ' 30000, limit 25000, 20% and quota 3000 give 5000 * 0.2 + 3000 = 4000.
                    ImpuestoFinal = ((ImpuestoACalcular - LimiteInferior) * Excedente) + CuotaFija
                    If PERIODO.IsMesFin Then
                        ImpuestoFinal -= DATA.Item("IMP1").AcumuladoMensual
                    Else
                        ' Proration outside month end, for example 4000 / 30 * 7 = 933.33 for a
                        ' 7-day period. At month end, the tax already taken earlier in the month
                        ' is subtracted instead, so the month sums to the full monthly tax.
                        ImpuestoFinal = (ImpuestoFinal / DiasProyecta) * DN
                    End If


                    CONCEPTOS.Item("IMP1").Total = ImpuestoFinal

                    ' A captured IMP1 is only applied when the concept is flagged Capturado. The
                    ' captured value then replaces the computed tax.
                    If CONCEPTOS.Item("IMP1").Capturado Then
                        If CONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                            CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                        ElseIf CONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                            CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap2
                        ElseIf CONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                            CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap3
                        End If
                    End If


                    ' Subsidio
                    CONCEPTOS.Item("SUBS").Total = 0

                    ' Credito Al Salario
                    C_INDIV = TablaCREDITO_AL_SALARIO.CuotaFija

                    'AL CALCULAR EL CREDITO AL SALARIO HAY QUE VERIFICAR CUANTO SE LE HA APLICADO DEL CREDITO PARA NO MANDAR CREDITOS NEGATIVOS
                    If PERIODO.IsMesFin Then
                        ' At month end, the credit already applied this month is subtracted, so
                        ' the total for the month matches the table credit. Otherwise the credit
                        ' is prorated the same way as the tax.
                        C_INDIV -= DATA.Item("CRED").AcumuladoMensual
                    Else
                        C_INDIV = C_INDIV / DiasProyecta * DN
                    End If


                    CONCEPTOS.Item("CRED").Total = C_INDIV


                    ' Unlike IMP1, the CRED capture fields are applied without checking a
                    ' Capturado flag.
                    If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                    ElseIf CONCEPTOS.Item("CRED").Cap2 <> 0 Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap2
                    ElseIf CONCEPTOS.Item("CRED").Cap3 <> 0 Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap3
                    End If


                Else
                    ' With no positive tax base, tax, subsidy and credit are all cleared.
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("SUBS").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0
                End If

                'El impuesto a cobrar o pagar de capturar exento dependera del concepto de software, no de las conf
                IMPUESTO_FINAL = CONCEPTOS.Item("IMP1").Total - (CONCEPTOS.Item("SUBS").Total + CONCEPTOS.Item("CRED").Total)

                ' A positive net goes to 51 and a negative net to 51A. A net of exactly zero
                ' writes neither one, so both keep their previous values.
                If IMPUESTO_FINAL > 0 Then
                    CONCEPTOS.Item("51").Total = IMPUESTO_FINAL
                    CONCEPTOS.Item("51A").Total = 0
                ElseIf IMPUESTO_FINAL < 0 Then
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = IMPUESTO_FINAL
                End If

                If PERIODO.IsMesFin And CONCEPTOS.Item("51A").Total < 0 Then
                    ' At month end, a negative 51A is scaled by DIAS_PEND / DiasProyecta. Example:
                    ' -300 with 15 of 30 days becomes -150.
                    CONCEPTOS.Item("51A").Total = (CONCEPTOS.Item("51A").Total / DiasProyecta * DIAS_PEND)
                End If
                ' Preguntar si exento sera forzosamente positivo.
                If CONCEPTOS.Item("IMP1").Total < 0 Then
                    ' A negative IMP1 is moved to concept 800 as a positive amount, and both 51
                    ' and 51A are cleared. Example: IMP1 -50 sets 800 to 50.
                    CONCEPTOS.Item("800").Total = CONCEPTOS.Item("IMP1").Total * -1
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = 0
                End If


                ' A captured 51 forces 51A to zero and takes the first nonzero capture field.
                If CONCEPTOS.Item("51").Capturado Then
                    CONCEPTOS.Item("51A").Total = 0
                    If CONCEPTOS.Item("51").Cap1 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                    ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                    ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                    End If
                End If


                ' This check runs after the 51 check, so if both concepts are flagged Capturado,
                ' 51 ends at zero and 51A keeps its captured value.
                If CONCEPTOS.Item("51A").Capturado Then
                    CONCEPTOS.Item("51").Total = 0
                    If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                    ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                    ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                    End If
                End If


            End With
        Catch ex As Exception
            ' The message includes the worker's key. Any failure stops the remaining steps and
            ' leaves the concepts partly updated.
            MessageBox.Show("d_51_ISR_ (" & OBJ_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spreads the monthly tax evenly over the periods left in the month. It projects this period's
    ''' PGR1 over the remaining periods, adds the PGR1 already accumulated, takes off the tax and
    ''' credit already applied, and divides what remains by the number of remaining periods.
    ''' </summary>
    Overridable Public Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_TRABAJADOR As CLS_TRABAJADORc
        Try
            With mTRABAJADOR
                OBJ_TRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim DATA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim EX, SubEmp, TtIsr, CN, LimiteInferior, CuotaFija, Excedente, SUBS_EMP, ImpuestoACalcular, ImpuestoFinal, IMPUESTO_FINAL, SEMP, C_INDIV As Double
                Dim TablaIMPUESTO As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBSIDIO_Empleo As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDITO_AL_SALARIO As CLS_TABLAS_IMPUESTOS
                Dim SecuenciaActual As Integer
                Dim SecuenciasMes As Integer

                SecuenciasMes = PERIODO.SecuenciasMes
                SecuenciaActual = PERIODO.SecuenciaActual

                ' Remaining periods, counting the current one. Example: 4 periods in the month
                ' with period 2 current gives 3. The result is clamped to at least 1 so the later
                ' division never divides by zero.
                SecuenciaActual = SecuenciasMes - SecuenciaActual + 1
                If SecuenciaActual <= 0 Then SecuenciaActual = 1

                ' Base del impuesto o Hacienda
                If CONCEPTOS.Item("PGR1").Capturado Then
                    ' A PGR1 flagged Capturado only uses Cap1. If Cap1 is zero, PGR1 becomes zero,
                    ' and the branch below then clears tax and credit.
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                    ImpuestoACalcular = CONCEPTOS.Item("PGR1").Total
                Else
                    ' Example: 2000 this period over 3 remaining periods, plus 2000 accumulated,
                    ' gives a monthly base of 8000.
                    ImpuestoACalcular = (CONCEPTOS.Item("PGR1").Total * SecuenciaActual) + DATA.Item("PGR1").AcumuladoMensual
                End If


                If CONCEPTOS.Item("PGR1").Total > 0 Then

                    ' Impuesto
                    TablaIMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpuestoACalcular)
                    TablaSUBSIDIO_Empleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpuestoACalcular)
                    TablaCREDITO_AL_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpuestoACalcular)

                    If CONCEPTOS.Item("IMP1").Capturado Then
                        ' Captured IMP1 and CRED values are also divided by the remaining periods
                        ' further down, so a capture represents the amount for the rest of the
                        ' month, not for this period.
                        CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                    Else
                        LimiteInferior = TablaIMPUESTO.LimiteInferior
                        CuotaFija = TablaIMPUESTO.CuotaFija
                        Excedente = TablaIMPUESTO.Excedente / 100
                        ImpuestoFinal = ((ImpuestoACalcular - LimiteInferior) * Excedente) + CuotaFija
                        ' The monthly tax minus the tax already taken. Example: 800 - 200 = 600,
                        ' which the division below turns into 200 per period when 3 periods
                        ' remain.
                        CONCEPTOS.Item("IMP1").Total = ImpuestoFinal - DATA.Item("IMP1").AcumuladoMensual
                    End If


                    If CONCEPTOS.Item("CRED").Capturado Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                    Else
                        C_INDIV = TablaCREDITO_AL_SALARIO.CuotaFija
                        CONCEPTOS.Item("CRED").Total = C_INDIV - DATA.Item("CRED").AcumuladoMensual
                    End If

                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Total / SecuenciaActual
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Total / SecuenciaActual


                    ' Subsidio
                    ' La proyeccion del subsidio se hace en automatico al cierre...

                Else
                    ' SUBS is only cleared in this branch. When the base is positive, SUBS is left
                    ' untouched and does not enter the net below.
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0
                    CONCEPTOS.Item("SUBS").Total = 0
                End If


                'El impuesto a cobrar o pagar de capturar exento dependera del concepto de software, no de las conf
                IMPUESTO_FINAL = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

                ' The net here is IMP1 - CRED only. A net of exactly zero leaves 51 and 51A as
                ' they were.
                If IMPUESTO_FINAL > 0 Then
                    CONCEPTOS.Item("51").Total = IMPUESTO_FINAL
                    CONCEPTOS.Item("51A").Total = 0
                ElseIf IMPUESTO_FINAL < 0 Then
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = IMPUESTO_FINAL
                End If

                ' A captured 51 replaces the computed value and then clears 51A. A captured 51A,
                ' checked next, clears 51, so 51A takes precedence when both are flagged.
                If CONCEPTOS.Item("51").Capturado Then
                    If CONCEPTOS.Item("51").Cap1 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                    ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                    ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                    End If
                    CONCEPTOS.Item("51A").Total = 0
                End If


                If CONCEPTOS.Item("51A").Capturado Then
                    If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                    ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                    ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                    End If
                    CONCEPTOS.Item("51").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & OBJ_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A projection variant that works by days instead of by periods. Outside month end, it adds
    ''' the daily salary for the days of future periods to the base. The resulting tax and credit
    ''' are prorated by the incidence days in this period, with separate rules for SEMANAL and
    ''' QUINCENAL periods.
    ''' </summary>
    Overridable Public Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_TRABAJADOR As CLS_TRABAJADORc
        Try
            With mTRABAJADOR
                OBJ_TRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim DATA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim EX, SubEmp, TtIsr, CN, LimiteInferior, CuotaFija, Excedente, SUBS_EMP, ImpuestoACalcular, ImpuestoFinal, IMPUESTO_FINAL, SEMP, C_INDIV As Double
                Dim TablaIMPUESTO As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBSIDIO_Empleo As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDITO_AL_SALARIO As CLS_TABLAS_IMPUESTOS

                Dim SecuenciaActual As Double

                ' Remaining periods including the current one, clamped to at least 1.
                SecuenciaActual = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SecuenciaActual <= 0 Then SecuenciaActual = 1

                Dim DiasProyectar As Double
                Dim DiasProyectados As Double
                Dim DiasTrabajados As Integer

                ' Any category other than "SEMANAL" is treated as 15 days per period.
                Dim DiasSemana As Integer = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
                ' Example: a weekly period, 4 periods in the month, period 2 current. That gives 3
                ' remaining, so 21 days are projected including this period (DiasProyectados), 14
                ' days are future (DiasProyectar) and the month has 28 days (DiasTrabajados). At
                ' month end, both projections are zero.
                DiasProyectar = IIf(PERIODO.IsMesFin, 0, SecuenciaActual * DiasSemana)
                If DiasProyectar > 0 Then DiasProyectar -= DiasSemana
                DiasProyectados = IIf(PERIODO.IsMesFin, 0, SecuenciaActual * DiasSemana)
                DiasTrabajados = PERIODO.SecuenciasMes * DiasSemana


                Dim DiasIncidencia As Double
                Dim DiasIncidenciaGlobales As Integer

                ' Incidence days are days in force, SEPD and vacation. The global count adds the
                ' monthly accumulations and is rounded to an Integer by CInt.
                DiasIncidencia = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DVAC").Total
                DiasIncidenciaGlobales = CInt(DiasIncidencia + DATA.Item("DVIG").AcumuladoMensual + DATA.Item("SEPD").AcumuladoMensual + DATA.Item("DVAC").AcumuladoMensual)

                ' Base del impuesto o Hacienda
                If CONCEPTOS.Item("PGR1").Capturado Then
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                    ImpuestoACalcular = CONCEPTOS.Item("PGR1").Total
                Else
                    ' Example: 1400 from this period, plus 1400 accumulated, plus a daily salary
                    ' of 200 over 14 future days, gives a base of 5600.
                    ImpuestoACalcular = (CONCEPTOS.Item("PGR1").Total) + (DATA.Item("PGR1").AcumuladoMensual) + (mTRABAJADOR.SueldoDiario * DiasProyectar)
                End If


                If CONCEPTOS.Item("PGR1").Total > 0 Then

                    ' Impuesto
                    TablaIMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpuestoACalcular)
                    TablaSUBSIDIO_Empleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpuestoACalcular)
                    TablaCREDITO_AL_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpuestoACalcular)

                    If CONCEPTOS.Item("IMP1").Capturado Then
                        CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                    Else
                        LimiteInferior = TablaIMPUESTO.LimiteInferior
                        CuotaFija = TablaIMPUESTO.CuotaFija
                        Excedente = TablaIMPUESTO.Excedente / 100
                        ImpuestoFinal = ((ImpuestoACalcular - LimiteInferior) * Excedente) + (CuotaFija)


                        ' IMP1 is only computed for the SEMANAL and QUINCENAL categories. Any
                        ' other category leaves IMP1 with its previous value unless it was
                        ' captured.
                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin = True Then
                                ' The zero test adds the current incidence days on top of the
                                ' global count, which already includes them. It is zero when there
                                ' are no incidence days this period or earlier in the month, and
                                ' in that case no tax is charged.
                                If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                    CONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    CONCEPTOS.Item("IMP1").Total = ImpuestoFinal - DATA.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                    CONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    ' Weekly, outside month end: the tax still owed for the month
                                    ' is prorated over the projected days. Example: (700 - 100) /
                                    ' 21 * 7 = 200.
                                    CONCEPTOS.Item("IMP1").Total = ((ImpuestoFinal - DATA.Item("IMP1").AcumuladoMensual) / DiasProyectados) * DiasIncidencia
                                End If
                            End If
                        End If

                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin = True Then
                                If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                    CONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    CONCEPTOS.Item("IMP1").Total = ImpuestoFinal - DATA.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                    CONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    ' Biweekly, outside month end: the full projected tax is
                                    ' prorated without subtracting the tax already taken. Example:
                                    ' 900 / 45 * 15 = 300.
                                    CONCEPTOS.Item("IMP1").Total = (ImpuestoFinal / DiasProyectados) * DiasIncidencia
                                End If
                            End If
                        End If


                    End If

                    If CONCEPTOS.Item("CRED").Capturado Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                    Else
                        C_INDIV = TablaCREDITO_AL_SALARIO.CuotaFija
                        ' The credit follows the same category and month-end rules as the tax,
                        ' including the difference between weekly and biweekly periods in
                        ' subtracting what was already applied.
                        If C_INDIV > 0 Then
                            If PERIODO.Categoria = "SEMANAL" Then
                                If PERIODO.IsMesFin = True Then
                                    If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                        CONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        CONCEPTOS.Item("CRED").Total = C_INDIV - DATA.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                        CONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        CONCEPTOS.Item("CRED").Total = ((C_INDIV - DATA.Item("CRED").AcumuladoMensual) / DiasProyectados) * DiasIncidencia
                                    End If
                                End If
                            End If

                            If PERIODO.Categoria = "QUINCENAL" Then
                                If PERIODO.IsMesFin = True Then
                                    If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                        CONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        CONCEPTOS.Item("CRED").Total = C_INDIV - DATA.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If DiasIncidenciaGlobales + DiasIncidencia = 0 Then
                                        CONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        CONCEPTOS.Item("CRED").Total = (C_INDIV / DiasProyectados) * DiasIncidencia
                                    End If
                                End If
                            End If

                        Else
                            CONCEPTOS.Item("CRED").Total = 0
                            ' When the table gives no credit at this base, any credit already
                            ' applied this month is reversed. Example: 120 accumulated sets CRED
                            ' to -120.
                            If DATA.Item("CRED").AcumuladoMensual > 0 Then
                                CONCEPTOS.Item("CRED").Total = DATA.Item("CRED").AcumuladoMensual * -1
                            End If

                        End If
                    End If


                    ' Subsidio
                    ' La proyeccion del subsidio se hace en automatico al cierre...
                Else
                    ' With no positive base, only IMP1 and CRED are cleared. SUBS is never written
                    ' in this routine.
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0

                End If

                'El impuesto a cobrar o pagar de capturar exento dependera del concepto de software, no de las conf
                IMPUESTO_FINAL = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

                If IMPUESTO_FINAL > 0 Then
                    CONCEPTOS.Item("51").Total = IMPUESTO_FINAL
                    CONCEPTOS.Item("51A").Total = 0
                ElseIf IMPUESTO_FINAL < 0 Then
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = IMPUESTO_FINAL
                End If

                ' Outside month end, a nonzero 51A means the credit exceeds the tax. Then 51 and
                ' 51A are cleared and CRED is cut down to IMP1, so the period nets to zero.
                ' Example: IMP1 150 and CRED 200 leave CRED at 150.
                If PERIODO.IsMesFin = False And CONCEPTOS.Item("51A").Total <> 0 Then
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = 0
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("IMP1").Total
                End If


                If PERIODO.IsMesFin And CONCEPTOS.Item("51A").Total < 0 Then
                    ' At month end, a negative 51A is scaled by the incidence days of the month
                    ' over DiasTrabajados. Example: -100 with 14 of 28 days becomes -50.
                    CONCEPTOS.Item("51A").Total = (CONCEPTOS.Item("51A").Total / DiasTrabajados * (DATA.Item("DVIG").AcumuladoMensual + DATA.Item("SEPD").AcumuladoMensual + DATA.Item("DVAC").AcumuladoMensual + DiasIncidencia))
                End If

                If CONCEPTOS.Item("51").Capturado Then
                    If CONCEPTOS.Item("51").Cap1 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                    ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                    ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                    End If
                    CONCEPTOS.Item("51A").Total = 0
                End If

                ' If both 51 and 51A are flagged Capturado, this later block clears 51, so 51A
                ' wins.
                If CONCEPTOS.Item("51A").Capturado Then
                    If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                    ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                    ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                    End If

                    CONCEPTOS.Item("51").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & OBJ_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax and the subsidy for PGR1 through table functions in CLS_IMPUESTOS. The
    ''' table name comes from the period's Tabla_Ispt, trimmed. There is no projection and no
    ''' accumulation. A base of zero or less gives zero tax and zero subsidy.
    ''' </summary>
    Overridable Public Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_TRABAJADOR As CLS_TRABAJADORc
        Try
            With mTRABAJADOR
                OBJ_TRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim ImpuestoACalcular, IMPUESTO, SUBS, CIND, CUOTA_FIJA, LimiteInferior, ImpuestoFinal As Double

                ' Base del impuesto o Hacienda
                ImpuestoACalcular = CONCEPTOS.Item("PGR1").Total
                IMPUESTO = 0
                SUBS = 0

                ' Determinante para la aplicacion del impuesto
                If ImpuestoACalcular > 0 Then
                    ' Impuesto
                    IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), ImpuestoACalcular)
                    ' Subsidio
                    SUBS = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), ImpuestoACalcular)
                End If

                CONCEPTOS.Item("IMP1").Total = IMPUESTO
                ' In this variant the subsidy from the table is stored in CRED, and SUBS is not
                ' touched.
                CONCEPTOS.Item("CRED").Total = SUBS

                ImpuestoFinal = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total


                ' A net of exactly zero leaves 51 and 51A with their previous values.
                If ImpuestoFinal > 0 Then
                    CONCEPTOS.Item("51").Total = ImpuestoFinal
                    CONCEPTOS.Item("51A").Total = 0
                ElseIf ImpuestoFinal < 0 Then
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = ImpuestoFinal
                End If

                ' Captures follow the same rules as in d_51_ISPT_: a captured 51 clears 51A, a
                ' captured 51A clears 51, and 51A is checked last.
                If CONCEPTOS.Item("51").Capturado Then
                    CONCEPTOS.Item("51A").Total = 0
                    If CONCEPTOS.Item("51").Cap1 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                    ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                    ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                    End If
                End If

                If CONCEPTOS.Item("51A").Capturado Then
                    CONCEPTOS.Item("51").Total = 0
                    If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                    ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                    ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & OBJ_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Scales this period's PGR1 up to a monthly amount using the days in the period. It computes
    ''' the monthly tax, the subsidy at the parameter factor (SUBS), the remainder of that subsidy
    ''' (SUBN) and the credit, and scales each back down by the same day ratio.
    ''' </summary>
    Overridable Public Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim OBJ_TRABAJADOR As CLS_TRABAJADORc
        Try
            With mTRABAJADOR
                OBJ_TRABAJADOR = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim LimiteInferior, CuotaFija, Excedente, SUBS_EMP, ImpuestoACalcular, ImpuestoFinal, IMPUESTO_FINAL, SEMP, C_INDIV As Double
                Dim LimiteInferiorSubs, CuotaFijaSubs, ExcedenteSubs As Double
                Dim TablaIMPUESTO As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBSIDIO_Empleo As CLS_TABLAS_IMPUESTOS
                Dim TablaCREDITO_AL_SALARIO As CLS_TABLAS_IMPUESTOS
                Dim DiasProyecta As Double
                Dim DnProyectada As Double
                Dim DnSemanal As Double
                DiasProyecta = gPARAMS02.DiasProyecta
                ' The value read from gPARAMS02 is replaced at once by the fixed 30.4166, so every
                ' projection and proration here uses that constant.
                DiasProyecta = 30.4166


                ' Determinante para la aplicacion del impuesto
                DnSemanal = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
                ' Example: PGR1 1400 over 7 days gives 200 * 30.4166 = 6083.32 as the monthly
                ' base.
                DnProyectada = CONCEPTOS.Item("PGR1").Total / DnSemanal * DiasProyecta


                If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                    DnProyectada = CONCEPTOS.Item("PGR1").Total / DnSemanal * DiasProyecta
                ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
                    DnProyectada = CONCEPTOS.Item("PGR1").Total / DnSemanal * DiasProyecta
                ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
                    ' A nonzero PGR1 capture replaces the Total, and the monthly base is
                    ' recomputed from it with the same day ratio.
                    DnProyectada = CONCEPTOS.Item("PGR1").Total / DnSemanal * DiasProyecta
                End If
                ' Dividing a Double by zero yields Infinity or NaN rather than an error. Resetting
                ' the base to zero after the capture block keeps a zero-day period from reaching
                ' the tables with such a value.
                If DnSemanal = 0 Then DnProyectada = 0

                ' Impuesto
                TablaIMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(DnProyectada)
                'Reglamento SUBSIDIO AL EMPLEO
                TablaSUBSIDIO_Empleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(DnProyectada)
                'Reglamento CREDITO AL SALARIO
                TablaCREDITO_AL_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(DnProyectada)

                LimiteInferior = TablaIMPUESTO.LimiteInferior
                CuotaFija = TablaIMPUESTO.CuotaFija
                Excedente = TablaIMPUESTO.Excedente / 100

                ImpuestoFinal = ((DnProyectada - LimiteInferior) * Excedente) + CuotaFija
                ' Monthly tax scaled back to the period. Example: 500 / 30.4166 * 7 ≈ 115.07. With
                ' zero days the result is zero whatever the tax.
                CONCEPTOS.Item("IMP1").Total = (ImpuestoFinal / DiasProyecta * DnSemanal)

                If CONCEPTOS.Item("IMP1").Capturado Then
                    If CONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                    ElseIf CONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap2
                    ElseIf CONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                ' Subsidio al empleo
                LimiteInferiorSubs = TablaSUBSIDIO_Empleo.LimiteInferior
                CuotaFijaSubs = TablaSUBSIDIO_Empleo.CuotaFija
                ExcedenteSubs = TablaSUBSIDIO_Empleo.Excedente / 100

                ' The subsidy amount over the limit is multiplied by both the tax bracket percent
                ' and the subsidy bracket percent before the fixed quota is added. The sum is then
                ' multiplied by FactorSubcidio.
                SUBS_EMP = ((DnProyectada - LimiteInferiorSubs) * Excedente * ExcedenteSubs + CuotaFijaSubs) * gPARAMS02.FactorSubcidio
                CONCEPTOS.Item("SUBS").Total = SUBS_EMP / DiasProyecta * DnSemanal

                ' SUBN is the part of the subsidy left out by the factor. Example: an unfactored
                ' 400 with factor 0.6 gives SUBS_EMP 240, so 160 goes to SUBN before proration.
                CONCEPTOS.Item("SUBN").Total = ((DnProyectada - LimiteInferiorSubs) * Excedente * ExcedenteSubs + CuotaFijaSubs - SUBS_EMP) / DiasProyecta * DnSemanal


                ' Credito Al Salario
                C_INDIV = TablaCREDITO_AL_SALARIO.CuotaFija
                ' The credit is prorated by the same ratio. Its capture fields are applied without
                ' checking a Capturado flag.
                CONCEPTOS.Item("CRED").Total = C_INDIV / DiasProyecta * DnSemanal


                If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                ElseIf CONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap2
                ElseIf CONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap3
                End If

                ' El usuario decide si utiliza el total de impuesto sin considerar el subsidio empleo
                IMPUESTO_FINAL = CONCEPTOS.Item("IMP1").Total - (CONCEPTOS.Item("SUBS").Total + CONCEPTOS.Item("CRED").Total)

                ' Here a net of exactly zero also lands in the Else branch, so 51 and 51A are
                ' always written: 51A is set to 0 or to the negative net.
                If IMPUESTO_FINAL > 0 Then
                    CONCEPTOS.Item("51").Total = IMPUESTO_FINAL
                    CONCEPTOS.Item("51A").Total = 0
                Else
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = IMPUESTO_FINAL
                End If


                ' A captured 51 is applied under its Capturado flag but does not clear 51A. The
                ' 51A capture fields below are applied without a flag and do not clear 51.
                If CONCEPTOS.Item("51").Capturado Then
                    If CONCEPTOS.Item("51").Cap1 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                    ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                    ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                    End If
                End If

                If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & OBJ_TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
