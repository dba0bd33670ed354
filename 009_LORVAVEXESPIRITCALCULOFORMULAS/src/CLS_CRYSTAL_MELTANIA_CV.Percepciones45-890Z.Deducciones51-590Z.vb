' Computes payroll concept amounts for one worker in one period: meal voucher perceptions 45 and
' 45A, incapacity subsidy 46, captured adjustments 50, 56B, 890Z and 590Z, and the income tax
' deductions 51, 51A and 51B. Each method reads and writes entries of the concept collection by
' string code, and takes month-to-date amounts from the AcumuladoMensual values of the mANUALES
' collection. Perceptions add their taxable parts to the shared PGR1 and PSGR entries, which the
' tax methods then read as their base, so those perceptions must run before the tax calculation.
' Captured values (Capturado, Cap1 to Cap3) replace computed amounts. Each method catches its own
' exceptions and shows them in a message box, so totals written before a failure stay in place.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CN_Datos
Imports System.Math

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 45 (voucher), its exempt part, and mirror concepts 49 and EX49 to the exempt
    ''' amount. It adds the taxable remainder to PSGR. The monthly exempt cap is 30 daily units
    ''' minus what EX49 already exempted this month. Example: a daily exempt base of 100 gives a cap
    ''' of 3000. With 2500 already accumulated in EX49, 500 is left. A voucher of 700 then gives
    ''' Exento 500, and 200 goes to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PER As CLS_PERIODO = mPERIODO
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim ValePeriodo As Double
            Dim Vale_Exento As Double
            Dim Vale_Tope As Double
            Dim Vale_Mes As Double
            Dim Vale_Sem As Double

            ' Two separate flags choose the bases: AplicaUma (string "SI") for the voucher limit
            ' and Exento_UMA (Boolean) for the exemption. Each picks either gPARAMS02.UMA_Diario
            ' or gPARAMS02.SalarioMinimoDf.
            ValePeriodo = IIf(CON.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Vale_Exento = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Vale_Mes = ValePeriodo * 30
            Vale_Tope = Vale_Exento * 30

            ' Subtracting the month-to-date EX49 keeps the exemption across all periods of one
            ' month within a single monthly cap. A negative remainder is clamped to zero, so
            ' nothing more is exempted.
            Vale_Tope = Vale_Tope - MAN.Item("EX49").AcumuladoMensual
            Vale_Tope = IIf(Vale_Tope <= 0, 0, Vale_Tope)

            ' A captured Cap1 is used as the voucher amount as given, without the Vale_Mes limit.
            ' Only the exempt part is capped.
            If CON.Item("45").Capturado Then
                Vale_Sem = CON.Item("45").Cap1
                If Vale_Sem > Vale_Tope Then
                    Vale_Exento = Vale_Tope
                Else
                    Vale_Exento = Vale_Sem
                End If
            Else
                ' Only periods whose category starts with "S" compute the voucher automatically.
                ' In other periods, without a capture, Vale_Sem stays 0 and the concepts are not
                ' written.
                If Mid(PER.Categoria, 1, 1) = "S" Then
                    Dim salario As Double
                    salario = IIf(TRA.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc)
                    ' Turns the monthly parameter into seven days on a 30-day month. Example: 3000
                    ' / 30 * 7 = 700.
                    Vale_Sem = salario / 30 * 7
                    If Vale_Sem > Vale_Mes Then Vale_Sem = Vale_Mes
                    If Vale_Sem > Vale_Tope Then
                        Vale_Exento = Vale_Tope
                    Else
                        Vale_Exento = Vale_Sem
                    End If
                End If
            End If

            ' When the voucher is zero, nothing is written. Values already in 45, 49, EX49 and
            ' PSGR from earlier steps are kept.
            If Vale_Sem > 0 Then
                CON.Item("45").Total = Vale_Sem
                CON.Item("45").Exento = Vale_Exento
                CON.Item("49").Total = Vale_Exento
                CON.Item("EX49").Total = Vale_Exento
                CON.Item("PSGR").Total += CON.Item("45").Total - CON.Item("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A as a voucher prorated to the days paid in the period. The days are DVIG
    ''' + DVAC + SEPD + DPEND − DAUS + DIASO. A captured monthly amount is prorated by company,
    ''' branch and CategoriaFactor. Without a capture, only company 006 with factor "C" gets an
    ''' automatic amount. The result is always fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PER As CLS_PERIODO = mPERIODO
            Dim Dias As Double
            Dim p_Dias As Double
            Dim Dias_Mes As Double
            Dim Vale_Mes As Double

            ' Resetting first means any combination not matched below ends with 45A at zero, not
            ' at a stale value.
            CON.Item("45A").Total = 0

            TRA.LoadKardexBasico()
            ' The actual length of the month of the period's start date, such as 28 or 31, is the
            ' divisor for non-"C" factors.
            Dias_Mes = DateTime.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))

            Dias = CON.Item("DVIG").Total + CON.Item("DVAC").Total + CON.Item("SEPD").Total + CON.Item("DPEND").Total
            Dias -= CON.Item("DAUS").Total
            Dias += CON.Item("DIASO").Total


            p_Dias = MAN.Item("DVIG").AcumuladoMensual + MAN.Item("DVAC").AcumuladoMensual + MAN.Item("SEPD").AcumuladoMensual + MAN.Item("DPEND").AcumuladoMensual
            p_Dias -= MAN.Item("DAUS").AcumuladoMensual
            p_Dias += MAN.Item("DIASO").AcumuladoMensual

            Vale_Mes = IIf(CON.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * Dias

            ' Factor "C" divides the captured monthly amount by a fixed 30 days, and other factors
            ' divide by the real month length. Example: Cap1 3000 over 15 days gives 1500 with
            ' "C", or 3000 / 31 * 15 ≈ 1451.61 in a 31-day month. Company 006 prorates only for
            ' factor "S".
            If CON.Item("45A").Capturado Then

                If TRA.ClaveCompania.Trim = "001" Or TRA.ClaveCompania.Trim = "004" Then
                    If TRA.CategoriaFactor.Trim = "C" Then
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / 30 * Dias
                    Else
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / Dias_Mes * Dias
                    End If
                End If
                If TRA.ClaveCompania.Trim = "005" And TRA.ClaveSucursal.Trim = "005" Then
                    If TRA.CategoriaFactor.Trim = "C" Then
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / 30 * Dias
                    Else
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / Dias_Mes * Dias
                    End If
                End If
                If TRA.ClaveCompania.Trim = "005" And TRA.ClaveSucursal.Trim = "012" Then
                    If TRA.CategoriaFactor.Trim = "C" Then
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / 30 * Dias
                    Else
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / Dias_Mes * Dias
                    End If
                End If
                If TRA.ClaveCompania.Trim = "002" Or TRA.ClaveCompania.Trim = "003" Then

                    If TRA.CategoriaFactor.Trim = "C" Then
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / 30 * Dias
                    Else
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / Dias_Mes * Dias
                    End If

                End If
                If TRA.ClaveCompania.Trim = "006" Then
                    If TRA.CategoriaFactor.Trim = "S" Then
                        CON.Item("45A").Total = CON.Item("45A").Cap1 / Dias_Mes * Dias
                    End If
                End If
            Else
                ' The automatic amount is 10% of the daily salary per day paid, capped at the
                ' daily base times days, rounded to whole units. Example: SueldoDiario 500 over 15
                ' days gives 750. With a base of 100, the cap is 1500, so 750 stands.
                If TRA.ClaveCompania.Trim = "006" Then
                    If TRA.CategoriaFactor.Trim = "C" Then
                        Vale_Mes = IIf(CON.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * Dias
                        Vale_Mes = Math.Round(Vale_Mes, 0)
                        CON.Item("45A").Total = TRA.SueldoDiario * 0.1 * Dias
                        If CON.Item("45A").Total > Vale_Mes Then CON.Item("45A").Total = Vale_Mes
                    End If
                End If
            End If


            ' 45A has no exempt part here: Gravado always equals Total.
            CON.Item("45A").Exento = 0
            CON.Item("45A").Gravado = CON.Item("45A").Total - CON.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes incapacity subsidy 46 only when gPARAMS02.Subsidio_Incap is non-zero. The first
    ''' non-zero capture decides the amount: Cap1 days at 40% of the daily salary, Cap2 days at full
    ''' salary, or Cap3 as a fixed amount. Example: SueldoDiario 400 and Cap1 = 3 gives 480. Mode 1
    ''' makes it fully taxable and mode 2 fully exempt. Other non-zero modes leave Exento and
    ''' Gravado as they were.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            If Not gPARAMS02.Subsidio_Incap = 0 Then
                If CON.Item("46").Cap1 <> 0 Then
                    CON.Item("46").Total = TRA.SueldoDiario * 0.4 * CON.Item("46").Cap1
                ElseIf CON.Item("46").Cap2 <> 0 Then
                    CON.Item("46").Total = TRA.SueldoDiario * CON.Item("46").Cap2
                ElseIf CON.Item("46").Cap3 <> 0 Then
                    CON.Item("46").Total = CON.Item("46").Cap3
                End If
                If gPARAMS02.Subsidio_Incap = 1 Then
                    CON.Item("46").Exento = 0
                    CON.Item("46").Gravado = CON.Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    CON.Item("46").Exento = CON.Item("46").Total
                    CON.Item("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first non-zero of Cap1, Cap2 or Cap3. If all are zero, the existing
    ''' Total is kept and still added to PGR1. Adding it to PGR1 makes it part of the taxable base
    ''' read by the ISR methods.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CON.Item("50").Cap1 <> 0 Then
                CON.Item("50").Total = CON.Item("50").Cap1
            ElseIf CON.Item("50").Cap2 <> 0 Then
                CON.Item("50").Total = CON.Item("50").Cap2
            ElseIf CON.Item("50").Cap3 <> 0 Then
                CON.Item("50").Total = CON.Item("50").Cap3
            End If
            CON.Item("PGR1").Total += CON.Item("50").Total
            CON.Item("50").Exento = 0
            CON.Item("50").Gravado = CON.Item("50").Total - CON.Item("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as concept 50. Concept 56B is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CON.Item("56B").Cap1 <> 0 Then
                CON.Item("56B").Total = CON.Item("56B").Cap1

            ElseIf CON.Item("56B").Cap2 <> 0 Then
                CON.Item("56B").Total = CON.Item("56B").Cap2
            ElseIf CON.Item("56B").Cap3 <> 0 Then
                CON.Item("56B").Total = CON.Item("56B").Cap3
            End If


            CON.Item("PGR1").Total += CON.Item("56B").Total
            CON.Item("56B").Exento = 0

            CON.Item("56B").Gravado = CON.Item("56B").Total - CON.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when captured. There is no exempt or taxable split and no
    ''' accumulator update.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CON.Item("890Z").Capturado Then
                CON.Item("890Z").Total = CON.Item("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into deduction 590Z only when captured. Otherwise its Total is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CON.Item("590Z").Capturado Then
                CON.Item("590Z").Total = CON.Item("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the tax on irregular payments 08A, 31 and 31A whose Reglamento is 86, by the
    ''' marginal-rate method. For each payment, the monthly share is amount / 365 * 30.4. The tax on
    ''' monthly salary plus that share, minus the tax on the salary alone, divided by the share,
    ''' gives a rate. That rate is applied to the whole payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                         mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPUESTOS1 As New CLS_IMPUESTOS
        Dim mIMPUESTOS2 As New CLS_IMPUESTOS
        Dim mIMPUESTOS3 As New CLS_IMPUESTOS
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim SueldoBaseCalculoMensual As Double
            Dim SueldoBaseCalculoConAdicional As Double
            Dim BaseCalculoAuxiliarMensual As Double
            Dim BaseCalculoAuxiliarDiario_Dias304 As Double
            Dim PorcentajeAdicional As Double
            Dim PorcentajeAdicionalDelMes As Double

            Dim TOTAL_PTU As Double
            Dim TOTAL_07A As Double

            ' The salary-only tax in mIMPUESTOS1 is the common reference for every payment below.
            ' mIMPUESTOS2 is recalculated per payment and its ISPT is read right after each call.
            SueldoBaseCalculoMensual = mTRABAJADOR.SueldoDiario * 30 'Sueldo mensual
            '------------------------------------------------------------------------
            'CALCULO SIN PERCEPCIONES ADICIONALES
            '--------------------------------------
            TOTAL_PTU = 0
            TOTAL_07A = 0
            ' Example: payment 3650 gives a share of 3650 / 365 * 30.4 = 304. If the tax rises by
            ' 30, the rate is 30 / 304 ≈ 0.0987, and the tax on the payment is 3650 * 0.0987 ≈
            ' 360.2.
            mIMPUESTOS1.CalculoReglamento113SinSubsEmp_(SueldoBaseCalculoMensual)

            ' A captured 51B skips the whole calculation and uses Cap1.
            If mCON.Item("51B").Capturado Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1

            Else
                If mCON.Item("08A").Reglamento = 86 Then
                    BaseCalculoAuxiliarMensual = mCON.Item("08A").Total
                    ' A zero share would make the rate a division by zero. The branches below test
                    ' for that and then add nothing.
                    BaseCalculoAuxiliarDiario_Dias304 = BaseCalculoAuxiliarMensual / 365 * 30.4
                    SueldoBaseCalculoConAdicional = SueldoBaseCalculoMensual + BaseCalculoAuxiliarDiario_Dias304

                    mIMPUESTOS2.CalculoReglamento113SinSubsEmp_(SueldoBaseCalculoConAdicional)

                    PorcentajeAdicional = (mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT)
                    If BaseCalculoAuxiliarDiario_Dias304 <> 0 Then
                        PorcentajeAdicionalDelMes = PorcentajeAdicional / BaseCalculoAuxiliarDiario_Dias304
                        TOTAL_07A = BaseCalculoAuxiliarMensual * PorcentajeAdicionalDelMes
                    Else
                        TOTAL_07A = 0
                    End If

                Else
                    TOTAL_07A = 0
                End If


                'REGLAMENTO 86 PTU
                If mCON.Item("31").Reglamento = 86 Then
                    ' For 31, only the part not covered by EX31 is taxed, so the share uses Total
                    ' minus EX31.
                    BaseCalculoAuxiliarMensual = mCON.Item("31").Total - mCON.Item("EX31").Total
                    BaseCalculoAuxiliarDiario_Dias304 = BaseCalculoAuxiliarMensual / 365 * 30.4
                    SueldoBaseCalculoConAdicional = SueldoBaseCalculoMensual + BaseCalculoAuxiliarDiario_Dias304

                    mIMPUESTOS2.CalculoReglamento113SinSubsEmp_(SueldoBaseCalculoConAdicional)

                    PorcentajeAdicional = (mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT)
                    If BaseCalculoAuxiliarDiario_Dias304 <> 0 Then
                        PorcentajeAdicionalDelMes = PorcentajeAdicional / BaseCalculoAuxiliarDiario_Dias304
                        TOTAL_PTU = TOTAL_PTU + BaseCalculoAuxiliarMensual * PorcentajeAdicionalDelMes
                    Else
                        TOTAL_PTU = TOTAL_PTU + 0
                    End If

                Else
                    TOTAL_PTU = TOTAL_PTU + 0

                End If

                If mCON.Item("31A").Reglamento = 86 Then
                    BaseCalculoAuxiliarMensual = mCON.Item("31A").Total
                    BaseCalculoAuxiliarDiario_Dias304 = BaseCalculoAuxiliarMensual / 365 * 30.4
                    SueldoBaseCalculoConAdicional = SueldoBaseCalculoMensual + BaseCalculoAuxiliarDiario_Dias304

                    mIMPUESTOS2.CalculoReglamento113SinSubsEmp_(SueldoBaseCalculoConAdicional)

                    PorcentajeAdicional = (mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT)
                    If BaseCalculoAuxiliarDiario_Dias304 <> 0 Then
                        PorcentajeAdicionalDelMes = PorcentajeAdicional / BaseCalculoAuxiliarDiario_Dias304
                        TOTAL_PTU = TOTAL_PTU + BaseCalculoAuxiliarMensual * PorcentajeAdicionalDelMes
                    Else
                        TOTAL_PTU = TOTAL_PTU + 0
                    End If

                Else
                    TOTAL_PTU = TOTAL_PTU + 0

                End If
                ' The 08A result and the 31 and 31A results are summed. A negative sum, from a
                ' lower tax with the payment added, is clamped to zero.
                mCON.Item("51B").Total = TOTAL_PTU + TOTAL_07A
                If mCON.Item("51B").Total < 0 Then
                    mCON.Item("51B").Total = 0
                End If
            End If

            '-----------------------------------
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla and only adds the message-box error handling.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period income tax IMP1, the credit CRED and their net as 51 (to withhold) or
    ''' 51A (negative, to pay out). The monthly tax is worked out from a monthly base. In the period
    ''' that closes the month, IMP1 and CRED already withheld this month are subtracted. In other
    ''' periods, the monthly figures are scaled to the period's days over gPARAMS02.DiasProyecta.
    ''' TRA is declared before Try so the error message can show the worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRA As CLS_TRABAJADORc = Nothing
        Try
            TRA = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim XLimInf As Double
            Dim XCuotaFija As Double
            Dim XExcedente As Double
            Dim XExcedenteValor As Double
            Dim XSubsidio As Double
            Dim XValor As Double
            Dim Base_Gravado As Double
            Dim Dias As Double
            Dim p_Dias As Double

            Dim Impuesto As Double
            Dim I51 As Double

            Dim DiasProyecta As Double

            Dim TISPT As CLS_TABLAS_IMPUESTOS
            Dim TSUBS As CLS_TABLAS_IMPUESTOS
            Dim TCRED As CLS_TABLAS_IMPUESTOS

            DiasProyecta = gPARAMS02.DiasProyecta
            Dim mDias As Double


            ' Dias counts the days paid in this period and p_Dias the days already paid this
            ' month. Both subtract absences (DAUS) and include DIASC.
            Dias = CON.Item("DVIG").Total + CON.Item("SEPD").Total + CON.Item("DPEND").Total + CON.Item("DVAC").Total + CON.Item("DIASC").Total
            Dias -= CON.Item("DAUS").Total
            p_Dias = MAN.Item("DVIG").AcumuladoMensual + MAN.Item("SEPD").AcumuladoMensual + MAN.Item("DPEND").AcumuladoMensual + MAN.Item("DVAC").AcumuladoMensual + MAN.Item("DIASC").AcumuladoMensual
            p_Dias -= MAN.Item("DAUS").AcumuladoMensual

            mDias = DiasProyecta

            ' With no taxable perceptions in PGR1 or PSGR, tax and credit are zeroed. The 51/51A
            ' split below then sees a net of zero.
            If CON.Item("PGR1").Total + CON.Item("PSGR").Total > 0 Then

                If PER.IsMesFin Then
                    Base_Gravado = IIf(Dias > 0, MAN.Item("PGR1").AcumuladoMensual + CON.Item("PGR1").Total + MAN.Item("PSGR").AcumuladoMensual + CON.Item("PSGR").Total, 0)
                Else
                    ' Outside month end, the base projects month-to-date taxable income to a full
                    ' month. Example: 6000 accumulated plus 3000 now, over 14 + 7 days, with
                    ' DiasProyecta 30, gives 9000 / 21 * 30 ≈ 12857.14. If Dias is zero or
                    ' negative, the base is 0 to avoid dividing by the day count.
                    Base_Gravado = IIf(Dias > 0, (MAN.Item("PGR1").AcumuladoMensual + CON.Item("PGR1").Total + MAN.Item("PSGR").AcumuladoMensual + CON.Item("PSGR").Total) / (Dias + p_Dias) * mDias, 0)
                End If

                ' A captured PGR1 replaces both the concept total and the tax base, with no
                ' projection applied.
                If CON.Item("PGR1").Cap1 <> 0 Then
                    CON.Item("PGR1").Total = CON.Item("PGR1").Cap1
                    Base_Gravado = CON.Item("PGR1").Total
                ElseIf CON.Item("PGR1").Cap2 <> 0 Then
                    CON.Item("PGR1").Total = CON.Item("PGR1").Cap2
                    Base_Gravado = CON.Item("PGR1").Total
                ElseIf CON.Item("PGR1").Cap3 <> 0 Then
                    CON.Item("PGR1").Total = CON.Item("PGR1").Cap3
                    Base_Gravado = CON.Item("PGR1").Total
                End If


                ' Table 113 gives the tax bracket and table 115 the credit for the base. Tax =
                ' (base − LimiteInferior) * Excedente% + CuotaFija.
                TISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base_Gravado)
                TSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base_Gravado)
                TCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base_Gravado)

                XLimInf = TISPT.LimiteInferior
                XCuotaFija = TISPT.CuotaFija

                XExcedente = TISPT.Excedente / 100

                XExcedenteValor = Base_Gravado - XLimInf
                XValor = XExcedenteValor * XExcedente

                Impuesto = XValor + XCuotaFija


                If PER.IsMesFin Then
                    Impuesto = Impuesto - MAN.Item("IMP1").AcumuladoMensual
                Else
                    ' Scales the monthly tax to this period. Example: 1200 monthly tax / 30 * 7
                    ' days = 280.
                    Impuesto = Impuesto / DiasProyecta * Dias
                End If

                CON.Item("IMP1").Total = Impuesto
                If CON.Item("IMP1").Capturado Then CON.Item("IMP1").Total = CON.Item("IMP1").Cap1
                CON.Item("SUBS").Total = 0

                XSubsidio = TCRED.CuotaFija
                ' At month end, the credit already given this month is subtracted, and the rest is
                ' prorated by the days paid now over PER.Dias.
                If PER.IsMesFin Then
                    XSubsidio = XSubsidio - MAN.Item("CRED").AcumuladoMensual
                    XSubsidio = XSubsidio / PER.Dias * Dias

                Else
                    XSubsidio = XSubsidio / DiasProyecta * Dias
                End If

                CON.Item("CRED").Total = XSubsidio
                If CON.Item("CRED").Capturado Then CON.Item("CRED").Total = CON.Item("CRED").Cap1
            Else
                CON.Item("IMP1").Total = 0
                CON.Item("SUBS").Total = 0
                CON.Item("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative one to 51A as a negative amount. A net of
            ' exactly zero leaves both 51 and 51A with their previous values.
            I51 = CON.Item("IMP1").Total - CON.Item("CRED").Total

            If I51 > 0 Then
                CON.Item("51").Total = I51
                CON.Item("51A").Total = 0
            ElseIf I51 < 0 Then
                CON.Item("51").Total = 0
                CON.Item("51A").Total = I51
            End If

            ' Month-end handling applies only when PERC is positive. It decides whether a negative
            ' IMP1, meaning more tax withheld than owed for the month, is returned to the worker.
            If PER.IsMesFin And CON.Item("PERC").Total > 0 Then

                Dim mDiasAcumuladosMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim c_DIAS_DEV_ISR As Double = 0

                c_DIAS_DEV_ISR += CON.Item("DVIG").Total + CON.Item("SEPD").Total + CON.Item("DPEND").Total + CON.Item("DVAC").Total
                ' Days for the credit refund are current-period plus month-to-date paid days,
                ' minus absences and incapacity days. Incapacity is taken as an absolute value, so
                ' negative entries also reduce the count.
                c_DIAS_DEV_ISR = (c_DIAS_DEV_ISR - (CON.Item("DAUS").Total + IIf(CON.Item("DINCAP").Total < 0, CON.Item("DINCAP").Total * -1, CON.Item("DINCAP").Total)))

                c_DIAS_DEV_ISR += MAN.Item("DVIG").AcumuladoMensual + MAN.Item("SEPD").AcumuladoMensual + MAN.Item("DPEND").AcumuladoMensual + MAN.Item("DVAC").AcumuladoMensual
                c_DIAS_DEV_ISR = (c_DIAS_DEV_ISR - (MAN.Item("DAUS").AcumuladoMensual + IIf(MAN.Item("DINCAP").AcumuladoMensual < 0, MAN.Item("DINCAP").AcumuladoMensual * -1, MAN.Item("DINCAP").AcumuladoMensual)))


                'si es verdadero
                If TRA.Aplica_Dev_ISR And CON.Item("IMP1").Total < 0 Then

                    Dim rCRED As Double = CON.Item("CRED").Total

                    ' The worker gets the excess tax back through 800 as a positive amount. 51A
                    ' becomes the credit prorated by refundable days over the calendar days of the
                    ' month, negated.
                    CON.Item("800").Total = CON.Item("IMP1").Total * -1
                    CON.Item("51").Total = 0

                    CON.Item("51A").Total = rCRED / mDiasAcumuladosMes * c_DIAS_DEV_ISR * -1

                    If CON.Item("PERC").Total <= 0 Then
                        CON.Item("IMP1").Total = 0
                        CON.Item("CRED").Total = 0
                        CON.Item("800").Total = 0
                    End If

                ElseIf Not TRA.Aplica_Dev_ISR And CON.Item("IMP1").Total < 0 Then
                    CON.Item("IMP1").Total = 0
                    CON.Item("CRED").Total = 0
                    CON.Item("51").Total = 0
                    CON.Item("51A").Total = 0

                End If

            End If

            ' Captured 51 and 51A override everything above and zero the other concept. 51A is
            ' checked last, so it wins when both are captured.
            If CON.Item("51").Capturado Then
                CON.Item("51").Total = CON.Item("51").Cap1

                CON.Item("51A").Total = 0
            End If
            If CON.Item("51A").Capturado Then
                CON.Item("51").Total = 0
                CON.Item("51A").Total = CON.Item("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + TRA.Clave.Trim + "): " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes IMP1 and CRED by projecting the current period's PGR1 over the periods left in the
    ''' month. It takes the monthly tax and credit, subtracts what was already withheld this month,
    ''' and spreads the rest evenly over the remaining periods. Example: PGR1 3000 with 3 periods
    ''' left and 3000 accumulated gives a base of 12000. A monthly tax of 1200 minus 250 withheld
    ''' gives 950 / 3 ≈ 316.67.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRA As CLS_TRABAJADORc = Nothing
        Try
            TRA = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim MAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim XLimInf As Double
            Dim XCuotaFija As Double
            Dim XExcedente As Double
            Dim XExcedenteValor As Double
            Dim XSubsidio As Double
            Dim XValor As Double
            Dim Base_Gravado As Double

            Dim Impuesto As Double
            Dim I51 As Double

            Dim DiasProyecta As Integer

            Dim TISPT As CLS_TABLAS_IMPUESTOS
            Dim TSUBS As CLS_TABLAS_IMPUESTOS
            Dim TCRED As CLS_TABLAS_IMPUESTOS

            ' Remaining periods include the current one: with 4 periods in the month and current
            ' period 2, the count is 3. It is floored at 1 so the divisions below never divide by
            ' zero.
            DiasProyecta = PER.SecuenciasMes - PER.SecuenciaActual + 1
            If DiasProyecta <= 0 Then DiasProyecta = 1

            '*************************
            If CON.Item("PGR1").Capturado Then
                CON.Item("PGR1").Total = CON.Item("PGR1").Cap1
                Base_Gravado = CON.Item("PGR1").Total
            Else
                ' Only PGR1 is used here; PSGR is not part of this projected base.
                Base_Gravado = CON.Item("PGR1").Total * DiasProyecta + MAN.Item("PGR1").AcumuladoMensual
            End If


            ' The test uses the current PGR1 total, not the projected base, so a period with no
            ' taxable income gets zero tax even if earlier periods had some.
            If CON.Item("PGR1").Total > 0 Then
                TISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base_Gravado)
                TSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base_Gravado)
                TCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base_Gravado)

                ' A captured IMP1 or CRED is taken as the monthly figure. It still goes through
                ' the division by remaining periods below, and no month-to-date amount is
                ' subtracted from it.
                If CON.Item("IMP1").Capturado Then
                    CON.Item("IMP1").Total = CON.Item("IMP1").Cap1
                Else
                    XLimInf = TISPT.LimiteInferior
                    XCuotaFija = TISPT.CuotaFija

                    XExcedente = TISPT.Excedente / 100

                    XExcedenteValor = Base_Gravado - XLimInf
                    XValor = XExcedenteValor * XExcedente

                    Impuesto = XValor + XCuotaFija

                    CON.Item("IMP1").Total = Impuesto - MAN.Item("IMP1").AcumuladoMensual
                End If

                '*************************************
                If CON.Item("CRED").Capturado Then
                    CON.Item("CRED").Total = CON.Item("CRED").Cap1
                Else
                    XSubsidio = TCRED.CuotaFija
                    CON.Item("CRED").Total = XSubsidio - MAN.Item("CRED").AcumuladoMensual
                End If

                CON.Item("IMP1").Total = CON.Item("IMP1").Total / DiasProyecta
                CON.Item("CRED").Total = CON.Item("CRED").Total / DiasProyecta


            Else
                CON.Item("IMP1").Total = 0
                CON.Item("CRED").Total = 0
                CON.Item("SUBS").Total = 0
            End If

            ' Same split as the other ISR methods: positive net to 51, negative to 51A, and zero
            ' leaves both unchanged.
            I51 = CON.Item("IMP1").Total - CON.Item("CRED").Total


            If I51 > 0 Then
                CON.Item("51").Total = I51
                CON.Item("51A").Total = 0
            ElseIf I51 < 0 Then
                CON.Item("51").Total = 0
                CON.Item("51A").Total = I51
            End If

            ' A captured 51 or 51A takes the first non-zero of Cap1 to Cap3 and zeroes the other
            ' concept. 51A is applied last, so it prevails when both are captured.
            If CON.Item("51").Capturado Then
                If CON.Item("51").Cap1 <> 0 Then
                    CON.Item("51").Total = CON.Item("51").Cap1
                ElseIf CON.Item("51").Cap2 <> 0 Then
                    CON.Item("51").Total = CON.Item("51").Cap2
                ElseIf CON.Item("51").Cap3 <> 0 Then
                    CON.Item("51").Total = CON.Item("51").Cap3
                End If
                CON.Item("51A").Total = 0

            End If

            If CON.Item("51A").Capturado Then
                If CON.Item("51A").Cap1 <> 0 Then
                    CON.Item("51A").Total = CON.Item("51A").Cap1
                ElseIf CON.Item("51A").Cap2 <> 0 Then
                    CON.Item("51A").Total = CON.Item("51A").Cap2
                ElseIf CON.Item("51A").Cap3 <> 0 Then
                    CON.Item("51A").Total = CON.Item("51A").Cap3
                End If

                CON.Item("51").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + TRA.Clave.Trim + "): " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through, and only adds the
    ''' message-box error handling.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function


End Class
