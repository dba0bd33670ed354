' Runs the payroll pipelines of the I_FORMULARIO interface for one worker and one period. Each
' ProcesarCalculo* entry point checks mTRABAJADOR.CalcularNomina and then calls a fixed sequence
' of concept routines, and all of them read and write the same mCONCEPTOS collection in place. The
' regular payroll pipeline also reads the global gPARAMS02: Modo_Operacion decides whether
' perceptions, taxes, deductions and provisions run, and ISPTProyectaPeriodo picks the ISPT
' variant. Call order carries the data: each routine sees only what earlier calls wrote into the
' collection, and the totals are recomputed after the perception steps and again after the
' deductions. Most entry points show an exception in a message box and stop there, while
' fnAplicaSaldoSyDeducciones and ProcesarCalculoFondoAhorro pass it on.
#Region "Option/Imports"
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows.Forms
Imports EXPERTO.Utilerias

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.FORMULAS

Imports CoreLogic
Imports CoreProcess

#End Region

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the totals of every concept whose type is "D" before the d_ routines run. A captured
    ''' concept takes its first nonzero capture value. A concept that is not captured is handed to
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is True and the concept manages a balance.
    ''' Every "D" concept then has Exento and Gravado reset to zero. The worker, period, annual and
    ''' overtime arguments are accepted but not read in this body. ProcesarCalculoNomina calls it
    ''' with AplicaSaldos True and Operacion "N".
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal AplicaSaldos As Boolean,
                                 ByVal Operacion As String)
        Try
            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            For Each CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The type is trimmed and upper-cased first, so " d" and "D " both match. Concepts
                ' of any other type are skipped completely and keep their Exento and Gravado
                ' values.
                If CONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
                    If CONCEPTO.Capturado Then
                        ' Cap1, Cap2 and Cap3 are tested in that order, and the first nonzero one
                        ' wins, negative values included. Example: Cap1 = 0, Cap2 = 150, Cap3 = 80
                        ' gives Total = 150.
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            ' When all three capture values are zero, the total is forced to zero
                            ' and any earlier value is replaced.
                            CONCEPTO.Total = 0
                        End If
                    Else
                        ' When AplicaSaldos is False or the concept does not manage a balance,
                        ' Total is left exactly as it came in. Only Exento and Gravado change
                        ' below.
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                ' Operacion is passed through unchanged, and mSALDOS is the
                                ' balance collection the called routine works against.
                                fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' The reset applies to every "D" concept on every branch, including after the
                    ' balance routine has run.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            ' An exception stops the loop. Concepts already handled keep their new values, and the
            ' exception is passed on to the caller.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
            ' A bare Throw rethrows the same exception object.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso, measured against the system clock's
    ''' current year. A 29 February hire date becomes 28 February in any year that is not a leap
    ''' year. Example: hire date 29/02/2016. On 10/03/2023 the result is 28/02/2023. On 01/02/2025
    ''' this year's 28/02/2025 is still ahead, so the previous year is tried, and because 2024 is a
    ''' leap year the result is 29/02/2024.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim UltimoAniv As Date
        Dim FecRes As Date
        Dim mes As Integer = 0
        Dim dia As Integer = 0
        Dim dif As Integer = 0
        Dim feccad As String = ""

        mes = CInt(FechaIngreso.Month)
        dia = CInt(FechaIngreso.Day)

        ' Only the exact month-and-day pair 2/29 takes the leap-year path. Every other date keeps
        ' its own day and month.
        If mes = 2 And dia = 29 Then
            If Not DateTime.IsLeapYear(DateTime.Now.Year) Then
                ' dia - 1 turns 29 into 28, which always exists in February.
                feccad = CStr(dia - 1) + "/" + CStr(mes) + "/" + DateTime.Now.Year.ToString()
            Else
                feccad = CStr(dia) + "/" + CStr(mes) + "/" + DateTime.Now.Year.ToString()
            End If
        Else
            feccad = CStr(dia) + "/" + CStr(mes) + "/" + DateTime.Now.Year.ToString()
        End If
        ' The text is built day/month/year and read as day/month/year whatever the current
        ' culture.
        FecRes = DateTime.ParseExact(feccad, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' dif is a whole-day count from the candidate date to now. Its sign is the only thing the
        ' branch below uses.
        dif = CInt(DateDiff(DateInterval.Day, FecRes, DateTime.Now))
        ' This year's date is used when it falls today or earlier.
        ' Otherwise the same month and day of the previous year is returned. Example: hire date
        ' 15/03/2010. On 10/06/2024 the result is 15/03/2024; on 01/02/2024 it is 15/03/2023.
        If dif >= 0 Then
            UltimoAniv = FecRes
        Else
            ' The fallback year gets the same 29 February treatment, checked against the previous
            ' year's leap status rather than the current one.
            If mes = 2 And dia = 29 Then
                If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    feccad = CStr(dia - 1) + "/" + CStr(mes) + "/" + CStr(DateTime.Now.Year - 1)
                Else
                    feccad = CStr(dia) + "/" + CStr(mes) + "/" + CStr(DateTime.Now.Year - 1)
                End If
            Else
                feccad = CStr(dia) + "/" + CStr(mes) + "/" + CStr(DateTime.Now.Year - 1)
            End If
            ' The fallback string is built in the same day/month/year shape and parsed with the
            ' same exact invariant format.
            UltimoAniv = DateTime.ParseExact(feccad, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return UltimoAniv
    End Function


#Region "Nominas"
    ' ----------------------------------------------------------------------------
    ' Sueldos , Vacaciones y demás
    ' ----------------------------------------------------------------------------
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Regular payroll entry point. The whole calculation mutates mCONCEPTOS. An exception is
        ' shown in a message box and not rethrown, so the caller keeps going with whatever
        ' concepts were already updated.
        Try
            ' When the worker is flagged not to be calculated, only c_NO_CALCULADO_INCAPACITADO
            ' runs, and none of the totals routines further down are called.
            If mTRABAJADOR.CalcularNomina Then
                '======================================================================
                'Propósito : Calcular las Nóminas
                '======================================================================
                'Calculando los dias de Faltas
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' These c_ calls run before any p_ routine, in the order written. Each one writes
                ' into mCONCEPTOS, so moving a call changes which values the routines after it can
                ' see.
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The category is trimmed but compared case-sensitively, so only the exact text
                ' "SEMANAL" runs the weekly steps. The same test is repeated before
                ' p_02_SeptimoDia and p_20C_VACACIONSEPTIMODIA.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only a Modo_Operacion whose first character is "A" runs the perception, tax,
                ' deduction and provision routines. Any other mode goes straight from the c_ calls
                ' above to the final totals at the end of the method.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    'aqui se ejecutan los conceptos
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' From here on some routines take only worker, period and concepts, and others
                    ' also receive the annual, balance and overtime collections.
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' These totals run only after every p_ routine above. That way PERC, EXEN and
                    ' PGR1 cover all the perceptions written so far, and the gate below reads a
                    ' PERC built from them.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Taxes and deductions run only when there is a nonzero perception total and
                    ' either DNOM or DVAC is nonzero. Example: PERC = 5000, DNOM = 0, DVAC = 3
                    ' runs them, while PERC = 0 skips them all. Because And/Or do not
                    ' short-circuit, all three keys are looked up every time.
                    If mCONCEPTOS.Item("PERC").Total <> 0 And (mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then
                        ' Sets the totals of the "D" concepts, from captures or balances, before
                        ' any d_ routine runs, with balance processing switched on.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' Table "99" picks the ISPT variant by ISPTProyectaPeriodo. A value other
                        ' than 1, 2 or 3 matches no Case, and no ISPT routine runs. Any other
                        ' table code always uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The remaining deduction routines run after the ISPT step, in the fixed
                        ' order written, each writing into mCONCEPTOS.
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The provision routines sit outside the gate above. In mode "A" they run even
                    ' when PERC was zero and no deductions were calculated.
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' PERC is recalculated here in every mode, after all perceptions and deductions.
                ' DEDU and then CHEQ close the pipeline, so they see the final values.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception ends here and the caller is not told beyond the message box.
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Christmas-bonus entry point. It runs p_30_AGUINALDO_ and the perception totals, then chooses
    ''' the tax routine by the Reglamento of concept "30": 80 uses the ISPT variant from
    ''' ISPTProyectaPeriodo without looking at Tabla_Ispt, 86 uses d_51x_REGLAMENTO_86_, and any
    ''' other value runs no tax routine. Exceptions are shown and not rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            If mTRABAJADOR.CalcularNomina Then
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Example: Reglamento 80 with ISPTProyectaPeriodo 2 calls d_51_ISPT_Proyecta.
                ' Reglamento 75 skips both tax branches.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                Else
                    If mCONCEPTOS.Item("30").Reglamento = 86 Then
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                End If
                ' d_51D_AjusteAnualIspt and the deductions after it run whatever the Reglamento
                ' value was.
                Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is recomputed after the deductions, before DEDU and CHEQ.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike regular payroll, c_DOS_POR_CIENTO_SN_ runs here after CHEQ, so CHEQ is
                ' computed before this routine writes its concepts.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund entry point. It runs the three p_44 routines and then the totals, with no tax
    ''' routine. When CalcularNomina is False nothing is called, not even
    ''' c_NO_CALCULADO_INCAPACITADO. Unlike the other entry points, an exception is shown and then
    ''' rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            If mTRABAJADOR.CalcularNomina Then
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is computed a second time here, with only EXEN and PGR1 between the two
                ' calls.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' Rethrowing lets the caller see the failure after the message box.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing entry point. After p_31_PTU_PAGO_ and the PERC and EXEN totals, it always
    ''' uses the PTU variant of the reglamento 86 routine. It does not call PGR1 and does not
    ''' recompute PERC after deductions. When CalcularNomina is False it calls
    ''' c_NO_CALCULADO_INCAPACITADO, and exceptions are shown and not rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            If mTRABAJADOR.CalcularNomina Then
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax routine here does not depend on Reglamento, Tabla_Ispt or
                ' ISPTProyectaPeriodo.
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ' ----------------------------------------------------------------------------
    '   Percepcion Especial
    ' ----------------------------------------------------------------------------
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        ' Special-perception entry point. It runs p_29_OTRAS_PERCEPCIONES_, then chooses the tax
        ' from the Reglamento of concept "29", with the same Tabla_Ispt "99" test as regular
        ' payroll. When CalcularNomina is False nothing is called, and exceptions are shown and
        ' not rethrown.
        Try
            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            If mTRABAJADOR.CalcularNomina Then
                Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Reglamento 80 leads to the ISPT choice, 86 to the reglamento 86 routine, and any
                ' other value to no tax routine. The pension, DEDU, CHEQ and DOS_POR_CIENTO steps
                ' run in every case.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                Else
                    If mCONCEPTOS.Item("29").Reglamento = 86 Then
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                End If
                ' PERC is not recomputed after the deductions here, so CHEQ sees the PERC
                ' calculated before the tax step.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ' ----------------------------------------------------------------------------
    '   Liq. Finiquitos
    ' ----------------------------------------------------------------------------

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub


    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            '======================================================================
            'Propósito : Calcular las Nóminas
            '======================================================================
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
