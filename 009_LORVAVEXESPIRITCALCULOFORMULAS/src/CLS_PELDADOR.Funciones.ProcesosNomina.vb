' Runs the per-worker payroll and the aguinaldo calculations by calling concept routines in a
' fixed order over one shared concept collection, which every step reads and updates in place.
' ProcesarCalculoNomina works through day counts, perceptions and their totals, exempt and taxable
' splits, deductions (with fnAplicaSaldoSyDeducciones preparing captured deductions and balances
' before tax), provisions, and then final totals. When concept SUNE holds a positive net target,
' it then sizes concept 50 by repeated recalculation until the gap to the target is 0.1 or less.
' It stores that result in 50's captured fields, so a later run with the same target reuses it.
' ProcesarCalculoAguinaldo runs a shorter chain built around the DAGU day count and concept 30.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.PROCESOS.DATOS
Imports LORVAVEX.ESPIRIT.CONSOFT.DATOS
Imports LORVAVEX.ESPIRIT.CONSOFT.NOMINA.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports PriteLio

#End Region

Partial Public Class CLS_PELDADOR

    Implements I_FORMULARIO
#Region "Metodos"
    ''' <summary>
    ''' Adds the taxable part of a concept (Total minus Exento) to an accumulator chosen by its
    ''' Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and any other code changes
    ''' nothing. Example: Total 500, Exento 200 and Reglamento 86 add 300 to PGR2. It accumulates,
    ''' so calling it twice for one concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares every deduction before tax is computed, matching type "D" with spaces and case
    ''' ignored. Captured deductions take a fixed amount from their capture fields. Uncaptured
    ''' deductions that keep a balance go to fnCALCULaSALDoCONCEPTo with mSALDOS and Operacion, but
    ''' only when AplicaSaldos is True. ProcesarCalculoNomina calls it with True and "N".
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, AplicaSaldos As Boolean, Operacion As String)

        Try
            Dim DEDUCCION As CLS_CONCEPTO
            For Each DEDUCCION In mCONCEPTOS
                If DEDUCCION.TipoConcepto.Trim.ToUpper = "D" Then
                    If DEDUCCION.Capturado = True Then
                        ' Cap1, then Cap2, then Cap3: the first nonzero one wins, and a negative
                        ' value counts as nonzero. Example: Cap1 0, Cap2 150 and Cap3 200 give a
                        ' Total of 150. All three at zero give 0.
                        If DEDUCCION.Cap1 <> 0 Then
                            DEDUCCION.Total = DEDUCCION.Cap1
                        Else
                            If DEDUCCION.Cap2 <> 0 Then
                                DEDUCCION.Total = DEDUCCION.Cap2
                            Else
                                If DEDUCCION.Cap3 <> 0 Then
                                    DEDUCCION.Total = DEDUCCION.Cap3
                                Else
                                    DEDUCCION.Total = 0
                                End If
                            End If
                        End If
                    Else
                        If AplicaSaldos = True Then
                            If DEDUCCION.IsManejaSaldo = True Then
                                fnCALCULaSALDoCONCEPTo(DEDUCCION, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Both fields are cleared for every deduction whichever branch ran, so a
                    ' deduction never carries an exempt or taxable split into later totals.
                    DEDUCCION.Exento = 0
                    DEDUCCION.Gravado = 0
                End If
            Next

        Catch ex As Exception
            ' An exception stops the loop, and deductions already visited keep the values written
            ' to them.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that DateDiff places more than zero days
    ''' before now: this year's date if so, otherwise last year's. Example: hired 15/03/2010 and now
    ''' 10/06/2024 gives 15/03/2024. The same hire date with now at 01/02/2024 gives 15/03/2023.
    ''' </summary>
    Private Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim AuxiliarA1 As Date
        Dim AuxiliarA2 As Date
        Dim CadenaAuxA1 As String
        Dim AuxiliarDD As Integer
        Dim AuxiliarMM As Integer

        AuxiliarMM = FechaIngreso.Month
        AuxiliarDD = FechaIngreso.Day

        ' A 29 February hire date has no match in a non-leap year, so that year's anniversary is
        ' taken as 28 February.
        If (AuxiliarMM = 2 And AuxiliarDD = 29) Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                CadenaAuxA1 = (AuxiliarDD - 1) & "/" & AuxiliarMM & "/" & Date.Now.Year.ToString
                ' Jumps past the general string so the 28 February form is kept.
                GoTo fnUltimoAniversario000
            End If
        End If
        CadenaAuxA1 = AuxiliarDD & "/" & AuxiliarMM & "/" & Date.Now.Year.ToString
fnUltimoAniversario000:
        ' The string is built in day/month/year order, so Convert.ToDateTime must run under a
        ' culture that reads dates in that order.
        AuxiliarA1 = Convert.ToDateTime(CadenaAuxA1)

        ' When the anniversary has not yet passed this year, the Else branch falls back to the
        ' previous year.
        If CInt(DateDiff(DateInterval.Day, AuxiliarA1, Date.Now)) > 0 Then
            AuxiliarA2 = AuxiliarA1
        Else
            ' The leap test is repeated for the previous year because its leap status can differ
            ' from this year's. Example: hired 29/02/2000 and now 10/01/2024 gives 29/02/2024,
            ' which is still ahead, so the previous year 2023, not a leap year, yields 28/02/2023.
            If (AuxiliarMM = 2 And AuxiliarDD = 29) Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    CadenaAuxA1 = (AuxiliarDD - 1) & "/" & AuxiliarMM & "/" & (Date.Now.Year - 1)
                    GoTo fnUltimoAniversario001
                End If
            End If
            CadenaAuxA1 = AuxiliarDD & "/" & AuxiliarMM & "/" & (Date.Now.Year - 1)
fnUltimoAniversario001:
            AuxiliarA2 = Convert.ToDateTime(CadenaAuxA1)
        End If
        Return AuxiliarA2
    End Function
    ''' <summary>
    ''' Calculates one worker's regular payroll into mCONCEPTOS. Each routine reads and writes the
    ''' shared collection, so the order of calls below is part of the result; moving a call can
    ''' change what later routines see.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try
            ' A worker runs the full calculation when flagged for payroll, or when incapacity days
            ' reach or exceed worked days. Everyone else goes to c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Or mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados Then
                ' Day-count concepts run first, followed by the perception routines from 122
                ' onward.
                c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspensionoCastigo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNETO_DiasNetos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_FondoAhorroDic(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_12_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_Gratificaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_14_RetroActivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22A_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_24_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_29_OtrasPercep(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40A_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41A_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_46_Ajuste_Neto_Ant(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Once all perceptions are set, the perception total, exempt part and taxable part
                ' are computed before any deduction or tax step.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Captured deductions are fixed and balances applied before the tax routines run.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' Periods using table "99" pick the tax routine from
                ' gPARAMS02.ISPTProyectaPeriodo, where any value other than 1, 2 or 3 runs none.
                ' Other tables use d_51_ISPT_SegunTabla. The same selection is repeated in each
                ' recalculation below.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54D_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_SOLO_POR_AYUDAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_68_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_73_SUELDOPAGADODEMAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Provisions run after all deductions. Then perceptions, deductions, the net
                ' (CHEQ) and the two-percent concept are totalled again, so the net target block
                ' below starts from current totals.
                c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Re-solve concept 50 only when the SUNE target is positive and differs from the
                ' target stored in 50.Cap3 by the last solve. Otherwise the Else branch keeps the
                ' amount solved for that target, or clears 50 when there is no target, and
                ' recomputes totals and tax.
                If mCONCEPTOS("SUNE").Total > 0 And Not mCONCEPTOS("50").Cap3 = mCONCEPTOS("SUNE").Total Then
                    Dim mCONCEPTO As CLS_CONCEPTO
                    Dim mTotalPercepciones As Double = 0
                    Dim mTotalDeducciones As Double = 0
                    ' Positive totals of concepts typed exactly "P" with Totaliza set are summed
                    ' as perceptions. Negative ones are added as positive amounts to
                    ' mTotalDeducciones.
                    For Each mCONCEPTO In mCONCEPTOS
                        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                            If mCONCEPTO.Total > 0 Then
                                mTotalPercepciones += mCONCEPTO.Total
                            Else
                                mTotalDeducciones -= mCONCEPTO.Total
                            End If
                        End If
                    Next
                    Dim Tol As Double = 0.1
                    ' Only this fixed set of perception concepts enters the first net estimate.
                    Dim mPercepcionSinPrimaDom As Double = mCONCEPTOS("01").Total + mCONCEPTOS("22").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("42").Total + mCONCEPTOS("43").Total + mCONCEPTOS("45").Total
                    Dim mAjuste As Double = mTotalPercepciones - mPercepcionSinPrimaDom
                    Dim TotalDed As Double = mCONCEPTOS("51").Total + mCONCEPTOS("52").Total + mCONCEPTOS("52A").Total + mCONCEPTOS("54").Total + mCONCEPTOS("54A").Total + mCONCEPTOS("54D").Total + mCONCEPTOS("68").Total
                    Dim TotalDed2 As Double = mCONCEPTOS("DEDU").Total - TotalDed
                    ' TotalDedCF works out to TotalDed, because DEDU cancels in DEDU − (DEDU −
                    ' TotalDed). The net therefore counts only the seven listed deductions.
                    Dim TotalDedCF As Double = mCONCEPTOS("DEDU").Total - TotalDed2
                    ' Since mTotalPercepciones − mAjuste equals mPercepcionSinPrimaDom, this is
                    ' the listed perceptions less negative P amounts less the seven deductions.
                    ' Example: listed perceptions 900, no negative P and deductions 100 give 800.
                    ' With SUNE at 1000, concept 50 starts at 200.
                    Dim mDiferencia As Double = mTotalPercepciones - mAjuste - mTotalDeducciones - TotalDedCF

                    Dim mAjuste2, TotalNeto As Double
                    mAjuste2 = mCONCEPTOS("SUNE").Total - mDiferencia
                    TotalNeto = mCONCEPTOS("SUNE").Total - mDiferencia
                    Dim mAjusteNeto As Double = mAjuste2
                    mCONCEPTOS("50").Total = mAjusteNeto
                    mCONCEPTOS("50").Gravado = mAjusteNeto
                    ' Each pass recomputes totals and tax with the current 50 and corrects it. The
                    ' loop stops when the net is 0 or when SUNE minus the net is 0.1 or less,
                    ' which includes a net above the target.
                    Do While mDiferencia > 0 And TotalNeto > Tol
                        ' The full total, tax, deduction and net chain must rerun each pass
                        ' because a change to 50 changes the taxable base and therefore the tax.
                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        mTotalPercepciones = 0
                        mTotalDeducciones = 0
                        For Each mCONCEPTO In mCONCEPTOS
                            If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                                If mCONCEPTO.Total > 0 Then
                                    mTotalPercepciones += mCONCEPTO.Total
                                Else
                                    mTotalDeducciones -= mCONCEPTO.Total
                                End If
                            End If
                        Next
                        mPercepcionSinPrimaDom = mCONCEPTOS("01").Total + mCONCEPTOS("16A").Total + mCONCEPTOS("22").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("42").Total + mCONCEPTOS("43").Total + mCONCEPTOS("45").Total
                        mAjuste = mTotalPercepciones - mPercepcionSinPrimaDom
                        ' From here the net uses all positive P totals, including any change in
                        ' 50, less negative P amounts, before the seven deductions are subtracted.
                        Dim mTotaldedAnt As Double = mTotalPercepciones - mTotalDeducciones
                        TotalDed = mCONCEPTOS("51").Total + mCONCEPTOS("52").Total + mCONCEPTOS("52A").Total + mCONCEPTOS("54").Total + mCONCEPTOS("54A").Total + mCONCEPTOS("54D").Total + mCONCEPTOS("68").Total
                        TotalDed2 = mCONCEPTOS("DEDU").Total - TotalDed
                        TotalDedCF = mCONCEPTOS("DEDU").Total - TotalDed2
                        mDiferencia = mTotaldedAnt - TotalDedCF
                        ' A negative net is clamped to 0, which ends the loop.
                        mDiferencia = IIf(mDiferencia < 0, 0, mDiferencia)
                        ' mAjuste2 accumulates the remaining gap instead of being recomputed.
                        ' Example: 50 at 200, a SUNE of 1000 and a new net of 970 give 230, with a
                        ' gap of 30 still above Tol.
                        mAjuste2 += mCONCEPTOS("SUNE").Total - mDiferencia
                        mAjuste2 = IIf(mAjuste2 < 0, 0, mAjuste2)
                        TotalNeto = mCONCEPTOS("SUNE").Total - mDiferencia
                        ' 50 is only rewritten while the net is positive, below the target and
                        ' still more than Tol away from it.
                        If mDiferencia > 0 And mDiferencia < mCONCEPTOS("SUNE").Total And TotalNeto > Tol Then
                            mAjusteNeto = mAjuste2
                            mCONCEPTOS("50").Total = mAjusteNeto
                            mCONCEPTOS("50").Gravado = mAjusteNeto
                        End If
                    Loop
                    ' Storing the solved amount in Cap1 and the target in Cap3 lets the test above
                    ' skip solving on the next run with an unchanged SUNE. The Else branch then
                    ' reuses Cap1.
                    mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Total
                    mCONCEPTOS("50").Cap3 = mCONCEPTOS("SUNE").Total
                    mCONCEPTOS("50").Capturado = True
                    ' One more full recalculation, so totals, tax and net reflect the final value
                    ' of 50.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    mTotalPercepciones = 0
                    mTotalDeducciones = 0
                    For Each mCONCEPTO In mCONCEPTOS
                        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                            If mCONCEPTO.Total > 0 Then
                                mTotalPercepciones += mCONCEPTO.Total
                            Else
                                mTotalDeducciones -= mCONCEPTO.Total
                            End If
                        End If
                    Next
                    mPercepcionSinPrimaDom = mCONCEPTOS("01").Total + mCONCEPTOS("16A").Total + mCONCEPTOS("22").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("42").Total + mCONCEPTOS("43").Total + mCONCEPTOS("45").Total
                    mAjuste = mTotalPercepciones - mPercepcionSinPrimaDom
                    Dim mTotaldedAnt2 As Double = mTotalPercepciones - mTotalDeducciones
                    TotalDed = mCONCEPTOS("51").Total + mCONCEPTOS("52").Total + mCONCEPTOS("52A").Total + mCONCEPTOS("54").Total + mCONCEPTOS("54A").Total + mCONCEPTOS("54D").Total + mCONCEPTOS("68").Total
                    TotalDed2 = mCONCEPTOS("DEDU").Total - TotalDed
                    TotalDedCF = mCONCEPTOS("DEDU").Total - TotalDed2
                    mDiferencia = mTotaldedAnt2 - TotalDedCF
                    mDiferencia = IIf(mDiferencia < 0, 0, mDiferencia)
                    ' Applies the loop's correction rule once more to the freshly recomputed
                    ' totals, and may update 50's Total and Gravado.
                    mAjuste2 += mCONCEPTOS("SUNE").Total - mDiferencia
                    mAjuste2 = IIf(mAjuste2 < 0, 0, mAjuste2)
                    TotalNeto = mCONCEPTOS("SUNE").Total - mDiferencia

                    If mDiferencia > 0 And mDiferencia < mCONCEPTOS("SUNE").Total And TotalNeto > Tol Then
                        mAjusteNeto = mAjuste2
                        mCONCEPTOS("50").Total = mAjusteNeto
                        mCONCEPTOS("50").Gravado = mAjusteNeto
                    End If
                Else
                    ' A target already solved (SUNE equal to Cap3) pays its solved amount, Cap1,
                    ' again. Without a target the captured values and the flag are cleared, so a
                    ' stale adjustment cannot survive into the totals below.
                    If mCONCEPTOS("SUNE").Total <= 0 Then
                        mCONCEPTOS("50").Cap1 = 0
                        mCONCEPTOS("50").Cap3 = 0
                        mCONCEPTOS("50").Capturado = False
                    End If
                    ' With no target, Cap1 has just been cleared, so 50 becomes 0. With an
                    ' unchanged target, 50 gets the previously solved amount.
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                    mCONCEPTOS("50").Gravado = mCONCEPTOS("50").Cap1
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            Else
                ' Workers that are not calculated still get their concepts set by
                ' c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Any exception stops the remaining steps. Concepts already written keep their partial
            ' values, and only a message box reports the error.
            MessageBox.Show("CLS_PELDADOR.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Calculates the aguinaldo for one worker into mCONCEPTOS. It starts from the DAGU day count,
    ''' then computes perception 30 and the 890Z adjustment, then totals with the exempt and taxable
    ''' split.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' Only the payroll flag is checked here, with no incapacity comparison as in
            ' ProcesarCalculoNomina.
            If mTRABAJADOR.CalcularNomina = True Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax here comes only from d_51B_REGLAMENTO_86_, which runs after the taxable
                ' total; the ISPT table selection is not used.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled again after the deduction routines. Then deductions,
                ' the net and the two-percent concept are totalled, in the same closing order as
                ' the payroll pass.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' A failure stops the chain and leaves partially updated concepts, reported only in a
            ' message box.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
