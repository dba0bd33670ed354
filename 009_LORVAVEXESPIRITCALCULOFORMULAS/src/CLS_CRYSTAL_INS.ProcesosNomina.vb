' Runs the nómina and aguinaldo calculations for one worker by calling concept routines in a fixed
' sequence. Every routine writes into the shared mCONCEPTOS collection, so the call order decides
' which values each later routine can read. In the nómina run, the day routines come first. Then
' the first character of gPARAMS02.Modo_Operacion picks either the full PERCEPCIONES, DEDUCCIONES
' and PROVISIONES chain ("A") or the short honorarios chain ("C"), and the totals and closing
' routine follow. The aguinaldo run has a shorter chain whose tax routine depends on the
' Reglamento of concept "30". In both runs, errors are shown with MessageBox, which needs
' System.Windows.Forms, and then rethrown.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Runs the whole nómina for one worker and one period, and returns nothing: the result is what
    ''' the routines leave in mCONCEPTOS. Every routine receives the same mCONCEPTOS instance, so a
    ''' routine can only use what earlier calls posted. mANUALES, mSALDOS and mHORAsEXTRAS are only
    ''' handed on to the routines that take them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' When CalcularNomina is False, no day, earning, deduction or total routine runs; the
            ' Else branch calls only c_NO_CALCULADO_INCAPACITADO. When it is True, the day
            ' routines below run whatever the operation mode is.
            If mTRABAJADOR.CalcularNomina = True Then

                'RUTINAS DE DIAS
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' VB's And does not short-circuit, so both sides are evaluated. Example: Categoria
                ' "SEMANAL " trims to "SEMANAL" and TipoNomina 1 gives "1", so c_SEPD_SeptimoDia
                ' runs. With TipoNomina 6, or with any other Categoria, it is skipped.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Mid(…, 1, 1) keeps only the first character, so a mode like "AX" still enters
                ' this block. The "A" and "C" blocks are separate Ifs, but one character can match
                ' at most one of them. Any other first character skips both blocks and goes
                ' straight to the final totals.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' PERCEPCIONES
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' This uses the same SEMANAL, not type 6 test as the c_SEPD_SeptimoDia call.
                    ' For an unchanged mPERIODO, the seventh-day day routine and earning routine
                    ' are therefore run or skipped together.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This is the reverse of the seventh-day test. Only SEMANAL periods with
                    ' TipoNomina 6 get the proportional vacation and aguinaldo routines, and those
                    ' are exactly the periods that skipped both seventh-day routines.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        Call p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                     ' AGUINALDO PROPORCIONAL 
                    End If

                    ' p_20_VACACIONES_ runs for every period in mode "A". When the type 6 branch
                    ' applies, it runs after those proportional routines.
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' fnAplicaPercepciones comes after every individual p_ routine and before the
                    ' first totals, so anything it posts is counted in the PERC total checked at
                    ' the deduction gate.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' This is the first pass of the totals. c_PERC_PERCEPCIONES_,
                    ' c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ run in that order, so
                    ' the gate and the ISPT routines read totals covering every earning posted so
                    ' far. PERC is computed again after the deductions.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' DEDUCCIONES
                    Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions and tax run only if PERC is nonzero and at least one of DNOM,
                    ' DVIG, DPEND or DVAC is nonzero. Example: PERC 1500 with DNOM 0, DVIG 0,
                    ' DPEND 0 and DVAC 3 passes. PERC 0 skips the whole block, ISPT included,
                    ' whatever the day counts are. Because And and Or evaluate every operand, all
                    ' five concepts are looked up through Item on every call.
                    If mCONCEPTOS.Item("PERC").Total <> 0 And _
                    (mCONCEPTOS.Item("DNOM").Total <> 0 Or _
                     mCONCEPTOS.Item("DVIG").Total <> 0 Or _
                     mCONCEPTOS.Item("DPEND").Total <> 0 Or _
                     mCONCEPTOS.Item("DVAC").Total <> 0) Then

                        ' fnAplicaSaldoSyDeducciones runs with True and "N" before any ISPT
                        ' routine, so whatever it posts is already in mCONCEPTOS when the tax is
                        ' calculated.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' Tabla_Ispt "99" lets the global ISPTProyectaPeriodo choose the routine:
                        ' 1 runs d_51_ISPT_, 2 runs d_51_ISPT_Proyecta and 3 runs
                        ' d_51_ISPT_ProyectaSUBSMen. There is no Case Else, so any other value
                        ' runs no ISPT routine here. Every other trimmed table code goes to
                        ' d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The remaining d_51 routines run after the ISPT step chosen above, and
                        ' d_52_Imss and d_52A_IMSS_CESENTIA_VEJEZ_ run after those. Moving one of
                        ' these calls ahead of the ISPT step changes what is already in mCONCEPTOS
                        ' when it runs.
                        Call d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        Call d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        Call d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    ' PROVISIONES
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The provision routines run after the deduction gate but outside it. In mode
                    ' "A" they therefore run even when PERC is zero and every deduction was
                    ' skipped.
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_DOS_POR_CIENTO_SN_ is the last call of mode "A" and runs before the final
                    ' totals. In the aguinaldo run it comes after the closing routine instead.
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Mode "C" runs only p_01A_Honorarios followed by three d_51 routines. It has no
                ' PERC gate and no provisions, although the day routines above have already run.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                ' These are the final totals for every mode. PERC is recomputed so it covers
                ' concepts posted after its first pass in mode "A", and in other modes this is its
                ' only calculation. DEDU comes after it.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_CHEQ_NOMINA_ELECTRONICA2_ runs last, after both totals. The aguinaldo run
                ' calls c_CHEQ_NOMINA_ELECTRONICA_ instead.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' This is the only call for a worker with CalcularNomina False. No totals are
                ' computed in this branch.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The error is shown and passed on to the caller, so the concepts posted before the
            ' failing step are not taken as a finished calculation.
            MessageBox.Show("CLS_CRYSTAL_INS.ProcesarCalculo : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace.
            ' MessageBox.Show is modal, so the rethrow happens only after the user closes the box.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the aguinaldo for one worker, with the same parameters and the same shared mCONCEPTOS
    ''' as the nómina run but a much shorter chain. Unlike the nómina run, there is no check on PERC
    ''' or on day counts, so its deductions run even when no earning was posted.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' c_DAGU_DIAS_AGUINALDO_ runs before p_30_AGUINALDO_, keeping the day-then-earning
                ' order of the nómina run. p_890Z_AJUSTE_ comes after p_30_AGUINALDO_ and before
                ' the first totals.
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento of concept "30" chooses the tax path; Tabla_Ispt is not consulted
                ' in this run. A value of 80 uses ISPTProyectaPeriodo as in the nómina run, where
                ' values outside 1 to 3 run nothing. A value of 86 runs d_51x_REGLAMENTO_86_, and
                ' any other value runs no tax routine.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                End If


                If mCONCEPTOS.Item("30").Reglamento = 86 Then Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These deductions run for every calculated worker once the tax step is done.
                ' d_63_PRES_CAJA_AHORRO_ is called only in this run.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_590Z_AJUSTE_ runs after the other deductions and before the totals, so the
                ' recomputed PERC and DEDU include whatever it posts.
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The closing order differs from the nómina run: c_CHEQ_NOMINA_ELECTRONICA_ (not
                ' the …2_ routine) runs first, and then c_DOS_POR_CIENTO_SN_, both after the
                ' totals.
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' As in the nómina run, a worker with CalcularNomina False gets only this call and
                ' no totals.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

        Catch ex As Exception
            ' As in the regular run, the error is shown and passed on to the caller.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            ' The exception is rethrown with its original stack trace once the message box has
            ' been closed.
            Throw
        End Try
    End Sub

End Class
