' Implements the I_FORMULARIO entry points for CLS_BAHIA, each running a fixed sequence of
' calculation steps for one worker and one period. Every step is handed the same worker, period
' and concept collection, and many also get the balances, overtime and annual collections, so the
' call order decides what each step finds already set. The regular payroll run goes through day
' counts, earnings, gross and exempt/taxed totals, tax, other deductions, provisions, and then
' totals, net pay and rounding. The aguinaldo, savings fund, PTU and special-period runs reuse
' subsets of the same steps and end with the same totaling calls. Workers whose CalcularNomina is
' False are either passed to c_NO_CALCULADO_INCAPACITADO or skipped, depending on the entry point.
Imports LORVAVEX.ESPIRIT.MOD_NOMINA

Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

#Region "PROCESAR CALCULO EMPLEADOS"
    ''' <summary>
    ''' Full regular payroll for one worker. Each of the six arguments is passed straight through to
    ''' the step methods and nothing is returned. Results exist only as whatever the steps leave in
    ''' the collections. Steps run strictly in the order written, and a step placed before the one
    ''' that fills a value it reads will see that value unset.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' A worker flagged as not calculated gets only the c_NO_CALCULADO_INCAPACITADO step,
            ' and none of the steps below run for it. ProcesarCalculoAguinaldo and
            ' ProcesarCalculoPTU open with the same guard. The savings fund and special-period
            ' entry points instead skip silently.
            If Not mTRABAJADOR.CalcularNomina Then
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Exit Sub
            End If

            '==============================================================================================
            '================   C  A  L  C  U  L  O    D  E    D  I  A  S    =============================
            '==============================================================================================
            Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          ' 3A
            ' The day-count steps take only the worker, period and concept collection. Anything
            ' they produce can only reach later steps through mCONCEPTOS. They all finish before
            ' the first earning step is called.
            Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)                            ' 3A1
            '================================================================================================
            Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)                              ' 3B
            Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       ' 3C
            Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)                               ' 3F
            '================================================================================================
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)                            ' 3G
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                            ' 3K
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' 3L
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' 3M
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                ' 3N
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                            ' 3O
            '================================================================================================
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' 3X
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ' 3Z
            '================================================================================================
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                 ' 7J1
            ' Worked days and payroll days are counted after every absence, leave, disability and
            ' rest-day step above. Moving either of these two calls earlier would place it ahead
            ' of those counts.
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   ' 7J
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                     ' 7K
            '==============================================================================================

            ' SOLO PARA BAHIA CON TIPO DE NOMINA 1 ( SEMANAL )
            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" Then
                ' The match is made on the trimmed ClaveTipoNomina, so " 1" also qualifies, while
                ' "01" or any other value skips this step. The p_02_SeptimoDia earning below is
                ' still called for every payroll type.
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            '==============================================================================================
            '==============================================================================================
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")                         ' 01
            ' p_01_Sueldo is the only earning step here that takes the extra "N" argument, and
            ' fnAplicaPercepciones and fnAplicaSaldoSyDeducciones get the same value further down.
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          ' 02

            ' BUG 21505
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       ' 02A

            ' The disability, leave, retardo and suspension earnings each receive all six
            ' collections. They come after the matching day-count steps at the top of the method.
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                              ' 02B
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                        ' 02C
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                  ' 02D
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                  ' 02E
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       ' 02F

            ' BUG 21505
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 ' 02G

            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                           ' 02H
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                       ' 02I
            Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                 ' 02P

            '==============================================================================================
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                    ' 03
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                            ' 04
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                           ' 05
            Call p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                                         ' 06
            Call p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                           ' 07
            Call p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                           ' 08

            ' Overtime receives the mHORAsEXTRAS collection but no balances or annual concepts,
            ' and the double-hours step right after it receives all six.
            Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)                                               ' 10
            Call p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                 ' 9/15/2015

            ' From here through the retirement gratification, most earning steps take only the
            ' worker, period and concepts. The vacation premium and aguinaldo also take mANUALES.
            Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        ' 11
            Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        ' 12
            Call p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                            ' 15

            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                           ' 17

            Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                         ' 23X
            Call p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                               ' 23H
            Call p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                ' 23HH

            Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        ' 18
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                             ' 20

            ' The vacation premium is one of the few three-letter steps that also gets the annual
            ' concepts collection.
            Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                   ' 21
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                   ' 22
            Call p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                         ' 8
            Call p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                             ' 24
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                              ' 25
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                            ' 23
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     ' 27
            ' The aguinaldo step also runs in the regular payroll, not only in
            ' ProcesarCalculoAguinaldo. It receives mANUALES in both places.
            Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                               ' 31
            '----------------------------------------------------------------------------------------------
            ' BNOMINAS - 20110209
            Call p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                         ' 53B

            '----------------------------------------------------------------------------------------------
            '==============================================================================================
            '==============================================================================================
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Attendance and punctuality premiums, and the savings fund earning, are called after
            ' every other earning except vales, the incapacity subsidy and the net-salary
            ' adjustments. They are still ahead of the first gross total.
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        ' BUG 32397

            ' The net-salary adjustment and the INFONAVIT reimbursement are the last earnings
            ' computed before fnAplicaPercepciones applies the earnings and the first gross total
            ' is taken.
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      ' 53
            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)               ' REMBOLSO INFONAVIT     2018-08-29

            '==============================================================================================
            ' APLICAR PERCEPCIONES ANTES SYDEDUCCIONES PARA QUE ENTRE A SALDO2 ANTES DE LLAMAR AL SUBSIDIO
            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

            ' This first gross total runs after fnAplicaPercepciones. The exempt and taxed splits
            ' and the tax step therefore work from the applied earnings. The same method runs
            ' again after all deductions and provisions to produce the final total.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            ' suma 101 bruto

            ' The exempt total is computed before the taxed total, and both run after the gross
            ' sum and before the tax step.
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                      ' 101EX
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                  ' 101GR
            '==============================================================================================


            ' APLICAR SALDO Y SY
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

            ' fnAplicaSaldoSyDeducciones has just run with True. Tax then takes one of two paths:
            ' a trimmed table code of "99" picks a projection method from
            ' gPARAMS02.ISPTProyectaPeriodo, and any other table code uses d_51_ISPT_SegunTabla.
            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        ' Setting 1 calls d_51_ISPT_. Settings 2 and 3 call the Proyecta and
                        ' ProyectaSUBSMen variants, and all three receive mANUALES.
                        Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                ' PROYECTA 3 PDOS, INCLUYE 1 SUBSIDIO, HISTORICO 3
                    Case 2
                        Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' With table "99" and any setting other than 1, 2 or 3, no tax step runs at
                    ' all. The later tax-related steps still run.
                    Case Else
                End Select
            Else
                ' The table-based tax step does not receive the annual concepts. It takes only the
                ' worker, period and concepts.
                Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '----------------------------------------------------------------------------------------------
            ' BNOMINAS - 20110209
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     ' 52B
            '----------------------------------------------------------------------------------------------

            Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)                                              ' 52AI
            ' The credit adjustment, annual tax adjustment and employment subsidy complement all
            ' follow the tax step that matches the table code. The credit adjustment also reads
            ' mSALDOS.
            Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                      ' 52AJ
            Call d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)           ' 52AK _20160120
            ' MANDAMOS A IMSS CON SALDO DE CREDITO INFONAVIT / 17062013

            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                 ' 52

            ' Vales, savings fund and alimony deductions follow the IMSS deduction. The savings
            ' fund deduction is the only one of the three that also gets mSALDOS and mANUALES.
            Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                        ' 53
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                                       ' 54
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                   ' 55

            ' The INFONAVIT credit is deducted after IMSS, and its complement right after it. Both
            ' receive every collection.
            Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                                     '03/04/2017 - BUG 47117
            Call d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                              ' NUEVO

            '----------------------------------------------------------------------------------------------
            ' BNOMINAS - 20110209
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                            ' 58
            ' Of the three union fee steps, only the enrollment fee gets mANUALES.
            Call d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                                               ' 58A
            Call d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     ' 58B
            '----------------------------------------------------------------------------------------------

            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' 59
            ' The cafeteria and life insurance deductions take only the worker, period and
            ' concepts.
            Call d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 14/05/2018 - parte de BUG 54024
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 17/07/2019 - DED 104138 - Descuentos de pago en Tintoreria Tecnica
            Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The dry-cleaning discount is the only one of the other-deduction steps that reads
            ' mSALDOS. The housing insurance step that follows gets mANUALES.
            Call d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            ' Consumption notes are deducted next to last, just before the overdraft step.
            Call d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                         ' 69

            ' The overdraft step is the last deduction called. Every other deduction concept has
            ' already been written when it runs.
            Call d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                ' 99
            '==============================================================================================
            '==============================================================================================
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      '56
            ' Employer provisions (IMSS, INFONAVIT, aguinaldo, vacations, SAR, vacation premium)
            ' are computed only after all deductions. They take just the worker, period and
            ' concepts.
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 '56I
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  '56A
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 '56B
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         '56D
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '56F
            '==============================================================================================
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         ' 102
            ' Deductions are totaled right after the gross sum is repeated, so both totals reflect
            ' every step above.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          ' 15C1
            '==============================================================================================

            Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          ' AQUI SE REEMPLAZA CHEQ = TOTAL NO REDONEADO
            ' Net pay is written by c_CHEQ_NOMINA_ELECTRONICA2_ first, and the rounding step then
            ' works from that net. Swapping the two calls would round a value that has not been
            ' written yet.
            Call d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                          ' CHEQ

            ' The two-percent step is the last call of the regular payroll, running after net and
            ' rounding.
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                               ' 2PORCIENTO

        Catch ex As Exception
            ' Errors are shown in a message box and then rethrown to the caller. Any
            ' concepts set before the failing step stay as they were. Every step after the
            ' failure is skipped, including net pay and rounding.
            MessageBox.Show("CLS_BAHIA.ProcesarCalculo : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace intact.
            Throw
        End Try
    End Sub
#End Region

#Region "CALCULOS ADICIONALES"
    ''' <summary>
    ''' Runs only the aguinaldo-related subset: other earnings and aguinaldo, totals, tax, annual
    ''' adjustment, alimony, net and the two-percent step. Saldos and deductions are not applied
    ''' first, as they are in the regular run.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            ' Same not-calculated guard as the regular payroll: such a worker gets only
            ' c_NO_CALCULADO_INCAPACITADO.
            If Not mTRABAJADOR.CalcularNomina Then
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Exit Sub
            End If

            ' Other earnings are computed before aguinaldo here, in the same order as in the
            ' regular payroll.
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                           ' 27
            Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            ' Gross, exempt and taxed totals come right after the two earnings. No
            ' fnAplicaPercepciones call precedes them in this run.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            ' suma 101 bruto

            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                      ' 101EX
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                  ' 101GR

            ' Tax is chosen exactly as in the regular payroll: "99" with setting 1, 2 or 3 picks a
            ' projection variant, and any other table uses d_51_ISPT_SegunTabla.
            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case Else
                End Select
            Else
                Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '----------------------------------------------------------------------------------------------
            ' BNOMINAS - 20110209
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     ' 52B
            '----------------------------------------------------------------------------------------------

            Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)                          ' 52AJ

            ' Alimony is the only non-tax deduction calculated in the aguinaldo run, and it runs
            ' after the annual adjustment.
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                       ' 55

            ' Totals are taken again so they include tax and alimony before net is written.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                   ' 102
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' 15C1
            ' This run uses c_CHEQ_NOMINA_ELECTRONICA_ rather than the "2" variant and has no
            ' rounding step.
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                ' 101

            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                  ' 2PORCIENTO

        Catch ex As Exception
            ' Unlike the regular payroll, the exception is only shown in a message box and not
            ' rethrown, so the caller continues with whatever concepts were already set.
            MessageBox.Show("CLS_BAHIA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "CALCULOS ADICIONALES"

    ''' <summary>
    ''' Savings fund settlement: interest, worker and company fund returns and the combined
    ''' liquidation, then totals and net. No tax or deduction step runs here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' A not-calculated worker is skipped with no step at all, not even
            ' c_NO_CALCULADO_INCAPACITADO.
            If Not mTRABAJADOR.CalcularNomina Then
                ' P1 ya calcula los días y causas por lo tanto aquí simplemente se omite
            Else
                ' Interest comes first, followed by the worker return, the company return and the
                ' combined liquidation step, in that order.
                Call p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               ' 26         -----> Interes FA

                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)        ' Fondo de Ahorro Trabjador y Empresa BNOMINAS
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                           ' BUG 28685

                ' Gross is summed before and again after the exempt/taxed split, and the second
                ' sum is the one in place when deductions and net are computed.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                  ' 101
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        ' 101EX
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    ' 101GR
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          ' suma 101 bruto
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           ' 15C1
                ' Net uses c_CHEQ_NOMINA_ELECTRONICA_ with no rounding step after it.
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      ' NETO  CHEQ
            End If
        Catch ex As Exception
            ' The error is reported and not rethrown, so the caller carries on.
            MessageBox.Show("CLS_BAHIA.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "CALCULOS ADICIONALES"
    ''' <summary>
    ''' Profit sharing: gratifications, PTU payment and its compensation, exempt amount, its own
    ''' regulation-86 step, then totals, net and the two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' A not-calculated worker is handled as in the regular payroll:
            ' c_NO_CALCULADO_INCAPACITADO, then exit.
            If Not mTRABAJADOR.CalcularNomina Then
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Exit Sub
            End If

            Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                 ' 12   PREMIOS POR PUNTUALIDAD Y ASISTENCIA   04-AABB-2009
            Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                                        ' BUG 25258
            Call p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                               ' BUG 25358

            ' Only the exempt total is computed here, not the taxed total.
            ' d_51x_REGLAMENTO_86_PTU_ follows it directly, with no ISPT table step in this run.
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                              ' 101EX
            Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    ' BUG 26743

            ' Gross and deductions are summed after the PTU tax step, then net is written with
            ' c_CHEQ_NOMINA_ELECTRONICA_.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        ' 102
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         ' 15C1
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    ' 101

            ' As in the other runs that include it, the two-percent step comes after net.
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          ' 2PORCIENTO

        Catch ex As Exception
            ' The error is reported and not rethrown.
            MessageBox.Show("CLS_BAHIA.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "CALCULOS ADICIONALES"

    ''' <summary>
    ''' Calls no earning or deduction step. It only re-totals whatever concepts are already present:
    ''' gross, exempt, taxed, deductions and net.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' A not-calculated worker is skipped without any step.
            If Not mTRABAJADOR.CalcularNomina Then
                ' P1 ya calcula los días y causas por lo tanto aquí simplemente se omite
            Else
                ' Gross is summed once, before the exempt and taxed splits, and is not repeated
                ' afterwards as it is in the savings fund run.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            ' suma 101 bruto
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    ' Exentos 101EX
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    ' 101GR
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            ' suma 101 deducciones 15C1
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        ' neto  101
            End If
        Catch ex As Exception
            ' The message has no class prefix, and the error is not rethrown.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "CALCULOS ADICIONALES"

    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If Not mTRABAJADOR.CalcularNomina Then
                ' P1 ya calcula los días y causas por lo tanto aquí simplemente se omite
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "CALCULOS ADICIONALES"
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If Not mTRABAJADOR.CalcularNomina Then
                ' P1 ya calcula los días y causas por lo tanto aquí simplemente se omite
            Else

            End If
        Catch ex As Exception
            ' As in the other secondary entry points, an exception is reported in a message box
            ' and not rethrown.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region
End Class
