' Runs the per-worker calculation pipelines of one payroll formula through the I_FORMULARIO entry
' points: regular payroll, aguinaldo, savings fund, PTU, special period, and two further entry
' points. Each entry point receives the worker, the period, the concept collection being filled,
' balances, overtime records and annual concepts, and calls step routines in a fixed order that
' write results into the concept collection, read back by code (for example PERC, DNOM, DVAC, 29,
' 30). The order carries meaning: day counts come before amounts, individual perceptions before
' the PERC, EXEN and PGR1 aggregates, tax before the other deductions, and the DEDU total and
' c_CHEQ_NOMINA_ELECTRONICA2_ near the end. Steps run only when the worker's CalcularNomina flag
' is True. The shared settings in gPARAMS02 choose the operating mode and the ISPT method.
Imports LORVAVEX.ESPIRIT.DAT

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO

    '========================================================================================
    Public Sub ProcesarCalculoNomina(
                           ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                           ) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception stops the remaining steps for this worker and shows a message box. It is
        ' then rethrown to the caller. Concepts already set by earlier steps are not undone.
        Try

            ' The flag is compared explicitly with True, so every other value takes the Else
            ' branch at the bottom, and none of the day, amount, tax or provision steps run for
            ' that worker.
            If mTRABAJADOR.CalcularNomina = True Then
                '------------------------------------------------------------------------------------------
                'FALTAS 
                '------------------------------------------------------------------------------------------
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' These day-count steps, like the rest of this block except
                ' c_DPE_DiasPermisoEspecial, receive only the worker, the period and the concept
                ' collection, so each works from those three alone.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------------------------------------
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Plural
                '------------------------------------------------------------------------------------------
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DPE_DiasPermisoEspecial, just above, is the only day step that is also given
                ' the annual, balance and overtime collections; it runs after the absence and
                ' disability days and before paid leave, rest and vacation days.
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'RESULTANTES
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DVIG_ and c_DNOM_ come after every other day step, so a new day concept they
                ' should account for must be computed above them; the DNOM total they lead to is
                ' tested before deductions further down.
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Trim removes padding from the stored category before the exact comparison with
                ' SEMANAL. Any other category gets no seventh-day concept here, and the
                ' p_02_SeptimoDia amount step below is guarded by the same test.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only the first character of Modo_Operacion is tested. When it is not A, every
                ' amount, deduction, tax and provision step is skipped, and only the day concepts
                ' plus the PERC, DEDU and c_CHEQ_ steps at the end run for the worker.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    '------------------------------------------------------------------------------------------
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    'Agregar saldo de septimo dia que acumularon incapacidad (se calculaba 7mo dia por incapacidad y yo incapacidad)
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' Runs after p_01_Sueldo and before the absence and disability amount
                        ' steps, and only for SEMANAL periods.
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    '------------------------------------------------------------------------------------------
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    'De aqui hacia arriba es una seccion especial de incidencias diferentes a los permisos
                    'de aqui hacia abajo es una seccion de permisos
                    '------------------------------------------------------------------------------------------
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The perception steps run one after another in this code order, each given
                    ' the same collections the caller passed in. A new perception must be placed
                    ' above the aggregate steps further down to be seen by them.
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    '------------------------------------------------------------------------------------------
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    '------------------------------------------------------------------------------------------
                    p_12_TiketRestaurant(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_15_, p_19_, p_20_, p_22_ and p_29_ take only the worker, period and
                    ' concept collection, while p_21_PRIMA_VACACIONAL_ also receives the annual
                    ' concepts.
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PremioAsistenciaMensual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' This is the savings-fund perception step. Its deduction counterpart
                    ' d_54_FONDO_AHORRO_ runs only inside the deduction block below, so it is
                    ' skipped whenever the PERC and days check there fails.
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ValesDespensaFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' p_46_, c_49_ and p_50_ follow every individual perception step, and
                    ' p_50_AJUSTE_SUELDOS_NETOS_ is the last of them before fnAplicaPercepciones.
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Esta en Tabla en la paginacion de 9 a 14
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' fnAplicaPercepciones sits after all named perception steps and before the
                    ' first c_PERC_ call, so whatever it applies is in place when the aggregates
                    ' are taken.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' PERC is computed here before deductions because the check below reads its
                    ' Total. It is computed again after deductions and provisions at the end of
                    ' the method.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' EXEN and then PGR1 follow PERC, so the taxable-base step works after
                    ' perceptions and exemptions are both set for the period.
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Deductions and tax run only when PERC is nonzero and DNOM or DVAC is
                    ' nonzero. For example, PERC 1500 with DNOM 0 and DVAC 3 passes, PERC 1500
                    ' with both day totals 0 skips the block, and PERC 0 with DNOM 7 skips it too.
                    ' And and Or here do not short-circuit, so all three lookups are evaluated
                    ' each time. The provision block after End If runs either way.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        'DEDUCCIONES
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' A Tabla_Ispt of 99 after Trim selects the method numbered by
                        ' gPARAMS02.ISPTProyectaPeriodo; any other table code goes to
                        ' d_51_ISPT_SegunTabla. With 99 and a setting other than 1, 2 or 3, no
                        ' Case matches and no d_51 tax step runs.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 'Periodo Actual
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 'Proyecta
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 'Proyecta Subsidio
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' These three, followed by d_51D_AjusteAnualIspt, run after the main tax
                        ' step whichever branch chose it, and all of them precede IMSS and the
                        ' other deductions.
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The remaining deductions run in this fixed order, after
                        ' fnAplicaSaldoSyDeducciones has run at the top of the block with True and
                        ' N.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Balances are passed before annual concepts here, the reverse of the
                        ' argument order in the neighbouring calls, so keep the parameter order in
                        ' mind when editing this call.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ISSET
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    End If

                    '-----------------------------------------------------------------------
                    'PROVISIONES Y SOLICITUDES
                    '-----------------------------------------------------------------------
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Along with c_PIMSP_ just above, these provision steps run whenever the mode
                    ' is A, including the case where the deduction block was skipped for zero
                    ' perceptions or days.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' In regular payroll this step runs only in A mode, before the final totals;
                    ' the aguinaldo, PTU and special-period pipelines call it after c_CHEQ_
                    ' instead.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' PERC is recomputed after deductions and provisions, and DEDU is computed next.
                ' These two and c_CHEQ_ run for every calculated worker, whatever the operating
                ' mode.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' c_CHEQ_NOMINA_ELECTRONICA2_ comes after the last DEDU total in each pipeline
                ' that calls it.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else  'COLOCAR CONCEPTOS EN CERO CUANDO NO SE CALCULA LA PERSONA
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace;
            ' the message prefix names the class and this entry point.
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                              ) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina = True Then
                ' Aguinaldo days are computed first, then other perceptions, and then
                ' p_30_AGUINALDO_, which alone among these is also given the annual concepts.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_890Z_AJUSTE_ runs after the bonus and the FONACOT refund but before the first
                ' PERC total, so its result is included in PERC, EXEN and PGR1.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The tax route depends on the Reglamento of concept 30. With 80, the same
                ' ISPTProyectaPeriodo choice as regular payroll is used, but without the
                ' Tabla_Ispt 99 test, so d_51_ISPT_SegunTabla is never reached here. With 86,
                ' d_51x_REGLAMENTO_86_ is used, and with any other value no tax step runs. Key 30
                ' is read up to twice.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 'Periodo Actual
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 'Proyecta
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 'Proyecta Subsidio
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Pension and the cash-box loan deduction come after the tax step, so they run
                ' with ISPT already set for the period.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Se debe poner despues del pago del aguinaldo y antes que los calculos ISPT E IMSS
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' PERC is recomputed after d_590Z_AJUSTE_ and the deductions, and DEDU is computed
                ' next, so the final totals are taken after every step above.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here c_DOS_POR_CIENTO_SN_ runs after the electronic-payroll step and without any
                ' operating-mode test, unlike in regular payroll.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else  'COLOCAR CONCEPTOS EN CERO CUANDO NO SE CALCULA LA PERSONA
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================
    '=========================================================================================================

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                  ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            ' There is no Else in this pipeline: an unflagged worker gets no zeroing step and
            ' keeps whatever its concept collection already holds.
            If mTRABAJADOR.CalcularNomina = True Then
                '#FA_CONF
                p_28I_INTERESES_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Fund interest is computed first, then the worker's and the company's fund
                ' refunds; these are the only perception steps in this pipeline.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' No tax or pension step is called in this pipeline; between these aggregates and
                ' DEDU, no deduction step runs at all.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This second c_PERC_ call follows c_PGR1_, so PERC is totalled again before DEDU
                ' and the electronic-payroll step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
    '=========================================================================================================

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                  ) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                'DIAS PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PERCEPCION PTU
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PTU computes PERC and EXEN but no PGR1 before its tax step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '**REG86**
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step just above is always the PTU variant of REGLAMENTO_86, with no
                ' ISPTProyectaPeriodo or Tabla_Ispt choice, and pension is deducted after it.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is not recomputed after the deduction steps; DEDU is the only total
                ' refreshed at the end of this pipeline.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else  'COLOCAR CONCEPTOS EN CERO CUANDO NO SE CALCULA LA PERSONA
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
    '==============================================================================================
    '==============================================================================================
    '==============================================================================================
    '==============================================================================================

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                              ) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' There is no Else here: an unflagged worker gets no zeroing step and keeps the
            ' concept values it already had.
            If mTRABAJADOR.CalcularNomina = True Then
                ' p_29_OTRAS_PERCEPCIONES_ is the only perception step in this pipeline, so PERC,
                ' EXEN and PGR1 are taken right after it.
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax route depends on the Reglamento of concept 29. With 80, the same
                ' Tabla_Ispt and ISPTProyectaPeriodo choice as regular payroll applies; for
                ' example, a table of ' 05 ' trims to 05 and goes to d_51_ISPT_SegunTabla. With
                ' 86, d_51x_REGLAMENTO_86_ is used, and with any other value no tax step runs.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'Periodo Actual
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'Proyecta
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'Proyecta Subsidio
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select

                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '**REG86**
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If




                ' Pension comes after whichever tax step ran, or directly after the aggregates
                ' when no Reglamento matched.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' As in PTU, DEDU is refreshed but PERC is not recomputed after the deductions,
                ' and c_DOS_POR_CIENTO_SN_ runs last.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' This message carries only the method name, without the CLS_ZENROZO prefix used by
            ' the first four pipelines.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub
    '==============================================================================================
    '==============================================================================================
    '==============================================================================================
    '==============================================================================================

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                       ) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
            Throw
        End Try
    End Sub
    '==============================================================================================
    '==============================================================================================
    '==============================================================================================
    '==============================================================================================

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                        ) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
            Throw
        End Try
    End Sub

    '==============================================================================================


End Class
