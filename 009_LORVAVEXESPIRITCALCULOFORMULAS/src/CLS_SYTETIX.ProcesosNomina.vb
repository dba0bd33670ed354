' Runs the payroll, year-end bonus and savings-fund calculations for one worker by calling the
' class's day-count, perception, deduction and total routines in a fixed order. Every routine
' receives the same mCONCEPTOS collection, keyed by concept codes such as "50", "SUNE", "PERC",
' "DEDU", "TOTA", "TARJ", "CHEQ" and "82", so the call order is the data flow: later routines see
' what earlier ones stored. The payroll procedure adds an iterative adjustment of concept 50 that
' repeats totals and tax until the net after deductions comes within 0.1 of the SUNE total, then a
' loop that moves any excess of TOTA+TARJ+CHEQ over SUNE into concept 82. Option Strict Off lets
' the Object returned by IIf be assigned straight to Double variables. All three entry points show
' any exception in a Windows Forms message box and rethrow it.
Option Strict Off
Option Explicit On

Imports CONSOFT.DOMAIN.Services.Abstractions.Business.Logic
Imports CONSOFT.DOMAIN.Services.Abstractions.Business.Crosscutting
Imports CONSOFT.PROCNASA.DOMAIN.Services.Abstractions.Business.Processors
Imports CONSOFT.DOMAIN.Services.Enums
Imports CONSOFT.DOMAIN.Services.Abstractions.Persistence
Imports CONSOFT.PROCNASA.CROSSCUTTING.Services.Values.Nomina
Imports LORVAVEX.ESPIRIT.PERSISTENCE.CONTRACTS.XSD

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes one payroll period for one worker. It fills day counts, then perceptions,
    ''' perception totals, tax, deductions, provisions and net totals, all inside mCONCEPTOS. If
    ''' concept SUNE has a positive total that differs from the value stored in concept 50's Cap3,
    ''' it then grosses up concept 50 until the net matches SUNE. Each ISPT step depends on the
    ''' PERC, EXEN and PGR1 totals computed just before it, and the closing steps depend on DEDU.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Loop variable reused by the three For Each passes that sum the totalizing "P" concepts.
        Dim wCONCEPTO As CLS_CONCEPTO
        Try
            ' A worker is also processed when incapacity days are greater than or equal to worked
            ' days, even if CalcularNomina is False. For example, 7 incapacity days against 7
            ' worked days still runs the full calculation.
            If mTRABAJADOR.CalcularNomina = True Or mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados Then

                '//DIAS DE VACACIONES
                c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS PENDIENTES
                c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE PERMISO SIN GOCE
                c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE PERMISO CON GOCE
                c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS TRABAJADOS
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE AUSENTISMO
                c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE DESCANSO
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE INCAPACIDAD GENERAL
                c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE INCAPACIDAD DE TRABAJO
                c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DIAS DE SUSPENSION
                c_DIASS_DiasSuspensionoCastigo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Comes after every other day-count routine, so any day concept it reads from
                ' mCONCEPTOS is already set for this run.
                c_DNETO_DiasNetos(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The "N" literal also goes to p_19_PRIMA_DOMINICAL_, fnAplicaPercepciones,
                ' fnAplicaSaldoSyDeducciones and every d_51_ISPT_ProyectaSUBSMen call; all calls
                ' in this procedure pass the same value.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                ' '//SEPTIMO DIA

                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''//SE AGREGAN 22072011
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '//COMISIONES
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_04_FondoAhorroDic(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '//DIAS PENDIENTES
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//  '//FALTAS
                p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '// //PERMISO SIN GOCE
                p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '// //PERMISO CON GOCE
                p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '// //SUSPENSION
                p_06C_Suspension(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//  '//INCAPACIDAD GENERAL
                p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//  '//INCAPACIDAD RIESGO
                p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//   '//HORAS EXTRAS
                p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                ''//BONO_PRODUCTIVIDAD
                p_12_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//   '//GRATIFICACIONES
                p_13_Gratificaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''//RETROACTIVO
                p_14_RetroActivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''//COMPENSACIONES
                p_16_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//     //PRIMA DOMINICAL
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")

                ' '//VACACIONES
                p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//     VACACIONES
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '//20170505_Modificaciones/Alta_Premio_Produccion
                p_22_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_29_OtrasPercep(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''//PREMIO DE ASISTENCIA 9
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_41A_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''// FONDO DE AHORRO
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ''AJUSTE ANTERIOR
                p_46_Ajuste_Neto_Ant(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs after all the fixed perception routines and before the totals, so the PERC,
                ' EXEN and PGR1 totals computed next include anything it stores.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' ''    '//TOTAL DE PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '//TOTAL TOTAL EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//PERCEPCIONES GRAVADAS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '//LLENAR SALDOS Y DEDUCCIONES
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ''//ISPT MENSUAL
                '''AQUI SE CALCULA EL ISPT POR QUE YA TENEMOS EL OTROS PERCEPCIONES SUMADO
                If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                    ' The ISPT variant depends on a global parameter. The Select has no Case Else,
                    ' so a parameter value outside these three cases skips ISPT entirely. This
                    ' same block is repeated four more times below, and any change must be made in
                    ' every copy.
                    Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                        Case NOMINA_PROYECTAR_PERIODO.PERIODO_ANUALIZA
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case NOMINA_PROYECTAR_PERIODO.PERIODO_REAL
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case NOMINA_PROYECTAR_PERIODO.PERIODO_SUBSIDIO
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    ' Any table code other than "99" after trimming uses the table-based routine,
                    ' whatever the global parameter says.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' These two deductions run after ISPT, so they see the tax amount just stored.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '//IMSS
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '//CUOTA_SINDICAL
                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//20180424_Modificaciones/Nueva_Deduccion_Cuota_Por_Inscripcion
                d_53A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '' ACH-029 Calculo Fondo de ahorro por politica  R1 Y R2
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                '/// ACH 74
                d_54D_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                ''//OTRAS DEDUCCIONES
                d_55_SOLO_POR_AYUDAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '' //PENSION ALIMENTICIA
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' //SEGURO DE VIDA
                d_61_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''//CREDITO INFONAVIT
                d_65_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' '//SUELDO PAGADO DEMAS
                d_73_SUELDOPAGADODEMAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                ''//AJUSTE DE DEDUCCIONES
                d_AJUS_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ''''//PROVISIONES
                c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perception total is recomputed after the provisions. c_PERC, c_DEDU,
                ' c_CHEQ_NOMINA_ELECTRONICA2_ and c_DOS_POR_CIENTO_SN_ form the closing sequence
                ' that the adjustment below repeats after every change to concept 50 or 82.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20180302_Alta_Concepto_Cheque_ElectronicoDos
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The gross-up runs only when SUNE is positive and differs from the SUNE value
                ' recorded in concept 50's Cap3 by an earlier adjustment. For example, with SUNE
                ' at 9000 and Cap3 at 0 it runs. If a previous run left Cap3 at 9000 and SUNE is
                ' still 9000, the Else branch clears concept 50 instead.
                If mCONCEPTOS("SUNE").Total > 0 And mCONCEPTOS("50").Cap3 <> mCONCEPTOS("SUNE").Total Then


                    Dim mFTOTAL As Double
                    Dim mPTOTAL As Double
                    mFTOTAL = 0
                    mPTOTAL = 0
                    ' Splits the totalizing "P" concepts by sign. For totals 5000, 300 and -200,
                    ' mFTOTAL becomes 5300 and mPTOTAL becomes 200 (the magnitude of the
                    ' negatives). Zero totals fall into the second branch and add nothing.
                    For Each wCONCEPTO In mCONCEPTOS
                        If wCONCEPTO.TipoConcepto.Trim() = "P" And wCONCEPTO.Totaliza = True Then
                            If wCONCEPTO.Total > 0 Then
                                mFTOTAL = mFTOTAL + wCONCEPTO.Total
                            Else
                                mPTOTAL = mPTOTAL - wCONCEPTO.Total
                            End If
                        End If
                    Next
                    Dim mVALOR As Double
                    ' Tolerance for the gross-up. The loops stop once the remaining gap to SUNE is
                    ' 0.1 or less.
                    mVALOR = 0.1

                    Dim mPERC_SIN_SUNE As Double
                    Dim mPERC_SUNE As Double

                    mPERC_SUNE = mCONCEPTOS("PERC").Total
                    mPERC_SIN_SUNE = mFTOTAL - mPERC_SUNE

                    Dim mDEDU_SUNE As Double
                    mDEDU_SUNE = mCONCEPTOS("DEDU").Total
                    Dim mDEDU_SIN_SUNE As Double
                    ' Both operands read the same DEDU total, so mDEDU_SIN_SUNE is 0 and
                    ' mDEDU_SUNE_RETENIDA equals the DEDU total.
                    mDEDU_SIN_SUNE = mCONCEPTOS("DEDU").Total - mDEDU_SUNE
                    Dim mDEDU_SUNE_RETENIDA As Double
                    mDEDU_SUNE_RETENIDA = mCONCEPTOS("DEDU").Total - mDEDU_SIN_SUNE

                    Dim mRES1 As Double
                    ' Substituting mPERC_SIN_SUNE reduces this to PERC total − mPTOTAL − DEDU
                    ' total. With PERC 10000, mPTOTAL 200 and DEDU 2300, mRES1 is 7500.
                    mRES1 = mFTOTAL - mPERC_SIN_SUNE - mPTOTAL - mDEDU_SUNE_RETENIDA

                    Dim mR2 As Double
                    ' The first gap to SUNE: with SUNE 9000 and mRES1 7500, both mR2 and mPMONTO
                    ' are 1500.
                    mR2 = mCONCEPTOS("SUNE").Total - mRES1

                    Dim mPMONTO As Double
                    mPMONTO = mCONCEPTOS("SUNE").Total - mRES1
                    '20170202_Cambio_Gravado_50
                    Dim mSUNE_SIN_IMPUESTO As Double
                    mSUNE_SIN_IMPUESTO = mR2
                    mSUNE_SIN_IMPUESTO = IIf(mSUNE_SIN_IMPUESTO < 0, 0, mSUNE_SIN_IMPUESTO)
                    ' The first pass sets concept 50 to the clamped gap plus its Cap2. In the
                    ' example that is 1500 + Cap2, and it is stored as both total and taxable
                    ' amount.
                    mCONCEPTOS("50").Total = mSUNE_SIN_IMPUESTO + mCONCEPTOS("50").Cap2
                    mCONCEPTOS("50").Gravado = mSUNE_SIN_IMPUESTO + mCONCEPTOS("50").Cap2
                    '20170202_Cambio_Gravado_50
                    Do While mRES1 > 0 And mPMONTO > mVALOR
                        ' Concept 50 changed, so totals, tax, deductions and net are all
                        ' recomputed before the gap is measured again.
                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '//ISPT MENSUAL
                        '''AQUI SE CALCULA EL ISPT POR QUE YA TENEMOS EL OTROS PERCEPCIONES SUMADO
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                            Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                                Case NOMINA_PROYECTAR_PERIODO.PERIODO_ANUALIZA
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case NOMINA_PROYECTAR_PERIODO.PERIODO_REAL
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case NOMINA_PROYECTAR_PERIODO.PERIODO_SUBSIDIO
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        mFTOTAL = 0
                        mPTOTAL = 0

                        For Each wCONCEPTO In mCONCEPTOS
                            If wCONCEPTO.TipoConcepto.Trim() = "P" And wCONCEPTO.Totaliza = True Then
                                If wCONCEPTO.Total > 0 Then
                                    mFTOTAL = mFTOTAL + wCONCEPTO.Total
                                Else
                                    mPTOTAL = mPTOTAL - wCONCEPTO.Total
                                End If
                            End If
                        Next

                        mPERC_SUNE = mCONCEPTOS("PERC").Total
                        mPERC_SIN_SUNE = mFTOTAL - mPERC_SUNE

                        Dim mTOTAL_GRAVABLE As Double
                        ' Inside the loop, the net comes from the signed "P" sums rather than from
                        ' the PERC total.
                        mTOTAL_GRAVABLE = mFTOTAL - mPTOTAL

                        mDEDU_SUNE = mCONCEPTOS("DEDU").Total
                        mDEDU_SIN_SUNE = mCONCEPTOS("DEDU").Total - mDEDU_SUNE
                        mDEDU_SUNE_RETENIDA = mCONCEPTOS("DEDU").Total - mDEDU_SIN_SUNE

                        mRES1 = mTOTAL_GRAVABLE - mDEDU_SUNE_RETENIDA
                        ' The net is clamped at 0. A zero net ends the loop through its mRES1 > 0
                        ' test.
                        mRES1 = IIf(mRES1 < 0, 0, mRES1)

                        ' mR2 accumulates each remaining gap. Suppose that after adding 1500 the
                        ' net is 8700 against SUNE 9000; mR2 grows from 1500 to 1800.
                        mR2 = mR2 + (mCONCEPTOS("SUNE").Total - mRES1)
                        mR2 = IIf(mR2 < 0, 0, mR2)

                        mPMONTO = mCONCEPTOS("SUNE").Total - mRES1

                        ' Concept 50 is rewritten only while the net is still positive, below SUNE
                        ' and more than 0.1 away from it.
                        If mRES1 > 0 And mRES1 < mCONCEPTOS("SUNE").Total And mPMONTO > mVALOR Then

                            '20170222_Cambio_Gravado_50
                            mSUNE_SIN_IMPUESTO = mR2

                            mSUNE_SIN_IMPUESTO = IIf(mSUNE_SIN_IMPUESTO < 0, 0, mSUNE_SIN_IMPUESTO)

                            ' Unlike the first assignment, Cap2 is not added here: concept 50
                            ' takes exactly the accumulated mR2.
                            mCONCEPTOS("50").Total = mSUNE_SIN_IMPUESTO
                            mCONCEPTOS("50").Gravado = mSUNE_SIN_IMPUESTO
                            '20170222_Cambio_Gravado_50
                        End If
                    Loop

                    ' Cap3 records the SUNE total this adjustment targeted, which the entry test
                    ' compares against on the next run. Capturado marks concept 50 as set.
                    mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Total
                    mCONCEPTOS("50").Cap3 = mCONCEPTOS("SUNE").Total
                    mCONCEPTOS("50").Capturado = True

                    ' One more full recompute-and-adjust pass runs after the loop. It uses the
                    ' same formulas as the loop body, so mR2 can grow once more if a gap above 0.1
                    ' remains.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//ISPT MENSUAL
                    '''AQUI SE CALCULA EL ISPT POR QUE YA TENEMOS EL OTROS PERCEPCIONES SUMADO
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_ANUALIZA
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_REAL
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_SUBSIDIO
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    mFTOTAL = 0
                    mPTOTAL = 0

                    For Each wCONCEPTO In mCONCEPTOS
                        If wCONCEPTO.TipoConcepto.Trim() = "P" And wCONCEPTO.Totaliza = True Then
                            If wCONCEPTO.Total > 0 Then
                                mFTOTAL = mFTOTAL + wCONCEPTO.Total
                            Else
                                mPTOTAL = mPTOTAL - wCONCEPTO.Total
                            End If
                        End If
                    Next

                    mPERC_SUNE = mCONCEPTOS("PERC").Total
                    mPERC_SIN_SUNE = mFTOTAL - mPERC_SUNE

                    Dim mTOTALGRAVABLELLL As Double
                    mTOTALGRAVABLELLL = mFTOTAL - mPTOTAL

                    mDEDU_SUNE = mCONCEPTOS("DEDU").Total
                    mDEDU_SIN_SUNE = mCONCEPTOS("DEDU").Total - mDEDU_SUNE
                    mDEDU_SUNE_RETENIDA = mCONCEPTOS("DEDU").Total - mDEDU_SIN_SUNE

                    mRES1 = mTOTALGRAVABLELLL - mDEDU_SUNE_RETENIDA
                    mRES1 = IIf(mRES1 < 0, 0, mRES1)

                    ' As in the loop, the new gap is added on top of the accumulated mR2, then
                    ' clamped at 0.
                    mR2 = mR2 + (mCONCEPTOS("SUNE").Total - mRES1)

                    mR2 = IIf(mR2 < 0, 0, mR2)

                    mPMONTO = mCONCEPTOS("SUNE").Total - mRES1

                    If mRES1 > 0 And mRES1 < mCONCEPTOS("SUNE").Total And mPMONTO > mVALOR Then

                        '20170222_Cambio_Gravado_50
                        mSUNE_SIN_IMPUESTO = mR2

                        mSUNE_SIN_IMPUESTO = IIf(mSUNE_SIN_IMPUESTO < 0, 0, mSUNE_SIN_IMPUESTO)

                        mCONCEPTOS("50").Total = mSUNE_SIN_IMPUESTO
                        mCONCEPTOS("50").Gravado = mSUNE_SIN_IMPUESTO
                        '20170222_Cambio_Gravado_50
                    End If


                    ' Final recompute so that every total and the ISPT reflect the last concept 50
                    ' value before the payable amounts are compared with SUNE.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//ISPT MENSUAL
                    '''AQUI SE CALCULA EL ISPT POR QUE YA TENEMOS EL OTROS PERCEPCIONES SUMADO
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_ANUALIZA
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_REAL
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_SUBSIDIO
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Dim mCHEQ As Double

                    ' The payable amount is the sum of the TOTA, TARJ and CHEQ totals.
                    mCHEQ = mCONCEPTOS("TOTA").Total + mCONCEPTOS("TARJ").Total + mCONCEPTOS("CHEQ").Total
                    ' Repeats while the payable amount still exceeds SUNE. Each pass recomputes
                    ' totals but not ISPT, so tax stays at its last value.
                    Do While mCHEQ > mCONCEPTOS("SUNE").Total
                        mR2 = mCHEQ - mCONCEPTOS("SUNE").Total

                        ' The excess is added to concept 82 cumulatively. A payable of 9050
                        ' against SUNE 9000 adds 50. If the recompute leaves 9020, the next pass
                        ' adds 20 more.
                        mCONCEPTOS("82").Total += mR2
                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Re-reads the three payable totals after the recompute, which is the only
                        ' thing that can end the loop.
                        mCHEQ = mCONCEPTOS("TOTA").Total + mCONCEPTOS("TARJ").Total + mCONCEPTOS("CHEQ").Total
                    Loop

                Else
                    ' Without a gross-up, concept 50's captured values, total and taxable amount
                    ' are cleared. A full recompute with ISPT then follows so the totals no longer
                    ' include it.
                    mCONCEPTOS("50").Cap1 = 0
                    mCONCEPTOS("50").Cap3 = 0
                    mCONCEPTOS("50").Total = 0
                    mCONCEPTOS("50").Gravado = 0
                    mCONCEPTOS("50").Capturado = False

                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '//ISPT MENSUAL
                    '''AQUI SE CALCULA EL ISPT POR QUE YA TENEMOS EL OTROS PERCEPCIONES SUMADO
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_ANUALIZA
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_REAL
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case NOMINA_PROYECTAR_PERIODO.PERIODO_SUBSIDIO
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                ' Whenever concept 50 ends at zero, its captures and the SUNE total are also
                ' zeroed. This covers both branches and a gross-up that produced nothing.
                If mCONCEPTOS("50").Total = 0 Then
                    mCONCEPTOS("50").Cap1 = 0
                    mCONCEPTOS("50").Cap2 = 0
                    mCONCEPTOS("50").Cap3 = 0
                    mCONCEPTOS("SUNE").Total = 0
                End If
            Else
                ' Workers not selected by the entry test get only this routine, and none of the
                ' calculations above run.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box and then passed on to the caller.
            System.Windows.Forms.MessageBox.Show("CLS_SYTETIX.ProcesarCalculo : " + ex.Message)
            ' Throw with no operand rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Computes the year-end bonus run. It fills bonus days, then the bonus and its adjustment
    ''' perception, then totals, then two deductions and an adjustment deduction, and finally net
    ''' totals. Only CalcularNomina decides whether it runs; the incapacity-days alternative used by
    ''' the payroll procedure does not apply here.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try


            If mTRABAJADOR.CalcularNomina = True Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Receives mANUALES together with mCONCEPTOS; the other routines in this procedure
                ' get only mCONCEPTOS.
                p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Totales
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Deducciones
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' These deductions come after the PERC, EXEN and PGR1 totals, so they see the
                ' bonus amounts already totalled.
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Totales
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' After the deductions, only PERC and DEDU are recomputed; the EXEN and PGR1
                ' totals keep the values from before the deductions.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20180803_Modificaciones/Calculo_Cheque_Nomina_Electronico
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Errors are shown and then passed on to the caller.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoAguinaldo : " + ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Computes the savings-fund settlement: interest, worker and employer settlements, the fund
    ''' loan deduction, then totals and the net. Like the bonus run, it runs only when
    ''' CalcularNomina is True, and no tax routine is called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                '//INT_FONDO_AHORRO
                p_42A_INT_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '//DEP_TRABAJADOR
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '//BON_EMPRESA
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '//PRESTAMO_FONDO_AHORRO
                d_60_PRESTAMO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                '//TOTALES
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here exempt totals are computed before the perception total, the reverse of the
                ' order used in the other two procedures.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DEDU is totalled after the loan deduction has been stored, so the net computed
                ' next includes it.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20180803_Modificaciones/Calculo_Cheque_Nomina_Electronico
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("CLS_GARDAZO.ProcesarCalculoFondoAhorro : " + ex.Message)
            ' Same handling as the other two entry points: the message is shown first, then the
            ' original exception propagates to the caller.
            Throw
        End Try
    End Sub
End Class
