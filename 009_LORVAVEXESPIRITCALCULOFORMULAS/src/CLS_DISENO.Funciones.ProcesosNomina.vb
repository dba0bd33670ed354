' Computes one worker's payroll results by calling per-concept routines in a fixed order, each
' reading and writing the shared concept collection keyed by concept code. Three public entry
' points cover regular payroll, the year-end bonus and the savings fund; each one also relies on
' the global parameters in gPARAMS02 for the operating mode and the tax method. Order matters
' throughout. Day-count concepts are filled before the checks that read them, earnings before
' their totals, and the taxable totals before tax and deductions. The totals PERC, DEDU and CHEQ
' are always recomputed at the end. The protected helpers fill in captured amounts, balances and
' tax accumulators, and fnUltimoAniversario returns the most recent past anniversary of a date.
Option Strict Off
Option Explicit On 

Imports LORVAVEX.MOD_TYPES
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.MOD_GLOBAL
Imports LORVAVEX.MOD_APROBACION
Imports System.Windows.Forms

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO


    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the taxable part of a concept (Total minus Exento) to one of three accumulator
        ' concepts, chosen by its Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and
        ' any other code adds nothing. For example, Total 1000, Exento 300 and Reglamento 86 raise
        ' PGR2.Total by 700. Because it adds with +=, calling it twice for the same concept counts
        ' that concept twice.
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 '86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select


        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller continues as if the accumulation
            ' had succeeded.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------'
    '                       TRATAMIENTO DE LAS PERCEPCIONES  PARA NOMINA                     '
    '----------------------------------------------------------------------------------------'
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        ' Fills in earnings ("P" concepts) that no earlier routine has given an amount. Only
        ' concepts whose Total is still exactly 0 are touched, so amounts already set by the
        ' specific earnings routines are kept.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' The type code is trimmed and upper-cased, so " p" also matches. Both conditions
                ' are evaluated because And does not short-circuit.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0# Then
                    If mCONCEPTO.Capturado Then
                        ' The first non-zero captured value wins. For example, Cap1 = 0, Cap2 =
                        ' 250 and Cap3 = 100 give a Total of 250. If all three are zero, the Total
                        ' stays 0.
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' Every matched earning is reset to fully taxable. Exento becomes 0, and
                    ' Gravado takes the whole Total only when ClaseCon is exactly "NORMAL"
                    ' (case-sensitive, untrimmed); otherwise Gravado is 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)

        End Try
    End Sub

    '----------------------------------------------------------------------------------------'
    '                       TRATAMIENTO DE LOS SALDOS Y DEDUCCION PARA NOMINA                '
    '                                  ENVIADO POR EL PROCESO DE CALCULO                     '
    '----------------------------------------------------------------------------------------'
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, AplicaSaldos As Boolean, ByVal Operacion As String)
        ' Sets amounts for deductions ("D" concepts). Unlike the earnings helper, it does not
        ' check the current Total. A captured deduction overwrites whatever amount it already had,
        ' even with 0 when Cap1 to Cap3 are all zero.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos AndAlso mCONCEPTO.IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are cleared for
                    ' every "D" concept, including ones left unchanged above.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' As in the other helpers, the error is shown and then swallowed.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it already lies at least one day in the
    ''' past, otherwise last year's. The date is built as a day/month/year string and parsed by
    ''' Convert.ToDateTime under the current culture settings.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim F As Date
        Dim S As String
        Dim MMM = FechaIngreso.Month
        Dim DDD = FechaIngreso.Day
        ' An entry date of 29 February has no anniversary in a non-leap year, so 28 February is
        ' used instead. For example, for an entry of 29/2/2016 evaluated in 2023, the candidate is
        ' 28/2/2023.
        If MMM = 2 And DDD = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                S = CStr(DDD - 1) & "/" & CStr(MMM) & "/" & Date.Now.Year.ToString
                ' The jump skips the line below so the adjusted 28 February string is not
                ' overwritten.
                GoTo DTC
            End If
        End If
        S = CStr(DDD) & "/" & CStr(MMM) & "/" & Date.Now.Year.ToString
DTC:
        F = Convert.ToDateTime(S)
        ' F is at midnight, so on the anniversary day itself the difference is 0 and the previous
        ' year's date is returned. From the next day on, this year's date is used.
        If DateDiff(DateInterval.Day, F, Date.Now) > 0 Then
            fnUltimoAniversario = F
        Else
            If MMM = 2 And DDD = 29 Then
                ' The same leap-year adjustment is applied to the previous year, checked against
                ' that year rather than the current one.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    S = CStr(DDD - 1) & "/" & CStr(MMM) & "/" & CStr(Date.Now.Year - 1)
                    GoTo DTC_1
                End If
            End If
            S = CStr(DDD) & "/" & CStr(MMM) & "/" & CStr(Date.Now.Year - 1)
DTC_1:
            fnUltimoAniversario = Convert.ToDateTime(S)
        End If
    End Function

    '----------------------------------------------------------------------------------------'
    '                       PROCESO DE CALCULO DE LA NOMINA                                  '
    '----------------------------------------------------------------------------------------'
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception is shown in a message box and passed on to the caller; the remaining
        ' steps are skipped.
        Try
            ' Workers not flagged for calculation skip every step and go to
            ' c_NO_CALCULADO_INCAPACITADO instead.
            If (mTRABAJADOR.CalcularNomina) Then
                ' Only the first character of Modo_Operacion is compared, case-sensitively. "A"
                ' runs the salaried flow and "C" runs the fees flow further down. Any other value
                ' runs only the three final totals.
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A") Then
                    ' These day counts must come first. The gate before the deductions reads DNOM,
                    ' DVAC, DINCAP, DIAST and DIASM, and the earnings routines run later in the
                    ' same call.
                    c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The seventh-day count, and later the seventh-day earning, apply only to
                    ' periods whose trimmed Categoria is exactly "SEMANAL".
                    If (mPERIODO.Categoria.Trim = "SEMANAL") Then
                        c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                End If
                ' This is the same mode test as above. This second "A" block holds the earnings,
                ' the deductions and the provisions.
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A") Then
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    If (mPERIODO.Categoria.Trim = "SEMANAL") Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02Q_Ajuste_Horas_Pendiente_Pago(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02R_Ajuste_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This runs after every specific earnings routine, so it only fills earnings
                    ' those routines left at 0, using their captured values. It also resets the
                    ' exempt and taxable split for those earnings.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' PERC must be computed here, before the exempt and taxable totals and before
                    ' the gate below reads it.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Tax and deductions run only when there are earnings and at least one of the
                    ' payroll, vacation or incapacity day counts is non-zero. For example, PERC =
                    ' 5000 with all five day counts at 0 skips every deduction, but the provisions
                    ' below still run. With And and Or, every key lookup here is evaluated.
                    If mCONCEPTOS.Item("PERC").Total <> 0 And ((mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Or (mCONCEPTOS.Item("DINCAP").Total <> 0 Or mCONCEPTOS.Item("DIAST").Total <> 0) Or (mCONCEPTOS.Item("DIASM").Total <> 0)) Then
                        ' Captured and balance-based deductions are applied before tax and the
                        ' specific deduction routines.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' Table "99" chooses the tax method from ISPTProyectaPeriodo: 1 uses
                        ' d_51_ISPT_, 2 uses d_51_ISPT_Proyecta, and 3 uses
                        ' d_51_ISPT_ProyectaSUBSMen. Any other value computes no tax at this
                        ' point. Every other table uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                                Case Else
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_57A_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The provisions run for every worker in mode "A", whether or not the
                    ' deduction gate above passed.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Mode "C" computes fees and their VAT, then the totals, the exempt and taxable
                ' split, and the fees tax. It does not go through the day counts or the regular
                ' deductions.
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C") Then
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_IVAHonorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_51_ISPT_Honorarios_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                ' PERC is recomputed here so it includes every earning set in whichever branch
                ' ran. DEDU and CHEQ follow in that order for every mode.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DISENO.ProcesarCalculo : " & ex.Message)
            ' The exception is shown and then rethrown, so the caller also sees the failure.
            Throw
        End Try

    End Sub

    '----------------------------------------------------------------------------------------'
    '                       PROCESO DE CALCULO DEL AGUINALDO                                 '
    '----------------------------------------------------------------------------------------'
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Any exception is shown in a message box and rethrown, and the remaining steps are
        ' skipped.
        Try
            ' Workers not flagged for calculation go to c_NO_CALCULADO_INCAPACITADO, as in the
            ' regular payroll.
            If (mTRABAJADOR.CalcularNomina) Then
                ' The bonus day count comes before the bonus itself, and every bonus-type earning
                ' comes before the first totals.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_34_CANASTANAVIDELNIA(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_34A_CANASTANAVIDENA2020(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax route depends on the Reglamento of the bonus concept "30". Code 80 uses
                ' the method chosen by ISPTProyectaPeriodo (same three options as the regular
                ' payroll). Otherwise, code 86 on "30", "34" or "34A" uses d_51x_REGLAMENTO_86_.
                ' When "30" is 80, the 86 check is never reached, and when neither matches, no tax
                ' is computed.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case Else
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Or mCONCEPTOS.Item("34").Reglamento = 86 Or mCONCEPTOS.Item("34A").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only these deductions apply to the bonus run; the balance helper is not called
                ' here.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The totals are recomputed after the deductions so DEDU and CHEQ see their final
                ' amounts. c_DOS_POR_CIENTO_SN_ then runs after all of them.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is shown and rethrown, just as in the regular payroll.
            MessageBox.Show("CLS_DISENO.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try

    End Sub


    '----------------------------------------------------------------------------------------'
    '                       PROCESO DE CALCULO DEL FONDO DE AHORRO                           '
    '----------------------------------------------------------------------------------------'
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception is shown in a message box and rethrown, and the remaining steps are
        ' skipped.
        Try
            ' There is no Else branch, so a worker not flagged for calculation gets nothing
            ' written by this run.
            If (mTRABAJADOR.CalcularNomina) Then
                ' Interest and both refunds, the worker's and the company's, are the only earnings
                ' in this run. They must be set before PERC and the exempt and taxable totals.
                p_28I_INTERESESFA(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Captured and balance-based deductions are applied after the taxable totals. PERC
                ' is then recomputed before DEDU and CHEQ.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DISENO.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' The exception is shown and then rethrown to the caller.
            Throw
        End Try

    End Sub
End Class
