' Runs the payroll calculation for one worker through I_FORMULARIO, with one entry point per run
' type: regular payroll, aguinaldo, savings fund, PTU, a special period and two further run types.
' Each entry point gets the same six arguments and passes them, in a fixed order, to routines of
' this class. Those routines share their work through mCONCEPTOS, so a routine can depend on
' values written by the routines called before it. Most sequences end by calling
' c_PERC_PERCEPCIONES_, c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA2_. Any exception stops
' the sequence at that point and is shown in a message box instead of being passed to the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

#Region "Calculos Comunes para Funcionarios y no Funcionarios"

    ''' <summary>
    ''' Calculo de Nomina 
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                       Implements I_FORMULARIO.ProcesarCalculoNomina
      ' Every call below reads and writes the same mCONCEPTOS, so the order is part of the
      ' calculation. Moving a call above a routine whose result it needs changes the amounts
      ' without raising any error. If a step throws, the concepts are left filled only up to that
      ' step, the catch shows the message, and the Sub returns normally to the caller.
      Try

        ' 1A 2A 3A 4A 5B 6B 7B 8B 9D   12P 13D 14A 15D 16D 17D 19D 20D 21D   27 28 29   35D
        ' 40D 41D 42D 42A 45D 46B  50Z 51z 51B 52  53C 53D 55E 56D 59D 60D 63D 64D
        ' 67D 40A 41A 41B 41F 42B 42C 44 44A 65D 65F 
        Call c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' The day-count routines, starting with c_DVAC_DIAS_VACACIONES_ above, all run before
        ' p_01_SUELDO_ and the other earnings routines. That way the earnings steps find this
        ' period's day values already in mCONCEPTOS.
        Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' ****************************************************************************
        Call Me.p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
        ' Unlike most earnings steps, p_02P_PermisoPaternidad also receives mANUALES, mSALDOS and
        ' mHORAsEXTRAS, so it can work from balances, annual concepts and overtime as well as this
        ' period's concepts.
        Call Me.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

        Call Me.p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

        Call Me.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' p_21_PRIMA_VACACIONAL_, and later p_42_FONDO_AHORRO_ and p_45_VALES_DESPENSA_, also
        ' receive mANUALES, the second concept collection passed in by the caller.
        Call Me.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

        Call Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_28_Remuneracion_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

        Call Me.p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

        Call Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' fnAplicaPercepciones runs only after every individual p_ routine has written its
        ' concept. It gets the same "N" flag that p_01_SUELDO_ received, and
        ' ProcesarCalculoPeriodoEspecial calls it with the same arguments.
        Call Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
        Call Me.c_RPGR1_RestaPGR1_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' c_PERC_PERCEPCIONES_ is called here and again near the end of the run. This first call
        ' comes after c_RPGR1_RestaPGR1_ and before the exempt and taxable steps. It also comes
        ' before the check on the "PERC" Total further down, which reads whatever value that
        ' concept holds at that point.
        Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' This call sits between the taxable-base step and the ISPT dispatch, so its result is in
        ' mCONCEPTOS before any tax routine runs. It is the only call here passing True together
        ' with the "N" flag.
        Call Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

        ' The ISPT routine is chosen from the trimmed table code. For example, " 99 " trims to
        ' "99" and the routine is then picked by gPARAMS02.ISPTProyectaPeriodo. Any other code,
        ' such as "01", goes to d_51_ISPT_SegunTabla.
        If mPERIODO.Tabla_Ispt.Trim = "99" Then
          ' The Select has no Case Else. A value of ISPTProyectaPeriodo outside 1 to 3 runs no
          ' ISPT routine at all, and execution continues with d_51B_AJUSTE_ISPT_.
          Select Case gPARAMS02.ISPTProyectaPeriodo
            Case 1 : Call Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Case 2 : Call Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Case 3 : Call Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
          End Select
        Else
          Call Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If

        ' Both adjustments run after whichever ISPT routine was chosen above.
        ' d_51C_AJUSTE_CREDITO_ also receives mSALDOS.
        Call Me.d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

        Call Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' The three savings-fund deductions receive both mSALDOS and mANUALES, and they run in
        ' this order: regular, devolution, December.
        Call Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
        Call Me.d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
        Call Me.d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

        Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '15_06_2024
        Call Me.d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

        ' Reads the Total of the "PERC" concept as the earlier steps left it. When that Total is
        ' zero or negative, none of the four deductions inside the If runs for this worker.
        If mCONCEPTOS("PERC").Total > 0 Then
          Call Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
          Call Me.d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If

        ' These deductions sit outside the "PERC" check, so they run whatever the worker's
        ' earnings total is.
        Call Me.d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' The loan and savings-box deductions read mSALDOS, and d_64_CAJA_DE_AHORRO_ also reads
        ' mANUALES.
        Call Me.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
        Call Me.d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
        Call Me.d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

        Call Me.d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
        Call Me.d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
        Call Me.d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

        ' The provision routines run only after every deduction has been applied, and before the
        ' closing totals.
        Call Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' This second c_PERC_PERCEPCIONES_ call, followed by c_DEDU_DEDUCCIONES_ and
        ' c_CHEQ_NOMINA_ELECTRONICA2_, runs after every earnings, deduction and provision step.
        ' The closing steps therefore see the concepts as all earlier steps left them.
        Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' c_DOS_POR_CIENTO_SN_ is the last step, so it runs after c_CHEQ_NOMINA_ELECTRONICA2_.
        Call Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      Catch ex As Exception
        MessageBox.Show("CLS_WELDETEC_CV.ProcesarCalculo : " & ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Calculo de Aguinaldo 
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoAguinaldo
      ' Unlike the savings-fund, PTU and special-period runs, this sequence has no CalcularNomina
      ' check. It runs for every worker passed in.
      Try

        ' The aguinaldo day count is computed first, so p_30_AGUINALDO_ finds it in mCONCEPTOS.
        Call Me.c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
        Call Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' p_890Z_AJUSTE_ runs after p_50_AJUSTE_SUELDOS_NETOS_ and before the first totals.
        Call Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' This run uses d_51x_REGLAMENTO_86_ rather than the _PTU variant used in the regular and
        ' PTU runs. It then calls d_51D_AjusteAnualIspt with all six collections. No period ISPT
        ' routine from the regular dispatch is called here.
        Call Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

        Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call Me.d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

        ' d_590Z_AJUSTE_ is the last deduction step, and it comes before the totals are
        ' recomputed.
        Call Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' c_PERC_PERCEPCIONES_ runs a second time here, after the deductions, followed by
        ' c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA2_.
        Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Call Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      Catch ex As Exception
        MessageBox.Show("CLS_WELDETEC_CV.ProcesarCalculoAguinaldo : " & ex.Message)
      End Try
    End Sub

    ''' <summary>
    '''  Calculo de Fondo de Ahorro 
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                          Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

      Try
        ' When CalcularNomina is False, this run calls nothing and leaves mCONCEPTOS untouched.
        ' There is no Else branch here, unlike the PTU run.
        If mTRABAJADOR.CalcularNomina Then
          ' All three savings-fund earnings read mSALDOS and mANUALES, and the interest step comes
          ' before both devolutions.
          Call Me.p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
          Call Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
          Call Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

          Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

          Call Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

          ' This sequence calls no ISPT routine. After the taxable base, it goes straight to the
          ' deductions.
          Call Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

          Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
          Call Me.d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

          ' c_PERC_PERCEPCIONES_ is called again after the three deductions, before the closing
          ' totals.
          Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If

      Catch ex As Exception
        MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
      End Try

    End Sub

    ''' <summary>
    '''  Calculo de P.T.U.
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                  Implements I_FORMULARIO.ProcesarCalculoPTU
      Try
        '31  001T  PERCEPCIONES                 ( PERC )
        '58A 001T  DIAS S.A.R.                  ( DSAR )
        ' PTU    001T  PTU                       ( PTU )

        If mTRABAJADOR.CalcularNomina Then

          ' The PTU day count comes first so the payment steps below can read it.
          ' p_04A_BINIFICACION_ANUAL_ is the same routine the regular payroll calls.
          Call Me.c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

          ' 51x Integrar Al PGR1 El exento PTU Para No pagar impuesto 19/06/2019
          Call Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          ' Here c_PGR1_PERCEPCION_GRAVADA_ runs before c_PERC_PERCEPCIONES_, the reverse of the
          ' regular payroll order. c_PERC_PERCEPCIONES_ is called only once in this run.
          Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          'Imprime en Recibo de NOmina
          Call Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          'CALCULO DEL AJUSTE  
          Call Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          ' Only the alimony deduction is applied in this run, and it comes before the deductions
          ' total.
          Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

          Call Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

          Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Else
          ' This is the only entry point with an Else branch. When CalcularNomina is False,
          ' c_NO_CALCULADO_INCAPACITADO is called instead of the PTU sequence.
          Call Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If

      Catch ex As Exception
        MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
      End Try
    End Sub

    ''' <summary>
    '''  Calculo de Periodo Especial
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                              Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
      Try

        ' 40D 41D 42D
        ' 45D 46B  50Z 51z 51B 52 53 53C 53D 55E 56D 59D 60D 63D 64D
        ' 67D 40A 41A 41B 41F 42B 42C 44 44A 65D 65F 
        If mTRABAJADOR.CalcularNomina Then

          ' *************************************************** SAT 
          Call Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
          ' In this run the taxable base is computed before c_PERC_PERCEPCIONES_ and
          ' c_EXEN_EXENTOS_NOMINA_, unlike the regular payroll, where it comes after them.
          Call Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          ' The ISPT dispatch is the same as in the regular payroll: table code "99" selects by
          ' ISPTProyectaPeriodo (1 to 3, otherwise no tax step), and any other code uses the
          ' table-based routine.
          If mPERIODO.Tabla_Ispt.Trim = "99" Then
            Select Case gPARAMS02.ISPTProyectaPeriodo
              Case 1 : Call Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
              Case 2 : Call Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
              Case 3 : Call Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
            End Select
          Else : Call Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          End If
          ' The totals are recomputed after the ISPT step, and no other deduction routine is
          ' called in this run.
          Call Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
          Call Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
      Catch ex As Exception
        MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
      End Try
    End Sub

    ''' <summary>
    '''  Calculo de Contingencia de Nomina
    ''' </summary>
    ''' <history>
    ''' Copia  
    ''' </history>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                           Implements I_FORMULARIO.ProcesarCalculoContingencia
      Try
        If mTRABAJADOR.CalcularNomina Then


        End If

      Catch ex As Exception
        MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
      End Try
    End Sub

    ''' <summary>
    '''  Calculo de Especial2 
    ''' </summary>
    ''' <history>
    ''' Copia  
    ''' </history>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoEspecial2

      Try

        If mTRABAJADOR.CalcularNomina Then

        End If

      Catch ex As Exception
        MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
      End Try
    End Sub
#End Region

End Class
