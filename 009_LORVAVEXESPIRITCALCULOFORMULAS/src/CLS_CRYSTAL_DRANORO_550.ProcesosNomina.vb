' Runs one worker's payroll for a period, and separately the year-end bonus (aguinaldo), by
' calling this partial class's concept routines in a fixed order against a shared concepts
' collection keyed by codes such as "PERC", "DNOM" or "30". Day counts come first, then
' percepciones and their totals, exempt and taxed parts, then deductions and provisions, and
' finally the totals and net. The first letter of the global operation mode selects the salaried
' ("A") steps, the assimilated-to-salary ("C") steps, or neither. Weekly periods of type "6" swap
' the seventh-day items for proportional vacation and bonus items. Workers whose CalcularNomina
' flag is false only get c_NO_CALCULADO_INCAPACITADO.
#Region " Imports "

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

#End Region

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region "ProcesarCalculoNomina Overrides"
    ''' <summary>
    ''' Every routine reads from and writes to the same mCONCEPTOS, so the call order matters. The
    ''' day counts feed the percepciones, and the deduction gate further down reads the PERC, DNOM,
    ''' DVIG, DPEND and DVAC totals that earlier calls leave there. Keep any new concept in the
    ''' group whose inputs it needs.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception stops the remaining steps, is shown in a message box and is rethrown.
        ' The caller gets the exception, and concepts computed before the failing step
        ' keep their values.
        Try

            ' When the worker is flagged not to be calculated, every concept call is skipped and
            ' only the not-calculated routine runs in the Else branch.
            If mTRABAJADOR.CalcularNomina Then

                'CONCEPTOS QUE CONFORMAN EL CALCULO DE LA NOMINA DEL PERIODO (mes,quincenal,semanal etc.)
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'NOTA: Los Dias Faltas deben Calcularse Antes de Los Dias de Nomina
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'NOTA: Los Dias Faltas deben Calcularse Antes de Los Dias de Nomina
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'NOTA: Los Dias Faltas deben Calcularse Antes Que las incapacidades
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'NOTA: Los Dias Faltas deben Calcularse Antes Que las incapacidades

                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'NOTA: Los Dias Faltas deben Calcularse Antes Que las incapacidades
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'NOTA: Los Dias Faltas deben Calcularse Antes Que las incapacidades

                ' The remaining absence counts run after the incapacity counts and before the rest
                ' and vacation day counts.
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Days worked comes after every absence, rest and vacation count, and days of
                ' payroll comes right after it.
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Both sides of VB's And are always evaluated, so a Nothing Categoria throws here
                ' and ends in the Catch. Example: Categoria " SEMANAL " with TipoNomina 1 runs the
                ' seventh-day count, while TipoNomina 6 or Categoria "QUINCENAL" skips it.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Mid takes the first character of the mode. "A" and "C" are tested by separate
                ' Ifs, so a mode starting with any other letter, or an empty mode, skips both and
                ' goes straight to the final totals. The day counts above still run in every mode.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then 'ASALARIADOS

                    'PERCEPCIONES
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' Honorarios is called here for salaried mode and again in the "C" branch, so
                    ' it must give a correct result in either mode.
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The test matches the seventh-day count above, so seventh-day pay is only
                    ' computed for periods where the seventh-day days were counted.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' The absence-related percepciones run after sueldo and read the day counts
                    ' produced in the first block. Each absence count above has a matching call
                    ' here.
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
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The overtime routines on this line and on p_10C receive only the overtime
                    ' collection, not the balances or the annual concepts.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This is the complement of the seventh-day test. A weekly type "6" period
                    ' computes proportional vacation and the aguinaldo within the regular payroll.
                    ' For example, SEMANAL with TipoNomina 6 runs these two calls and skips
                    ' p_02_SeptimoDia.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If
                    ' Regular vacation and vacation premium run for every period category, after
                    ' the type "6" proportional items.
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The savings-fund percepción is computed here, and its matching deduction,
                    ' d_54_FONDO_AHORRO_, runs later inside the deduction gate.
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'APLICA CONCEPTOS QUE AFECTEN MANUALMENTE LAS PERCEPCIONES
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    'CALCULA PERCEPCIONES DEL TRABJADOR
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Exempt and taxed amounts are computed after manual percepciones are applied
                    ' and PERC is totalled, so the tax routines below see the final taxable base.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This grocery-voucher deduction runs before the gate. The gate that follows
                    ' then runs deductions only when PERC is nonzero and at least one of DNOM,
                    ' DVIG, DPEND or DVAC is nonzero. Example: PERC 0 skips them all, while PERC
                    ' 1500 with only DVAC 3 nonzero runs them.
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'BUSCA LAS DEDUCCIONES SOLO SI HAY PERCEPCIONES
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        'APLICA SALDOS Y DEDUCCIONES
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        'ISPT
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' Table code "99" picks the tax routine from the global projection
                            ' setting. A setting other than 1, 2 or 3 matches no Case, so no main
                            ' ISPT is computed.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 ' "NORMAL ISPT SIN SUBSIDIO AL EMPLEO"
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 ' "PROYECTAR CON ISPT NOMINA"
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 ' "PROYECTAR MAS SUBSIDIO AL EMPLEO"
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            ' Any other table code computes ISPT directly from the period's own
                            ' table.
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The ISR adjustment, indemnity and subsidy routines run after the main
                        ' tax, so they can work from the amount it produced.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The credit adjustment, annual ISPT adjustment and subsidy complement
                        ' follow the ISR items and come before social-security contributions.
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The IMSS employee contributions, severance/old-age and IMSS refund run
                        ' together after all tax items.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The savings-fund deduction receives both the balances and the annual
                        ' concepts, alongside the matching percepción computed earlier.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' The provisions sit outside the deduction gate, so in salaried mode they are
                    ' computed even when no deductions were applied.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'Provision de IMSS SJP
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Provision de INFONAVIT
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'Provision de Vacaciones
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' The assimilated path computes honorarios, then VAT caused, VAT withheld and ISR
                ' on honorarios. It does not compute the PERC, exempt or taxed totals before these
                ' calls.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then 'ASIMILADOS A SALARIO
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                'CALCULA TOTAL DE PERCEPCIONES, DEDUCCIONES Y NETO
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is recomputed first, for both modes, and then deductions and the net are
                ' totalled. This way the net reflects every deduction applied above.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The regular payroll uses the second electronic-payroll net routine, while the
                ' bonus calculation below uses c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else
                ' This branch runs for workers whose CalcularNomina is false, and it replaces the
                ' whole calculation.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its original stack trace
            ' after the message is shown.
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculo : " & ex.Message)
            Throw
        End Try

    End Sub
#End Region

#Region "ProcesarCalculoAguinaldo Overrides"
    ''' <summary>
    ''' Computes the aguinaldo as its own run: bonus days, the bonus amount, and an adjustment. It
    ''' then totals percepciones and exempt and taxed amounts, picks a tax routine from the bonus
    ''' concept's Reglamento, applies a few deductions and totals the net. Unlike the regular
    ''' payroll, there is no operation-mode check and no gate on percepciones before the deductions.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' Errors here are handled the same way as in the regular payroll. A failure is shown, then
        ' rethrown, and concepts already computed keep their values.
        Try

            If mTRABAJADOR.CalcularNomina Then

                'CONCEPTOS QUE CONFORMAN EL CALCULO DEL AGUINALDO
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The bonus amount is computed after the bonus day count it depends on, and it
                ' also receives the annual concepts.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' The percepción adjustment runs before totalling, so it is included in PERC and
                ' in the exempt and taxed split.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULA PERCEPCIONES DEL TRABJADOR
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Exempt and taxed amounts are computed from the freshly totalled percepciones
                ' before any tax is computed.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Tax is chosen by concept "30"'s Reglamento, not by the period's table. A value
                ' of 80 uses the projection setting, 86 uses the article-86 routine, and any other
                ' value computes no tax. With 80 and a projection setting outside 1 to 3, no tax
                ' is computed either.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 ' "NORMAL ISPT SIN SUBSIDIO AL EMPLEO"
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 ' "PROYECTAR CON ISPT NOMINA"
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 ' "PROYECTAR MAS SUBSIDIO AL EMPLEO"
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only alimony, savings-loan, payroll-advance and adjustment deductions apply in
                ' the bonus run, and they run even when percepciones total zero.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The deduction adjustment runs last among the deductions, so the totals below
                ' include it.
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Percepciones are totalled again before deductions and net, so that any change
                ' made after the first total is counted.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the two-percent item runs after the net is computed. In the regular payroll
                ' it runs before the final totals, and only in salaried mode.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

End Class
