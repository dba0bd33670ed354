' Runs one worker's payroll calculation as a fixed sequence of calculation steps, with one public
' entry point per run type of the I_FORMULARIO interface: regular payroll, Aguinaldo, savings
' fund, PTU, special period, contingency and Especial2. Every step receives the same mTRABAJADOR,
' mPERIODO and mCONCEPTOS objects, and some also receive mSALDOS, mHORAsEXTRAS or mANUALES. Steps
' run strictly in the written order, so a later step runs after every earlier step in the same
' entry point. Each entry point first checks mTRABAJADOR.CalcularNomina, and exceptions are shown
' in a message box. Four entry points then rethrow; the contingency and Especial2 entry points do
' not.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CALCULO.INCIDENCIAS
Imports LORVAVEX.ESPIRIT.CALCULO.SALARIOS
Imports LORVAVEX.ESPIRIT.CALCULO.CUOTAS

#End Region

Partial Public Class CLS_FLAMENCO_CV
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


#Region "MOTORES de CALCULO"
    ''' <summary>
    ''' Regular payroll run with a fixed order. Day counts come first, then the p_ steps, then the
    ''' totals of perceptions, exempt and taxed amounts, then the tax step, then the d_ steps and
    ''' the c_ provision steps, and last the final totals and the check and percentage steps.
    ''' Because steps are called one after another on the same collections, reordering them changes
    ''' which earlier results each step runs after.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try
            ' When CalcularNomina is False, none of the steps below run. Only
            ' c_NO_CALCULADO_INCAPACITADO is called, in the Else branch.
            If mTRABAJADOR.CalcularNomina Then

                'DIFERENCIA x DIAS
                c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The day-count c_ steps all run before p_01_SUELDO_ and every other perception
                ' step, so anything they write to mCONCEPTOS is already there when the perception
                ' steps start.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SUELDO
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N") 'N

                ' This is the only perception step in this sequence that receives all five
                ' collections (mCONCEPTOS, mANUALES, mSALDOS and mHORAsEXTRAS) besides the worker
                ' and the period.
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'CUARTOS EXTRAS
                p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'BONIFICACION ANUAL
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS PENDIENTES x PAGAR
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'COMISIONES x VENTAS y/o SUPERVISION A TIENDAS
                p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'HORAS EXTRAS
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                'DESCONTAR ANTICIPOS
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS DE TURNO DOBLE
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_24_LIDER_DE_SERVICIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_45A_COMPLEMENTO_VALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                'SUBSIDIO POR INCAPACIDAD
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' p_50_AJUSTE_SUELDOS_NETOS_ is the last individual perception step, and
                ' fnAplicaPercepciones follows it. The "N" literal passed to fnAplicaPercepciones
                ' also goes to p_01_SUELDO_, fnAplicaSaldoSyDeducciones and
                ' d_51_ISPT_ProyectaSUBSMen in this method.
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------------------------------------------------
                '2017.06.26
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                'suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SUMA DE EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '-

                'percepciones GRAVADAS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after the perception, exempt and taxed totals have been computed and before
                ' any tax step, with True and "N" as its last two arguments.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                'ISPT CALCULO
                If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                    ' The tax step is chosen in two stages. The period's Tabla_Ispt is trimmed and
                    ' compared with "99", so "99 " matches as well. On a match,
                    ' gPARAMS02.ISPTProyectaPeriodo is read instead of a parameter: 1 picks
                    ' d_51_ISPT_, 2 picks d_51_ISPT_Proyecta and 3 picks
                    ' d_51_ISPT_ProyectaSUBSMen. Any other value matches no Case, so no d_51 tax
                    ' step runs for that worker. For example, Tabla_Ispt "99" with
                    ' ISPTProyectaPeriodo 2 calls d_51_ISPT_Proyecta.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                    End Select
                Else
                    ' Any Tabla_Ispt other than "99" takes this branch and ignores
                    ' ISPTProyectaPeriodo. For example, Tabla_Ispt "01" with ISPTProyectaPeriodo 3
                    ' still calls d_51_ISPT_SegunTabla.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' Whichever tax step ran, these five d_51 follow-up steps always run after it, in
                ' this order: REGLAMENTO_86_, REGLAMENTO_79_, AJUSTE_ISPT_, AJUSTE_CREDITO_ and
                ' REGLAMENTO_86_PTU_.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'ISPT AguiDIC --Patch para ajustar el ISPT a la median  por el AGUINALDO ------12-2017
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Among the d_51 steps, only d_51E_AJUSTE_CREDITO_ receives mSALDOS.
                d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'DESCONTAR CUOTA IMSS
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------------------------------------------------
                'DESCONTAR DISPENSA DE VALES DESPENSA
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------------------------
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                ' d_55_PENSION_ALIMENTICIA_ runs after the tax step and the IMSS, despensa and
                ' savings-fund deductions. The Aguinaldo and PTU runs call it too, each time after
                ' their own tax-related step.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_SIND_EXT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' d_61_ANTICIPO_SUELDO_ is also called in the Aguinaldo and PTU runs. Here it
                ' comes after p_12_ANTICIPO_SUELDO_, which ran much earlier among the perceptions.
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '2008.06.12
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Each loan and account deduction from here through d_67_AJUSTE_SUELDO_NETO_ that
                ' receives mSALDOS gets the same collection object, in call order.
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Se deduce este concepto para no pasarlo a la Cartera del Trabjador
                d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Descuento de Herramientas 2010.07.07
                d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'Descuento de Turibonos 2011.06.22
                d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'DESCUENTO DE CURSO INGLES   20161216
                d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DESCUENTO DE CURSO FRANCES  20161216
                d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DESCUENTO DE CALZADO  20170525
                d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'AJUSTE AL SUELDO NETO
                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' d_68_DESC_VENTAS_ and d_69_OTROS_DESCUENTOS_ run after d_67_AJUSTE_SUELDO_NETO_,
                ' so they come later in the sequence than that adjustment.
                d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '2011.08.15
                d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'provision
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The c_ provision steps run after every d_ deduction and before the final totals.
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'agregado 17.02.2011
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'agregado 18.02.2011
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'agregado 22.02.2011
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'agregado 22.02.2011
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time here, after every perception, deduction
                ' and provision step. The first call came before the tax step. c_DEDU_DEDUCCIONES_
                ' runs only here, at the end.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The check, foreign-currency and percentage steps come last, after the final
                ' totals.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CALCULO DEL 2% SOBRE NOMINA
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Runs instead of the whole sequence when CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown and then rethrown to the caller. Concepts written before the
            ' failing step stay in mCONCEPTOS and later steps are skipped, so this worker's
            ' payroll can be left partly calculated.
            MessageBox.Show("CLS_FLAMENCO_CV.ProcesarCalculo : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace, after the
            ' message box has closed.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Year-end Aguinaldo run. It uses a much shorter sequence than the regular payroll run, with
    ''' no d_51 tax-selection block. Its only d_51 step is d_51x_REGLAMENTO_86_, which runs after
    ''' the perception totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The Aguinaldo day count runs before p_03_BONIFICACION_ANUAL_ and
                ' p_30_AGUINALDO_, which follow it.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'BONIFICACION DE FIN DE AÑO ANTES AGUINALDO
                p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'AGUINALDO
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SUMA DE EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'percepciones GRAVADAS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This is the only d_51 step in this run, and it runs once the perception, exempt
                ' and taxed totals have been computed.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '2018.11.26
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' As in the regular run, c_PERC_PERCEPCIONES_ is called a second time, after
                ' d_590Z_AJUSTE_ and before the deductions total.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CALCULO DEL 2% SOBRE NOMINA
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Same fallback as the regular run when CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown and then rethrown to the caller; earlier concepts stay written.
            MessageBox.Show("CLS_FLAMENCO_CV.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund run. It calls the interest step and two return steps with all collections, then
    ''' computes the totals and the check step. It has no tax or d_ steps.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro


        Try
            ' There is no Else branch here, so a worker with CalcularNomina False gets no step at
            ' all, not even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SUMA DE EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'percepciones GRAVADAS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perceptions total is recomputed right after c_PGR1_PERCEPCION_GRAVADA_, with
                ' no step in between apart from that taxed total.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' Unlike the first two entry points, the message text here has no class-name prefix.
            ' The exception is still rethrown.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. It has a different totals order from the other runs: c_PGR1_PERCEPCION_GRAVADA_
    ''' runs before c_PERC_PERCEPCIONES_ and c_EXEN_EXENTOS_NOMINA_. c_PERC_PERCEPCIONES_ is called
    ''' only once, and c_DEDU_DEDUCCIONES_ comes after the deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The PTU day count runs first, ahead of p_03_BONIFICACION_ANUAL_ and the three
                ' p_31 steps.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'ES PARA SUMAR EN EL IMPUESTO
                p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PTU
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PTU Garantizada
                p_31B_GARANTIA_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PTU Compensacion
                p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'percepciones GRAVADAS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SUMA DE EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_51x_REGLAMENTO_86_PTU_ is the only tax-related step in this run. It runs after
                ' all three totals.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CFDI 3.3
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULO DEL 2% SOBRE NOMINA
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Same fallback as the regular and Aguinaldo runs when CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run. Its order differs from the others: d_51x_REGLAMENTO_86_PTU_ and
    ''' d_51_ISPT_ESPECIAL_ both run before the perception, exempt and taxed totals, not after them.
    ''' It has no Else branch, so nothing runs when CalcularNomina is False.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina Then
                p_28I_Concepto28I_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PTU
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_51_ISPT_ESPECIAL_ is called before c_PERC_PERCEPCIONES_,
                ' c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ in this run.
                d_51_ISPT_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                'suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'SUMA DE EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'percepciones GRAVADAS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DEDU_DEDUCCIONES_ and the check step close the run. Unlike the regular,
                ' Aguinaldo and PTU runs, no percentage step follows.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Both branches of the CalcularNomina check are empty, so this entry point leaves mCONCEPTOS
    ''' untouched whatever the worker's flag is.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina Then
            Else
            End If
        Catch ex As Exception
            ' This Catch shows the message but has no Throw, so the caller sees the call return
            ' normally.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as ProcesarCalculoContingencia: empty branches, and a Catch that shows a message
    ''' box without rethrowing.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2


        Try
            If mTRABAJADOR.CalcularNomina Then
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


#End Region


End Class
