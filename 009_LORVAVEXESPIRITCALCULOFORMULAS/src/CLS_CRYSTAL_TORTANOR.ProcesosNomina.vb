Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Servicio_de_Base_de_Datos
Imports LORVAVEX.ESPIRIT.MOD_UTILERIAS

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

#Region "METODOS OBLIGATORIOS"
    ''' <summary>
    ''' Regular payroll. Day counts come first, ending with DVIG and DNOM. In mode A these are
    ''' followed by payments, totals, tax, deductions and provisions. The call order is the
    ''' calculation order, so moving a step ahead of one whose concept it reads changes the result.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            If mTRABAJADOR.CalcularNomina = True Then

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

                'cuando la categoria es diferente a semanal
                'el departamento de nominas necesita capturar los dias sin goce 
                'con la captura de este concepto 
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DVIG and DNOM are computed after all the absence, leave, rest and vacation day
                ' counts above. Both are among the four day totals tested before tax and
                ' deductions.
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*****************************************************
                'CALCULO DE DIAS TRABAJADOS
                '*****************************************************
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CASO ESPECIALIZADO DE TIEMPO SEMANAL
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    ' Seventh-day days are counted only when the trimmed category equals SEMANAL.
                    ' The same test gates payments 02 and 20C below.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'OPERA EN EL MODO A
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' Only the first character of Modo_Operacion is checked. In any other mode no
                    ' payment, tax, deduction or provision step runs, and the worker gets only the
                    ' PERC, DEDU and CHEQ totals at the end.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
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

                    ' Commission, extra room, pending day and Infonavit refund payments come after
                    ' all absence deductions and before overtime, which uses the overtime
                    ' collection alone.
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' Vacation premium runs after vacation pay 20, and after 20C for weekly
                    ' workers. It receives the annual concepts collection.
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This step runs after every individual payment step above and ahead of the
                    ' totals that follow.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' These three totals are taken once every payment step, including
                    ' fnAplicaPercepciones, has run. PERC feeds the check below, and PGR1 is in
                    ' place before any tax routine. A new payment step placed after this point is
                    ' left out of both.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' And and Or do not short-circuit in Visual Basic, so all five concepts are
                    ' looked up on every run. Tax and every deduction below are skipped when PERC
                    ' is zero, or when DNOM, DVIG, DPEND and DVAC are all zero. The provisions
                    ' after End If still run.
                    If (mCONCEPTOS("PERC").Total <> 0) And
                       (mCONCEPTOS("DNOM").Total <> 0 Or
                        mCONCEPTOS("DVIG").Total <> 0 Or
                        mCONCEPTOS("DPEND").Total <> 0 Or
                        mCONCEPTOS("DVAC").Total <> 0) Then

                        ' Balances and deductions are applied before income tax and inside the
                        ' same check, so a worker who fails the check gets neither.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        If mPERIODO.Tabla_Ispt.Trim = "99" Then  'la 99 indica ms, puedes ser 720 dias

                            ' This Select Case has no Case Else. An ISPTProyectaPeriodo other than
                            ' 1, 2 or 3 leaves table 99 periods with no income tax step at all.
                            ' Any other table always goes to d_51_ISPT_SegunTabla.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 'CUANDO LA VARIABLE DE CALCULO PROYECTADO PARA TODO EL AÑO
                                    'Se activa para todas las empresas del grupo
                                    'LA FUNCION TOMA EL SUELDO GRAVABLE Y LO PROECTA ENTRE 365 O 366 DIAS

                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                Case 2 'CUANDO LA VARIABLE SE USA PARA PERMITIR QUE EN LAS PEQUEÑAS EMPRESAS NO SE APLIQUE SUBSIDIO cuando NO SEA MENSUAL
                                    'Se activa para usuarios dec ciertos grupos de empresas
                                    'ESTA FUNCION SE USA PARA OBTENER EL CALCULO DE ISR Y SUBSIDIO 
                                    'NO PROYECTADO PARA EL AÑO, SIN EMBARGO, LA FUNCION VALIDA QUE CUANDO SEAN NOMINA CON DIAS
                                    'DIFERENTES DE 14 Y 30 NO APLIQUE SUBSIDIO
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                Case 3 'CUANDO LA VARIABLE DE CALCULO PROYECTADO ACTIVADO CON seguro en subsidio
                                    'Se activa para usuarios dec ciertos grupos de empresas que ya operan con seguro, conceptos "2B" "2C"
                                    'con esta funcion protegemos al subsidio aplicado a los empleados cuando se crean faltas 
                                    'EJEMPLO: EL EMPLEADO TRABAJO 30 DIAS / APLICANDOLE FALTAS 10 DIAS / RESULTA QUE EN EL PROGRAMA SALEN 20 DIAS
                                    'Y LE APLICAN ISR Y LE QUITAN EL SUBSIDIO 
                                    '### ........ LA FUNCION VALIDA QUE EL CALCULO SOLO SE DE A 20 DIAS
                                    'PERO EL SUBSIDIO / SE LE PROTEGE PORQUE EL SE QUEDO 30 DIAS EN EL PERIODO
                                    'ESTA VARIBBLE SOLO ES POSIBLE USARLA CUANDO LA EMPRESA TIENE EL BENEFICIO DE 
                                    'PAGAR SEGUROS Y NO AFECTA EN SU CUOTA OBRERA
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select

                        Else

                            'ESTA FUNCION USA LA TABLA PARA EL CALCULO DEL SUBSIDIO CUANDO ES CIERTO GRUPO ESPECIAL
                            'LA FUNCION ANTERIOR (TIPO OTROS "99") TOMABA LA TOTALIDAD DEL SUELDO PARA LA TABLA Y NO 
                            ' EL SUELDO MINIMO CUANDO APLICABA, ELLO TRAIA LA PERDIDA DEL SUBSIDIO EN EMPRESAS CON HEROL DE PORTERO

                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' The indemnity tax, the two annual adjustment routines and the article 86
                        ' routine run after the main tax step, whichever branch chose that step.
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'CASO ESPECIALIZADO DEL AJUSTE ANUAL RESUELTO ESTE MISMO AÑO----
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '*********************************************************************
                        'NUEVOS CASOS ESPECIALES DE TABLAS FIJAS
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '*********************
                        'CALCULA IMSS LABORAL
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The savings fund deduction is the only deduction here given the balance
                        ' collection besides the annual concepts.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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

                    End If 'Fin del proceso si exite percepcion dentro de los dias de calculo

                    'NOTA : ESTO SE HACE AQUI PORQUE ASI SE COMPORTA EL CONCEPTO "15"
                    '15 NO SE GUARDA EL PERIODO DE AGUINALDO
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Like the IMSS provision above, these provisions and c_DOS_POR_CIENTO_SN_ sit
                    ' outside the PERC/days check. They run for every mode A worker, including one
                    ' with no pay in the period.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '********************************************************************
                    'ESTE CONCEPTO ES AHORA OBLIGATORIO POR MOTIVO DE LA NUEVA LEY DE 
                    'NES EL 9 DE DICIEMBRE DE 2012
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If 'MODO DE OPERACION A / 

                '*******************Resultados parciales *******************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is computed again just above. In modes other than A that is its only
                ' computation, and in mode A it is redone after all deductions.
                ' c_CHEQ_NOMINA_ELECTRONICA2_ runs last, once both PERC and DEDU are in place.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CONCEPTO CHEQ SON AQUELLOS TRABAJADORES CONPROYECCIoN DE IMSS EN SALARIO VARIABLE Y CON 
                'SALARIO DE LIQUIDO MENOR AL DIARIO IMSS
                '************************************************************************

            Else 'mTRABAJADOR.CalcularNomina=False
                ' A worker with CalcularNomina off still gets c_NO_CALCULADO_INCAPACITADO in the
                ' regular, year-end bonus and PTU runs. The savings fund and special period runs
                ' do nothing at all for that worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If 'fin del trabajador para no calcular 

        Catch ex As Exception
            ' The exception is shown and then rethrown. The remaining steps for this worker are
            ' skipped, and the caller is told of the failure. A dialog appears for every worker
            ' that fails, and the same holds for each run below.
            MessageBox.Show("CLS_CRYSTAL_TORTANOR.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. The order is: bonus days, bonus payment 30 and its adjustment 890Z,
    ''' totals, tax chosen by concept 30, alimony, savings box loan, adjustment 590Z, then final
    ''' totals. c_PERC runs twice, before tax and again before DEDU.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJADOR.CalcularNomina = True Then


                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************Resultados parciales *******************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Tax here depends only on the Reglamento of concept 30. A value of 80 picks the
                ' method by ISPTProyectaPeriodo without looking at Tabla_Ispt, unlike the regular
                ' and special runs. A value of 86 uses d_51x_REGLAMENTO_86_. Any other value, or
                ' an ISPTProyectaPeriodo outside 1 to 3, leaves the year-end bonus with no tax
                ' step.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 'CUNADO LA VARIABLE DE CALCULO PROYECTADO PARA TODO EL AÑO
                            'Se activa para todas las empresas del grupo
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 'CUNADO LA VARIABLE SE USA PARA PERMITIR QUE EN LAS PEQUEÑAS EMPRESAS NO SE APLIQUE SUBSIDIO cuando NO SEA MENSUAL
                            'Se activa para usuarios dec ciertos grupos de empresas
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 'CUNADO LA VARIABLE DE CALCULO PROYECTADO ACTIVADO CON seguro en subsidio
                            'Se activa para usuarios dec ciertos grupos de empresas que ya operan con seguro, conceptos "2B" "2C"
                            'con esta funcion protegemos al subsidio aplicado a los empleados cuando se crean faltas 
                            'EJEMPLO: EL EMPLEADO TRABAJO 30 DIAS / APLICANDOLE FALTAS 10 DIAS / RESULTA QUE EN EL PROGRAMA SALEN 20 DIAS
                            'Y LE APLICAN ISR Y LE QUITAN EL SUBSIDIO 
                            '### ........ LA FUNCION VALIDA QUE EL CALCULO SOLO SE DE A 20 DIAS
                            'PERO EL SUBSIDIO / SE LE PROTEGE PORQUE EL SE QUEDO 30 DIAS EN EL PERIODO
                            'ESTA VARIBBLE SOLO ES POSIBLE USARLA CUANDO LA EMPRESA TIENE EL BENEFICIO DE 
                            'PAGAR SEGUROS Y NO AFECTA EN SU CUOTA OBRERA
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Alimony is deducted after the tax step, as in the regular, PTU and special runs.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The 590Z adjustment comes after the other bonus deductions and before DEDU is
                ' totalled.
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************Resultados parciales *******************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CONCEPTO CHEQ SON AQUELLOS TRABAJADORES CONPROYECCIoN DE IMSS EN SALARIO VARIABLE Y CON 
                'SALARIO DE LIQUIDO MENOR AL DIARIO IMSS
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOTA : ESTAS LINEAS SON LAS QUE TRUENAN SI NO ESTAN GENERADOS LOS CONCEPTOS 19 y 26
                '************************************************************************

                'NOTA : ESTO NO SE GUARDA EN NOMINAS
                '********************************************************************
                'ESTE CONCEPTO ES AHORA OBLIGATORIO POR MOTIVO DE LA NUEVA LEY DE 
                'NES EL 9 DE DICIEMBRE DE 2012
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                'no se calcula
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings fund return. Only the worker and company returns (44 and 44A) and the totals run.
    ''' There is no tax or deduction step and no c_DOS_POR_CIENTO_SN_, and a worker with
    ''' CalcularNomina off is left untouched.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' The worker return (44) is computed before the company return (44A), and both
                ' come before the totals.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************Resultados parciales *******************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CONCEPTO CHEQ SON AQUELLOS TRABAJADORES CONPROYECCIoN DE IMSS EN SALARIO VARIABLE Y CON 
                'SALARIO DE LIQUIDO MENOR AL DIARIO IMSS
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_TORTANOR.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        'NOTA 
        'NO FUNCIONA BIEN EL CALCULO PTU POR MOTIVO DE QUE SEGUN ARTICULO 8 DEL REGLAMENTO DE RENTAS 
        'DICE QUE GLOBALMENTE EL PTU HASTA 15 DIAS DE SALARIO MINIMO ES EXENTO
        'EL SISTEMA ANTERIOR NO TOMA ESTA CONSIDERACION GLOBAL SINO INDIVIDUAL
        'POR LO TANTO SE HIZO EL CAMBIO POR OTRO SISTEMA


        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' PTU days are counted before payment 31, which follows them. This run uses no
                ' Tabla_Ispt or ISPTProyectaPeriodo setting.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************Resultados parciales *******************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PTU always goes through the article 86 routine. It has no Reglamento or
                ' ISPTProyectaPeriodo check, and no c_PGR1 step before it, unlike the other runs.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CONCEPTO CHEQ SON AQUELLOS TRABAJADORES CONPROYECCIoN DE IMSS EN SALARIO VARIABLE Y CON 
                'SALARIO DE LIQUIDO MENOR AL DIARIO IMSS
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOTA : ESTAS LINEAS SON LAS QUE TRUENAN SI NO ESTAN GENERADOS LOS CONCEPTOS 19 y 26
                '************************************************************************

                'NOTA : ESTO NO SE GUARDA EN NOMINAS DE PTU 
                '********************************************************************
                'ESTE CONCEPTO ES AHORA OBLIGATORIO POR MOTIVO DE LA NUEVA LEY DE 
                'NES EL 9 DE DICIEMBRE DE 2012

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                'no se calcula
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_TORTANOR.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special period. Only payment 29 is computed, followed by totals, tax, alimony and DEDU. A
    ''' worker with CalcularNomina off gets nothing, not even the not-calculated step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************Resultados parciales *******************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept 29 decides the tax path, as concept 30 does for the year-end bonus, but
                ' here Tabla_Ispt is checked as in the regular payroll. A Reglamento other than 80
                ' or 86 skips tax entirely.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'CUNADO LA VARIABLE DE CALCULO PROYECTADO PARA TODO EL AÑO
                                'Se activa para todas las empresas del grupo
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'CUNADO LA VARIABLE SE USA PARA PERMITIR QUE EN LAS PEQUEÑAS EMPRESAS NO SE APLIQUE SUBSIDIO cuando NO SEA MENSUAL
                                'Se activa para usuarios dec ciertos grupos de empresas
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'CUNADO LA VARIABLE DE CALCULO PROYECTADO ACTIVADO CON seguro en subsidio
                                'Se activa para usuarios dec ciertos grupos de empresas que ya operan con seguro, conceptos "2B" "2C"
                                'con esta funcion protegemos al subsidio aplicado a los empleados cuando se crean faltas 
                                'EJEMPLO: EL EMPLEADO TRABAJO 30 DIAS / APLICANDOLE FALTAS 10 DIAS / RESULTA QUE EN EL PROGRAMA SALEN 20 DIAS
                                'Y LE APLICAN ISR Y LE QUITAN EL SUBSIDIO 
                                '### ........ LA FUNCION VALIDA QUE EL CALCULO SOLO SE DE A 20 DIAS
                                'PERO EL SUBSIDIO / SE LE PROTEGE PORQUE EL SE QUEDO 30 DIAS EN EL PERIODO
                                'ESTA VARIBBLE SOLO ES POSIBLE USARLA CUANDO LA EMPRESA TIENE EL BENEFICIO DE 
                                'PAGAR SEGUROS Y NO AFECTA EN SU CUOTA OBRERA
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Alimony comes after the tax step and before DEDU is totalled, as in the other
                ' runs.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'NOTA : ESTO NO SE GUARDA EN MENSUAL / HAY QUE DEJARLO TAMBIEN AQUI EN ESPECIALES
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOTA : ESTAS LINEAS SON LAS QUE TRUENAN SI NO ESTAN GENERADOS LOS CONCEPTOS 19 y 26
                '************************************************************************

                'NOTA : ESTO NO SE GUARDA EN VACACIONES -ESPECIALES 
                '********************************************************************
                'ESTE CONCEPTO ES AHORA OBLIGATORIO POR MOTIVO DE LA NUEVA LEY DE 
                'NES EL 9 DE DICIEMBRE DE 2012
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
