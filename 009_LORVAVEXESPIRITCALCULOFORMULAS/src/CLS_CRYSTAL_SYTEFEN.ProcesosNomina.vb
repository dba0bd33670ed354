Option Strict Off
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CN_DATOS
Imports LORVAVEX.ESPIRIT.CN_LOGIC
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements CALCULO.FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Regular payroll for one worker and period. Day counts (c_) must come before the earnings
    ''' (p_) that use them. Earnings must be totalled (PERC, EXEN, PGR1) before the tax and
    ''' deductions that read those totals. The provisions follow, and then the final totals and
    ''' cheque.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' Workers flagged not to be calculated get only c_NO_CALCULADO_INCAPACITADO.
            ' Nothing else in this method runs for them.
            If mTRABAJADOR.CalcularNomina Then

                '87.- DIAS_FALTAS_INJUS_
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DPXP.- DIAS_PERMISO_PATERNIDAD
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '81.- DIAS_FALTAS_INCAP_EG
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '82.- DIAS_INCAP_MATERNIDAD
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '83.- DIAS_FALTA_INCAP_RT
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '88.- DIAS_PER_SOLIDARIO
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '89.- DIAS_PERM_SIN_SUELDO
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '23.- RETARDOS
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '24.- SUSPENDIDO
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '25.- AUSENTISMOS
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'ESPECIAL.-   Permiso especial para trabajadores de la industria eléctrica
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '26.- PERMISO_C_SUELDO
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '27.- DIAS_DESCANSO
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '2X.- DIAS_X_VACACIONES
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '20.- DIAS_VACACIONES
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '150.- DIAS TRABAJADOS
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '129.- DIAS DE NOMINA correspondiente a la semana en que se dio de baja, no importando si tiene o no que trabajar en esos días
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '150.- SEPTIMO DIA
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    ' Séptimo día is only counted for periods whose category, after trimming,
                    ' is exactly "SEMANAL".
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only when the first character of Modo_Operacion is "A" are percepciones,
                ' deductions and provisions calculated. In any other mode only the day counts
                ' above and the final totals and cheque below run.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    '01.- SUELDO
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '02.- SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' This must follow c_SEPD_SeptimoDia and uses the same SEMANAL-only
                        ' rule.
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    '02A.- FALTAS INJUSTIFICADAS
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02B.- INCAPACIDADES DE ENFERMEDAD GENERAL
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02C.- INCAPACIDADES DE MATERNIDAD
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02D.- INCAPACIDADES DE RIESGO DE TRABAJO
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02E.- PERMISO SOLIDARIO
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02F.- PERMISO SIN SUELDO
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02G.- DIAS_RETARDOS
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02H.- DIAS_SUSPENDIDOS
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02I.- PERMISO_CON_SUELDO
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02P.- DIAS_PERMISO_PATERNIDAD
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '03.- COMISIONES
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '04.- CUARTOS EXTRAS
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '05.- DIAS_PEND_PER_ANTERIOR
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '06.- REMBOLSO INFONAVIT
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' 10.- HORAS_EXTRAS_ y AJUSTES
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


                    '15.- TURNOS DOBLES
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 19.- PRIMA_DOMINICAL_
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '20.- VACACIONES
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '20.- VACACIONES SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' The vacation séptimo día uses the same SEMANAL-only rule as the
                        ' other séptimo día steps.
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If


                    '21.- PRIMA VACACIONAL percepcion gravada en la quincena 
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    '22.- PREMIO  POR PRODUCTIVIDAD

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' 29.- OTRAS_PERCEPCIONES_
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '40.- Premio por puntualidad
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '41.- Premio por Asistencia
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' 42.- FONDO DE AHORRO
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '45.- VALES DE DESPENSA Y BONO MARZO
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' 46.- SUBSIDIO_POR_INCAP_
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '50.- AJUSTE AL NETO
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '60.- APLICAR LOS QUE NO SON CONCEPTO
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' 96.- PERCEPCIONES_
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 97.- EXENTOS_NOMINA_
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 98.- PERCEPCION_GRAVADA_
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' The deduction block runs only when percepciones (PERC) are nonzero and
                    ' at least one of the day counts DNOM, DVIG, DPEND or DVAC is nonzero.
                    ' Otherwise no tax, IMSS or other deductions are taken, but the provisions
                    ' below still run. And/Or do not short-circuit, so all five concept
                    ' lookups are always evaluated.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then


                        '60.- APLICAR LOS QUE NO SON CONCEPTO
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                        ' Table "99" picks the tax routine from ISPTProyectaPeriodo. A setting
                        ' other than 1, 2 or 3 matches no Case, so no ISPT is calculated here.
                        ' Any other table uses the table-based routine.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                ' Setting 1 uses d_51_ISPT_ without projection.
                                Case 1
                                    ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                ' Setting 2 uses the projected calculation.
                                Case 2
                                    ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                ' Setting 3 uses the projected calculation with monthly
                                ' subsidy, passing "N" as the mode flag.
                                Case 3
                                    ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            ' Any Tabla_Ispt other than "99" computes the tax from the
                            ' period's table, whatever ISPTProyectaPeriodo holds.
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        '51C.- ISPT_INDEMINIZACION /TERMINO DE RELACION LABORAL
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' 51D.- AJU_ISPT_EMP_TRAB_ 
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        ' 51.x- CALCULO DE ISPT BASADO EN EL REGALMENTO 86 DEL ISR
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 51D.- AJUSTE DEL IMPUESTO ANUAL - PROGRESIVO
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '=====================================================================================================================

                        ' 52.- IMSS
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        '=====================================================================================================================

                        ' 53.- VALES_DESPENSA_  

                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '53A.- CUOTA_SINDICAL_EXTRAORD_(

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' 54.- FONDO_AHORRO_
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        ' 55.- PENSION_ALIMENTICIA_
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 56.- CREDITO_INFONAVIT_  
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' 56A.- AJUSTE_INFONAVIT 
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 58.- CUOTA_SINDICAL_(
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        ' 59.- COMEDOR 
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '60A.- SEGURO_VIDA
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 61.- ANTICIPO_SUELDO_
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 65.- OTRAS_DEDUCCIONES_
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 66.- SEGURO_VIVIENDA_
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        ' 68.- RESPONSABILIDADES_
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 84.- DUPLICADO_GAFETE_
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 85.- REPOSICION_TARJETA_DESPEN_
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '86.- REPOSICION_TARJETA_NOMINA_
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    '83.- PROVISION IMSS y RT 
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '84.- PROVISION INFONAVIT
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '84B.- PROVISION AGUINALDO
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '85.- PROVISION VACACIONES
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '46.- PROVISION SAR
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '85.- PROVISION PRIMA VACACIONES
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '99.- VALOR DE LOS 2% DE INDEMNIZACION PARA EL CALCULO DE NOMINA ELECTRONICA
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                ' 92.- DEDUCCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC has just been recalculated so that later deductions and adjustments are
                ' reflected. These final totals and the cheque run even when the operation
                ' mode is not "A".
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque is computed from the PERC and DEDU totals just recalculated, so
                ' it must come last.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' This is the only step taken for workers whose CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The exception is shown and rethrown so the caller knows the run failed. Any
            ' concepts already set before the failing step stay as they are.
            MessageBox.Show("CLS_CRYSTAL_SYTEFEN.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Year-end bonus run. It covers bonus days, the bonus, and a net adjustment when the
    ''' result is negative. Totals are taken before tax. After tax, only alimony, savings-fund
    ''' loan and a second negative-net adjustment are deducted.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Any exception in the steps below is caught, shown and rethrown. Concepts already set stay in
        ' mCONCEPTOS.
        Try

            ' As in regular payroll, workers flagged not to be calculated only get
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                '103.- DIAS AGUINALDO
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 30.- AGUINALDO
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '890Z.- AJUSTE al neto si el resultado es negativo
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '==================================================================================================================================
                ' 96.- PERCEPCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 97.- EXENTOS_NOMINA_
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 98.- PERCEPCION_GRAVADA_
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax method follows the Reglamento of concept "30". With 80 the
                ' ISPTProyectaPeriodo setting decides, and Tabla_Ispt is not checked here as
                ' it is in regular payroll. Any value other than 80 or 86 leaves the bonus
                ' with no income tax.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            ' Setting 3 passes the same "N" flag as in regular payroll.
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                End If
                ' This is a separate check, not an ElseIf. It only runs when Reglamento is 86,
                ' so the two tax paths never both apply.
                If mCONCEPTOS("30").Reglamento = 86 Then
                    ' 51.- CALCULO DE ISPT BASADO EN EL REGALMENTO 86 DEL ISR
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' 55.- PENSION_ALIMENTICIA_
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 63.- PRES_CAJA_AHORRO_N
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '590Z.- AJUSTE al neto si el resultado es negativo
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 96.- PERCEPCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 92.- DEDUCCIONES_
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the 2% value is computed after the final totals and the cheque step,
                ' not before them as in regular payroll.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '99.- VALOR DE LOS 2% DE INDEMNIZACION PARA EL CALCULO DE NOMINA ELECTRONICA
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' Same handling as regular payroll for workers flagged not to be calculated.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' This message carries no class prefix, unlike the regular payroll one.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings fund payout. It returns the worker's share, then the company's share, and totals
    ''' them. No tax or other deductions are calculated in this run. Workers flagged not to be
    ''' calculated get nothing, since there is no Else branch.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The worker's contribution is returned first.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The company's contribution follows, after the worker's share.
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 96.- PERCEPCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 97.- EXENTOS_NOMINA_
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 98.- PERCEPCION_GRAVADA_
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 96.- PERCEPCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 92.- DEDUCCIONES_
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is totalled twice in this run. The second pass comes after exempt and
                ' taxable amounts are split, right before deductions and the cheque.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is shown and rethrown, so the caller does not keep a partial
            ' payout.
            MessageBox.Show("CLS_CRYSTAL_SYTEFEN.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Profit sharing run. PTU days must be set before the payment that uses them. Tax always
    ''' uses the Reglamento 86 PTU routine, with no choice by ISPTProyectaPeriodo or Tabla_Ispt.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' CALCULAR DIAS PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 31.- PTU_PAGO_
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 96.- PERCEPCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 97.- EXENTOS_NOMINA_
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 51.- ISPT_PTU_
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 55.- PENSION_ALIMENTICIA_
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 92.- DEDUCCIONES_
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque is computed after deductions, and the 2% value afterwards.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '99.- VALOR DE LOS 2% DE INDEMNIZACION PARA EL CALCULO DE NOMINA ELECTRONICA
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers flagged not to be calculated get only c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is shown and rethrown.
            MessageBox.Show("CLS_CRYSTAL_SYTEFEN.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special period. Only other percepciones (concept "29") are paid. The tax method follows
    ''' the Reglamento of concept "29". With 80 the same table and projection rules as regular
    ''' payroll apply, with 86 the Reglamento 86 routine is used, and any other value leaves it
    ''' untaxed. There is no Else branch, so workers flagged not to be calculated get nothing.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Everything below is skipped when CalcularNomina is False.
            If mTRABAJADOR.CalcularNomina Then


                ' 29.- OTRAS_PERCEPCIONES_
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 96.- PERCEPCIONES_
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 97.- EXENTOS_NOMINA_
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 98.- PERCEPCION_GRAVADA_
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 51.- ISPT_
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' This is the same "99" rule as in regular payroll. An ISPTProyectaPeriodo
                    ' outside 1 to 3 computes no tax.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' 51.- ISPT_/ Aguinaldo/ Reparto Utilidades cuando se calcula tres meses al año 
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Table-based tax for any Tabla_Ispt other than "99".
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' Reglamento 86 is only reached when concept "29" is not 80.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' 55.- PENSION_ALIMENTICIA_
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 92.- DEDUCCIONES_
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque is computed after deductions are totalled, and the 2% value after
                ' that.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '99.- VALOR DE LOS 2% DE INDEMNIZACION PARA EL CALCULO DE NOMINA ELECTRONICA
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The message carries no class prefix, and the exception is rethrown.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
