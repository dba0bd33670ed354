' Runs the payroll calculation routines of CLS_LORVINOR, with one entry point for each run type of
' I_FORMULARIO: regular payroll, aguinaldo, savings fund, PTU, special period, contingency and a
' second special run. Each entry point gets the worker, the period, the concept collection, and
' the balance, overtime and annual collections, and hands the same objects to the class's c_, p_
' and d_ routines in a fixed order. Any change a routine makes to those objects is therefore
' visible to every routine called after it. Work happens only when the worker's CalcularNomina
' flag is True, and three entry points call c_NO_CALCULADO_INCAPACITADO otherwise. The ISPT step
' is chosen by the global gPARAMS02.ISPTProyectaPeriodo setting, together with the period's tax
' table or the Reglamento of concept 30.
Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


#Region "PROCESOS CALCULOS FIJOS"

    ''' <summary>
    ''' Runs the full regular payroll for one worker as a fixed pipeline: the c_ day routines, the
    ''' p_ perception routines, a first c_PERC/c_EXEN/c_PGR1 pass, fnAplicaSaldoSyDeducciones, the
    ''' ISPT step, the d_ deduction routines, the c_ provision routines and a closing totals pass.
    ''' Moving a call from one group to another changes what the later routines find in the shared
    ''' collections, so place a new call after every routine whose results it uses.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception is shown in a message box and then rethrown, so the caller receives it.
        ' The steps after the failing one do not run.
        Try
            ' When CalcularNomina is not True, none of the steps below run, and the Else branch
            ' calls only c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
                ' The c_ day routines receive only the worker, the period and the concept
                ' collection. They run before every p_ routine, so whatever they leave in
                ' mCONCEPTOS is already in place when the perceptions run.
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
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Only a period whose Categoria is exactly SEMANAL after trimming gets
                ' c_SEPD_SeptimoDia; for example, " SEMANAL " still matches. p_02_SeptimoDia is
                ' called below for every category.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' p_01_Sueldo and p_42_FondoAhorro are passed the literal "N" here. This entry
                ' point is the only one that calls them, so the aguinaldo, savings fund, PTU and
                ' special runs never run them.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_10_HORAS_EXTRAS_ takes the overtime collection but neither the annual nor the
                ' balance collection, unlike p_10A_HorasDobles, which receives all of them.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' From here through p_32B_GRATIF_RETIRO_, only p_21_PRIMA_VACACIONAL_ and
                ' p_30_AGUINALDO_ also receive mANUALES; the rest get just the worker, the period
                ' and the concepts.
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_30_AGUINALDO_ also opens ProcesarCalculoAguinaldo, and p_31_PTU_PAGO_ opens
                ' ProcesarCalculoPTU, so a change to either one affects both the regular payroll
                ' and that dedicated run.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' This first c_PERC/c_EXEN/c_PGR1 pass comes after every p_ routine and before
                ' fnAplicaSaldoSyDeducciones and the ISPT step, so those steps run with its
                ' results already in place. The same three routines also open the aguinaldo,
                ' savings fund and special period runs.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Called with True and "N", with every collection including balances. It sits
                ' between the first totals pass and the ISPT step, so it runs after every
                ' perception routine and before every deduction routine.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' A trimmed Tabla_Ispt of "99" picks the ISPT routine by
                ' gPARAMS02.ISPTProyectaPeriodo; any other table value goes to
                ' d_51_ISPT_SegunTabla. Example: Tabla_Ispt " 99 " with ISPTProyectaPeriodo = 2
                ' calls d_51_ISPT_Proyecta, while Tabla_Ispt "01" calls d_51_ISPT_SegunTabla
                ' whatever the setting is.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' Only 1, 2 and 3 are handled. For any other value no Case matches, no ISPT
                    ' routine runs, and the payroll goes straight on to d_51x_REGLAMENTO_86_.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' In the regular payroll, d_51x_REGLAMENTO_86_ always runs after the chosen ISPT
                ' routine. In ProcesarCalculoAguinaldo the same routine is instead an alternative
                ' to the ISPT routines.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' d_51D_AjusteAnualIspt and d_51E_ComplementoSubsidioEmpleo come after both tax
                ' routines and d_51C_AJUSTE_CREDITO_, so they run once those have been applied.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_73_SeguroCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_77_ServiCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The provision routines run after every deduction. They are followed by a second
                ' c_PERC_PERCEPCIONES_ call and the only c_DEDU_DEDUCCIONES_ call of this run, so
                ' the closing pass sees everything the earlier steps left in mCONCEPTOS.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The regular payroll calls c_CHEQ_NOMINA_ELECTRONICA2_, while the aguinaldo,
                ' savings fund, PTU and special period runs call c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calculates only the aguinaldo: p_30_AGUINALDO_, the first totals pass, a tax step chosen by
    ''' concept 30, the annual ISPT adjustment and d_55_PENSION_ALIMENTICIA_, then the closing
    ''' totals. No day, provision or other perception routine runs here.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step depends on the Reglamento stored on concept "30" in mCONCEPTOS. A
                ' value of 80 picks the ISPT routine by gPARAMS02.ISPTProyectaPeriodo, as in the
                ' regular payroll, and 86 calls d_51x_REGLAMENTO_86_. Any other value runs no tax
                ' routine at all.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' d_51D_AjusteAnualIspt runs whichever branch was taken above, including when
                ' neither Reglamento matched and no tax routine ran.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' As in the regular payroll, c_PERC_PERCEPCIONES_ is called a second time after
                ' the deductions and before c_DEDU, c_CHEQ and c_DOS_POR_CIENTO_SN_.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs the savings fund settlement: p_28_INTERESES_, p_44, p_44A and p_44Z_LIQFAEMPTRAB_, then
    ''' the perception, exemption and taxable passes and the closing totals, with no ISPT or d_
    ''' routine. There is no Else branch, so c_NO_CALCULADO_INCAPACITADO is not called when
    ''' CalcularNomina is not True, and c_DOS_POR_CIENTO_SN_ is not called either.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs again here with only c_EXEN and c_PGR1 between the two
                ' calls. This keeps the closing order c_PERC, c_DEDU, c_CHEQ used by the other
                ' runs.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the PTU payment: p_31_PTU_PAGO_ and p_31A_COMPENSACION_PTU_, then exemptions, the PTU
    ''' form of the article 86 tax routine, and the closing totals. c_EXEN runs here before any
    ''' c_PERC call, and c_PGR1 is never called, so d_51x_REGLAMENTO_86_PTU_ runs with no earlier
    ''' c_PERC or c_PGR1 pass in this run.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Runs no p_ or d_ routine and no tax step. It runs only the perception, exemption, taxable,
    ''' deduction and c_CHEQ passes, and does nothing at all when CalcularNomina is not True.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina = True Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia


        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            ' There is no Throw, so an error is shown in the message box but the caller sees a
            ' normal return.
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the exception is shown and not rethrown, so the
            ' caller is not told of a failure.
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


#End Region


End Class
