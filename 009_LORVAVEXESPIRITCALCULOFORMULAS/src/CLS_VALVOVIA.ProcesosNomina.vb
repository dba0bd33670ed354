' Runs the whole pay calculation for one worker in one period as the interface entry point of this
' partial class. Control splits first on the worker's CalcularNomina flag, then on the trimmed
' period type. "NOMINA" runs day counters, then earning routines, then totals, tax, deductions,
' provisions and a second round of totals and tax. "REMANENTE" runs a parallel set of routines
' with an R suffix and no tax step. Every routine receives the same worker, period and concept
' collection, so the call order here is the order in which each one sees that shared data. The
' global gPARAMS02 picks the operating mode and the tax method.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CLS_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO


''' <summary>
''' Called once per worker and period, with the collections for concepts, balances, overtime and
''' yearly concepts. It returns nothing; every result is left in the objects passed in and in
''' whatever the called routines update. A worker whose period type matches neither "NOMINA" nor
''' "REMANENTE" passes through without any routine being called.
''' </summary>
Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
' One Try covers both branches, so a failure in any routine stops every call after it for this
' worker.
Try


' A flag of True runs the period-type branches below. False skips them and runs only the single
' routine in the Else branch.
If mTRABAJADOR.CalcularNomina = True Then

   ' ********************************************************************************   NOMINAS    NOMINAS   ************************************************************?????????????????????????
   ' *******************************************************************************   NOMINAS    NOMINAS    ***********************************************************?????????????????????????
   If mPERIODO.Tipo_Periodo.Trim = "NOMINA" Then


   ' The day-count routines run before any earning routine, so the earnings computed afterwards
   ' can read the day totals for this period.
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

   ' Only the first character of Modo_Operacion is tested. For example, "AB" gives "A", so the
   ' salary routine runs with the "N" argument.
   If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")  'Campo de Concepto Amarrado:SUELDO
   ' This line is a second independent If, not an ElseIf. Because one character cannot be both "A"
   ' and "C", at most one of the two lines runs. Any other first character runs neither salary
   ' routine.
   If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then p_01A_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    ' The absence and leave routines run after the salary routine, in a fixed order.
    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Campo de Concepto Amarrado:faltas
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
    p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    ' This overtime routine gets only the overtime collection. It does not get the yearly or
    ' balance collections that p_10A_HorasDobles receives on the next line.
    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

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
    p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    ' The literal "N" is passed here, to the salary routine, to fnAplicaPercepciones, to
    ' fnAplicaSaldoSyDeducciones and to c_CHEQ_NOMINA_ELECTRONICA2_.
    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

    ' fnAplicaPercepciones runs after every individual earning routine and before the first round
    ' of totals.
    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


   ' This is the first round of the earnings, exempt and taxed totals. The tax routines below run
   ' after it.
   c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


    ' The trimmed value is compared, so " 99 " counts as "99". A value of "99" selects the tax
    ' routine by ISPTProyectaPeriodo. Any other value uses d_51_ISPT_SegunTabla.
    If mPERIODO.Tabla_Ispt.Trim = "99" Then   ' ***IMPLEMENTADO ENELL PROCESAR CALCULO***

      ' Only the values 1, 2 and 3 are handled. Any other value matches no Case, so no tax routine
      ' runs in this round.
      Select Case gPARAMS02.ISPTProyectaPeriodo
         Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
         Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
         Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
       End Select
    Else
             d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

   End If

    ' These adjustment routines run right after the tax routine chosen above.
    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
   d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
   ' The IMSS routine is tested on the same first character as the salary routine and runs only in
   ' mode "A".
   If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

    ' The deduction routines run one after another. They take the balances only where mSALDOS is
    ' passed, as for fondo de ahorro, Infonavit and tintoreria.
    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)  'Campo de Concepto Amarrado:FONDO_AHORRO_2
    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Campo de Concepto Amarrado:PENSION_ALIMENTICIA
   d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Campo de Concepto Amarrado:COBRO_INFONAVIT
   d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
 
    d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   d_64_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
   d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Campo de Concepto Amarrado:DESCUENTO_LLAMADAS
    d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
   d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   ' Campo de Concepto Amarrado: NOTAS_DE_CONSUMO
   d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Campo de Concepto Amarrado:SOBRE_GIRO


    ' The six provision routines run only when the first character of Modo_Operacion is "A".
    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
      c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
       c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    End If

    ' A second round starts here. Earnings and deductions are totalled again, and the routine with
    ' the NOMINA_ELECTRONICA2 name runs once before the food-aid earning and the second c_49 call.
    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
   p_39_AYUDA_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    d_60_COSTO_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    ' The earnings, exempt and taxed totals are computed again after p_39_AYUDA_ALIMENTOS_,
    ' c_49_PREVISION_SOCIAL_ and d_60_COSTO_SOCIAL_ have run, so the second tax pass reads the
    ' updated totals.
    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    If mPERIODO.Tabla_Ispt.Trim = "99" Then   ' ***IMPLEMENTADO ENELL PROCESAR CALCULO***

        Select Case gPARAMS02.ISPTProyectaPeriodo
            Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
        End Select
    Else
        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    End If

    ' d_65_OTRAS_DEDUCCIONES_ runs only after the second tax pass.
    d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Archivo calculo_raya.vb

    ' Deductions and c_CHEQ_NOMINA_ELECTRONICA2_ alternate three times here, ending with a
    ' deductions call. The deductions total computed last is the one in place when the remanente
    ' routine runs.
    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")   ' ********************IMPLEMENTADO PARA TIMBRAR SALARIOS NEGATIVOS
    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    ' c_REMA_REMANENTE_ runs after the final deductions total and before the apoyo routines below.
    c_REMA_REMANENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Archivo calculo_raya.vb

    ' The routines whose names start with c_AE, and the two-percent routine, are the last calls of
    ' the NOMINA branch.
    c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '(REGLAMENTO 86 DOS AÑOS ANTES MISMO MES)

    End If

   '******************************************* FIN DE NOMINAS  DEFINITIVAS
   ' ********************************************************************************   NOMINAS    NOMINAS   ************************************************************?????????????????????????
   ' *******************************************************************************   NOMINAS    NOMINAS    ***********************************************************?????????????????????????




   ' *******************************************************************************   RAYAS    RAYAS    ***********************************************************?????????????????????????
   ' *******************************************************************************   RAYAS    RAYAS    ***********************************************************?????????????????????????


    If mPERIODO.Tipo_Periodo.Trim = "REMANENTE" Then

        ' The same day counters run here in their R form, in the same order as in the NOMINA
        ' branch.
        c_DIASF_R_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DPXP_R_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DINCAP_R_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASM_R_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIAST_R_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASO_R_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASP_R_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASR_R_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASS_R_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DAUS_R_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASC_R_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DDESC_R_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DIASX_R_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DVAC_R_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DVIG_R_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        c_DNOM_R_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' c_DPE_DiasPermisoEspecial appears only in this branch and takes the full argument list.
        c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)



        ' p_01_R_Sueldo runs whatever the first character of Modo_Operacion is, unlike the salary
        ' routine in the NOMINA branch.
        p_01_R_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
        ' In mode "C" both p_01_R_Sueldo and the assimilated-salary routine run.
        If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then p_01A_R_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
       p_02A_R_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02B_R_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02C_R_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02D_R_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02E_R_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
       p_02F_R_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02G_R_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
       p_02H_R_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02I_R_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_02P_R_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_03_R_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_04_R_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_05_R_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_06_R_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_07_R_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_08_R_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        ' As in the NOMINA branch, the overtime routine here takes only the overtime collection.
        p_10_R_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
        p_10A_R_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        p_10C_R_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
        p_12_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_13_R_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_14_R_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_15_R_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_16_R_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_16A_R_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_19_R_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_20_R_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_21_R_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
        p_22_R_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        p_23_R_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_25_R_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_27_R_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_30_R_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
        p_31_R_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_32B_R_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_42_R_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
        p_43_R_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        p_45_R_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

        ' This branch computes only the earnings total, with no exempt or taxed totals and no tax
        ' routine. Balances and deductions follow directly.
        c_PERC_R_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


        d_53_R_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_53A_R_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        d_53B_R_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_53C_R_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' The fondo de ahorro deduction takes the balances and yearly concepts, and the next line
        ' handles its advance.
        d_54_R_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
        d_54D_R_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_56_R_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        d_56A_R_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_58_R_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        d_60A_R_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        d_61_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        ' d_65_R_OTRAS_DEDUCCIONES_ runs before the individual 65-series routines that follow. In
        ' the NOMINA branch the general 65 routine runs after them.
        d_65_R_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Archivo calculo_raya.vb

        ' PRESTAMOS FORMULAS 65
        d_65A_R_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
        d_65B_R_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_65C_R_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_65F_R_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        ' FIN PRESTAMOS FORMULAS


        d_68_R_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        ' The replacement and advance deductions run after the 65-series routines and before the
        ' deductions total.
        d_84_R_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_85_R_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_86_R_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        d_90_R_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        ' The deductions total runs once, after every R deduction routine.
        c_DEDU_R_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Archivo calculo_raya.vb

        ' The final routine is called without the "N" argument that the NOMINA version receives.
        c_CHEQ_R_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    End If
   '********************************************************************************************** FIN DE RAYAS    NUEVA
   ' *******************************************************************************   RAYAS    RAYAS    ***********************************************************?????????????????????????
   ' *******************************************************************************   RAYAS    RAYAS    ***********************************************************?????????????????????????

    Else  'NO HAY CALCULO DE NOMINA
        ' This is the only call made for a worker whose CalcularNomina flag is False.
        c_NO_R_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    End If
    Catch ex As Exception
      ' The message shows a fixed prefix followed by the exception text. It blocks until closed,
      ' and the exception is raised only after that.
      MessageBox.Show("CLS_VALVOVIA.ProcesarCalculo : " & ex.Message)
      ' A bare Throw passes the original exception and its stack trace on to the caller, which
      ' must handle it.
      Throw
    End Try

End Sub

End Class
