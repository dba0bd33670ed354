' Runs one worker's payroll calculation, and separately the aguinaldo calculation, by calling
' concept routines in a fixed order over one shared concept collection addressed by code ("PERC",
' "DEDU", "50", "SUNE" and others). Each stage writes totals into that collection, and later
' stages run after them. ProcesarCalculoNomina computes day counts, then perceptions and general
' totals. It then computes deductions and taxes, then provisions, and finally runs an iterative
' adjustment that sets concept "50" toward the target in "SUNE". fnAplicaSaldoSyDeducciones fixes
' deduction totals before taxes, and fnUltimoAniversario returns the most recent anniversary of a
' date. Failures show a message box and are rethrown to the caller.
Option Explicit On
Imports System.Windows.Forms
Imports System.Globalization

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.SALARIO
Imports LORVAVEX.ESPIRIT.CALCULO.VALIDACION
Imports LORVAVEX.ESPIRIT.CALCULO.IMSS
Imports LORVAVEX.ESPIRIT.CALCULO.COLECTIVO
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITO
Imports LORVAVEX.ESPIRIT.CALCULO.PROVISION
Imports LORVAVEX.ESPIRIT.CALCULO.VACACIONES


Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

#Region "Methods"
    ''' <summary>
    ''' Sets the Total of every deduction concept (type "D") before taxes and other deductions run.
    ''' A captured deduction takes its first nonzero capture value. An uncaptured one is
    ''' recalculated from mSALDOS only when AplicaSaldos is True and the concept keeps a balance;
    ''' otherwise its Total is left as it was. Exento and Gravado are cleared on every deduction
    ''' concept whichever branch is taken.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim eCONCEPTOAp As CLS_CONCEPTO

        Try
            For Each eCONCEPTOAp In mCONCEPTOS
                ' The type is trimmed and upper-cased, so " d" also counts as a deduction;
                ' concepts of every other type are not touched.
                If eCONCEPTOAp.TipoConcepto.Trim.ToUpper = "D" Then
                    If eCONCEPTOAp.Capturado Then
                        ' Cap1 wins over Cap2, and Cap2 over Cap3: with Cap1 = 0, Cap2 = 150 and
                        ' Cap3 = 200 the Total becomes 150. A negative capture is nonzero and is
                        ' taken as is.
                        If eCONCEPTOAp.Cap1 <> 0 Then
                            eCONCEPTOAp.Total = eCONCEPTOAp.Cap1
                        ElseIf eCONCEPTOAp.Cap2 <> 0 Then
                            eCONCEPTOAp.Total = eCONCEPTOAp.Cap2
                        ElseIf eCONCEPTOAp.Cap3 <> 0 Then
                            eCONCEPTOAp.Total = eCONCEPTOAp.Cap3
                        Else
                            ' A captured concept whose three capture values are all zero ends with
                            ' a Total of zero, not with its earlier value.
                            eCONCEPTOAp.Total = 0
                        End If
                    Else

                        ' Operacion is passed through unchanged to the balance routine;
                        ' ProcesarCalculoNomina calls this with "N".
                        If AplicaSaldos Then
                            If eCONCEPTOAp.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(eCONCEPTOAp, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Runs for captured and uncaptured deductions alike.
                    eCONCEPTOAp.Exento = 0
                    eCONCEPTOAp.Gravado = 0
                End If
            Next

        Catch ex As Exception
            ' The loop stops at the failing concept; concepts already processed keep their new
            ' totals, and Throw passes the original exception on.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that lies at least one full day before now.
    ''' It tries the current year first and falls back to the previous year. A 29 February hire date
    ''' becomes 28 February in a non-leap year, so the result is always a valid date.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim sDIA As Integer
        Dim sMES As Integer
        Dim sFechaAniversario As String
        Dim sFechaUltimoAniversario As Date

        sMES = FechaIngreso.Month
        sDIA = FechaIngreso.Day
        ' With the hire day on 29 February and the current year not leap, the anniversary text is
        ' built for 28 February of this year.
        If sMES = 2 And sDIA = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                sFechaAniversario = CStr(sDIA - 1) & "/" & sMES & "/" & Date.Now.Year.ToString
            Else
                sFechaAniversario = sDIA & "/" & sMES & "/" & Date.Now.Year.ToString
            End If


        Else
            sFechaAniversario = sDIA & "/" & sMES & "/" & Date.Now.Year.ToString

        End If

        ' The text is read in the day/month/year order built above, whatever the current
        ' culture.
        sFechaUltimoAniversario = DateTime.ParseExact(sFechaAniversario, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' DateDiff by days on the midnight anniversary against Date.Now counts whole elapsed days.
        ' An anniversary that is still ahead, or that falls today, gives zero or less, so the
        ' previous year's date is used instead. A March anniversary checked in June returns this
        ' year's date; checked in February it returns last year's.
        If CInt(DateDiff(DateInterval.Day, sFechaUltimoAniversario, Date.Now)) > 0 Then
            Return sFechaUltimoAniversario
        Else
            ' The leap-year test is repeated for the previous year, because that year may differ
            ' from the current one.
            If sMES = 2 And sDIA = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    ' Subtraction binds tighter than &, so the year minus one is computed before
                    ' it is joined into the text.
                    sFechaAniversario = CStr(sDIA - 1) & "/" & sMES & "/" & Date.Now.Year - 1
                Else
                    sFechaAniversario = sDIA & "/" & sMES & "/" & Date.Now.Year - 1
                End If

            Else
                sFechaAniversario = sDIA & "/" & sMES & "/" & Date.Now.Year - 1
            End If

            sFechaUltimoAniversario = DateTime.ParseExact(sFechaAniversario, "d/M/yyyy", CultureInfo.InvariantCulture)
            Return sFechaUltimoAniversario
        End If

    End Function


#End Region
    ''' <summary>
    ''' Computes a full payroll for one worker in stages. Day counts are figured first, then
    ''' perceptions, then the general totals PERC, EXEN and PGR1. Deductions and taxes come next,
    ''' and only when there is pay and days to pay. Provisions follow, then the "50"/"SUNE" net
    ''' adjustment, and last a final recompute of totals and the check amount. Every routine reads
    ''' and writes the same mCONCEPTOS, so the call order decides which values each step sees.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(
            ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina


        Dim dTotalPercepAntes As Double
        Dim dTotalDeduccioAntes As Double
        Dim dTotalPercepD51 As Double
        Dim dDiferenciaAjuste As Double
        Dim mTotalPercepA01 As Double
        Dim dTOTAL_DEDUCCIONES As Double
        Dim dTotal50 As Double
        Dim dDIFERENCIAS As Double
        Dim dDIFERENCIAS2 As Double
        Dim dTotalDeduccio As Double
        Dim dTotalNominaFinal As Double

        Try

            ' A worker flagged not to be calculated skips every stage and goes only through
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
                'CALCULOS PREVIOS
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' All day-count routines (c_ prefix) run before any perception routine, so the
                ' counts they write are already in mCONCEPTOS when amounts are computed.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The comparison trims but is case-sensitive, so only the exact text "SEMANAL"
                ' adds the seventh-day count here and the seventh-day perception below.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                '01-SUELDO
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                '01B-SEPTIMO DIA
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                '02A-FALTA INJUSTIFICADA
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02B-INCAPEG
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02C-INCAP. MATERNIDAD
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02D-INCAPACIDAD RT
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02E-PERMISO SOLIDARIO (PERMISO S/S. 100%)
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02F-PERMISO SIN SUELDO
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02G-RETARDO
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02H-SUSPENDIDO
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02I-PERMISO CON SUELDO
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02P-PERMISO DE PATERNIDAD
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '03-COMISIONES
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '04-CUARTOS EXTRAS
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '06-REMBOLSO INFONAVIT
                p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '10-HORAS EXTRAS  (POR EXCEL)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                '13-GRATIFICACION
                p_13_GRATIFICACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '15-TURNOS DOBLES + (PRIMA DE TERCER TURNO)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '16-BONO
                p_16_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '18-DESCANSO TRABAJADO
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '19-PRIMA DOMINICAL
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20-VACACIONES
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '21-PRIMA  VACACIONAL
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '22-Premio x Productividad _ Prima Riesgo
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '29-OTRAS PERCEPCIONES
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '40-PREMIO DE PUNTUALIDAD
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '41-PREMIO DE Asistencia
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '42-FONDO DE AHORRO
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                '45-VALES DESPENSA (% Compensacion)
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Placed after all other perception routines and before the general totals are
                ' summed.
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '49-PREVISION SOCIAL Exenta 
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '50-AJUSTE SUELDO NETO
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '------------------------ GENERALES --------------------------------------
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' The totals are recomputed here, after fnAplicaPercepciones, so they include
                ' every perception written above.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '-------------------------------------------------------------------------

                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_60_COSTO_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions and taxes run only when there are perceptions and either payroll days
                ' or vacation days. And/Or do not short-circuit, so all three lookups run every
                ' time. When the test fails, no deduction routine runs, but provisions and the
                ' final totals still do.
                If mCONCEPTOS.Item("PERC").Total <> 0 And (mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then
                    '------------- Otro Tipo de Percepciones

                    'Otras Percepciones
                    'GENERALES
                    'Nov 2021
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' When the first character of Modo_Operacion is "E", every ISR routine in this
                    ' block is skipped; IMSS and the remaining deductions below still run.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) <> "E" Then


                        ' With ISPT table "99", the tax routine is picked by ISPTProyectaPeriodo.
                        ' A value other than 1, 2 or 3 runs no tax routine at all. Any other table
                        ' uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then   'Frecuencia económica
                            'GENERALES
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 'Proyecta Ingreso para SUBSIDIO
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 'Proyecta Ingreso para ISPT
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 'Proyecta Ingreso para SUBSIDIOS en Cero
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select

                        Else


                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If


                        ' The additional ISR routines run in this fixed order after the base tax,
                        ' each over the same collection.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    End If
                    ' From here the deductions run whatever the operation mode, but still only
                    ' inside the perceptions/days test above.
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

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

                    d_71D_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End If
                '-------------------------------------------------------------------------------------------------

                'provisiones (Imss,Infonavit,Aguinaldo, Vacaciones, Prima Vac, SAR, 2%sn) (Salario  Fiscal)
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The net adjustment runs only when a positive target is in "SUNE" and it differs
                ' from the target stored in "50".Cap3 by a previous run. Cap3 is set to "SUNE" at
                ' the end of this branch. So a repeat run with the same target takes the Else
                ' branch, which clears "50".
                If (mCONCEPTOS.Item("SUNE").Total > 0) And (mCONCEPTOS.Item("50").Cap3 <> mCONCEPTOS.Item("SUNE").Total) Then
                    'Marzo 01 2023

                    Dim eCONCEPTOSE As CLS_CONCEPTO
                    Dim dTotalPercepA50 As Double
                    Dim dTotalPercepD50 As Double
                    Dim bCalculo50F As Boolean = False
                    dTotalPercepAntes = mCONCEPTOS.Item("PGR1").Total

                    ' Sums the totalizing perceptions: positive totals go into dTotalPercepA50 and
                    ' the size of negative ones into dTotalPercepD50. Totals of 1000, 200 and -50
                    ' give 1200 and 50.
                    For Each eCONCEPTOSE In mCONCEPTOS
                        If eCONCEPTOSE.TipoConcepto.Trim = "P" And eCONCEPTOSE.Totaliza Then
                            If eCONCEPTOSE.Total > 0 Then
                                dTotalPercepA50 = dTotalPercepA50 + eCONCEPTOSE.Total
                            Else
                                dTotalPercepD50 = dTotalPercepD50 - eCONCEPTOSE.Total
                            End If
                        End If
                    Next

                    Dim dPorc50 As Double = 0.01
                    mTotalPercepA01 = mCONCEPTOS.Item("01").Total

                    ' Algebraically, dDIFERENCIAS reduces to 51 + 51A + 52, and dDiferenciaAjuste
                    ' reduces to concept 01 minus the negative perceptions. The first estimate
                    ' dDIFERENCIAS2 is therefore 01 − negatives − (51 + 51A + 52).
                    dTotalPercepD51 = dTotalPercepA50 - mTotalPercepA01  'Total Percepcion-01
                    dTOTAL_DEDUCCIONES = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51A").Total + mCONCEPTOS.Item("52").Total
                    dTotal50 = mCONCEPTOS.Item("DEDU").Total - dTOTAL_DEDUCCIONES
                    dDIFERENCIAS = mCONCEPTOS.Item("DEDU").Total - dTotal50
                    dDiferenciaAjuste = dTotalPercepA50 - dTotalPercepD51 - dTotalPercepD50
                    dDIFERENCIAS2 = dDiferenciaAjuste - dDIFERENCIAS

                    ' Initial "50" is the target minus that estimate. With 01 = 5000, no
                    ' negatives, 51 + 51A + 52 = 600 and "SUNE" = 6000, the estimate is 4400 and
                    ' "50" starts at 1600.
                    Dim d50Final As Double = mCONCEPTOS.Item("SUNE").Total - dDIFERENCIAS2
                    dTotalNominaFinal = mCONCEPTOS.Item("SUNE").Total - dDIFERENCIAS2
                    Dim d50InicioE As Double = d50Final
                    mCONCEPTOS.Item("50").Total = d50InicioE
                    mCONCEPTOS.Item("50").Gravado = d50InicioE
                    '---------
                    Do While dDIFERENCIAS2 > 0 And dTotalNominaFinal > dPorc50 And dDIFERENCIAS2 < mCONCEPTOS.Item("SUNE").Total  'MOD Mar_2020


                        bCalculo50F = True
                        'Percepciones Modificadas
                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The recomputed PGR1 is overwritten with dDiferenciaAjuste before the tax
                        ' routine is chosen by the same rules as the first tax pass.
                        mCONCEPTOS.Item("PGR1").Total = dDiferenciaAjuste
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then   'Frecuencia económica
                            'GENERALES
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 'Proyecta Ingreso para SUBSIDIO
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 'Proyecta Ingreso para ISPT
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 'Proyecta Ingreso para SUBSIDIOS en Cero
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' Deductions, check amount and the 2% amount are refreshed after each tax
                        ' pass, so the next estimate uses the tax computed with the current "50".
                        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '------- Mar 01_2023----------

                        dTotalPercepA50 = 0
                        dTotalPercepD50 = 0
                        For Each eCONCEPTOSE In mCONCEPTOS
                            If eCONCEPTOSE.TipoConcepto.Trim = "P" And eCONCEPTOSE.Totaliza Then
                                If eCONCEPTOSE.Total > 0 Then
                                    dTotalPercepA50 = dTotalPercepA50 + eCONCEPTOSE.Total
                                Else
                                    dTotalPercepD50 = dTotalPercepD50 - eCONCEPTOSE.Total
                                End If
                            End If
                        Next

                        mTotalPercepA01 = mCONCEPTOS.Item("01").Total
                        dTotalPercepD51 = dTotalPercepA50 - mTotalPercepA01  'Total Percepcion-01
                        ' From the second pass on, dDiferenciaAjuste is all positive perceptions
                        ' minus negative ones. This differs from the first estimate, which started
                        ' from concept 01.
                        dDiferenciaAjuste = dTotalPercepA50 - dTotalPercepD50
                        '------------------------------
                        dTotalDeduccioAntes = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51A").Total + mCONCEPTOS.Item("52").Total
                        dTotal50 = mCONCEPTOS.Item("DEDU").Total - dTotalDeduccioAntes

                        dTotalDeduccio = mCONCEPTOS.Item("DEDU").Total - dTotal50
                        dDIFERENCIAS2 = dDiferenciaAjuste - dTotalDeduccio
                        ' The estimate is clamped at zero; a zero estimate ends the loop.
                        dDIFERENCIAS2 = IIf(dDIFERENCIAS2 < 0, 0, dDIFERENCIAS2)

                        '----------------

                        d50Final = d50Final + (mCONCEPTOS.Item("SUNE").Total - dDIFERENCIAS2)
                        d50Final = IIf(d50Final < 0, 0, d50Final)
                        dTotalNominaFinal = mCONCEPTOS.Item("SUNE").Total - dDIFERENCIAS2

                        ' "50" is written only when the loop will continue. On the pass that ends
                        ' the loop, "50" keeps the value from the previous pass, not the last
                        ' computed one.
                        If dDIFERENCIAS2 > 0 And dDIFERENCIAS2 < mCONCEPTOS.Item("SUNE").Total And dTotalNominaFinal > dPorc50 Then
                            'Control de Pasos
                            '-----
                            Dim d50InicioB50 As Double = d50Final
                            mCONCEPTOS.Item("50").Total = d50InicioB50
                            mCONCEPTOS.Item("50").Gravado = d50InicioB50
                            '------
                        End If

                    Loop
                    ' The final "50" and its target are stored as captured values; Cap3 is what
                    ' the entry test at the top of this branch compares against next time.
                    mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("50").Total
                    mCONCEPTOS.Item("50").Cap3 = mCONCEPTOS.Item("SUNE").Total
                    mCONCEPTOS.Item("50").Capturado = True
                    ' When no pass ran, "50" and the target "SUNE" are cleared, but "50" stays
                    ' marked as captured.
                    If bCalculo50F = False Then
                        mCONCEPTOS.Item("50").Cap1 = 0
                        mCONCEPTOS.Item("50").Cap3 = 0
                        mCONCEPTOS.Item("50").Total = 0
                        mCONCEPTOS.Item("50").Gravado = 0
                        mCONCEPTOS.Item("50").Capturado = True
                        mCONCEPTOS.Item("SUNE").Total = 0
                    End If

                Else
                    ' Without an adjustment, "50" is cleared and marked not captured. Totals, tax,
                    ' deductions, check amount and the 2% amount are then computed once with that
                    ' zero value.
                    mCONCEPTOS.Item("50").Cap1 = 0
                    mCONCEPTOS.Item("50").Cap3 = 0
                    mCONCEPTOS.Item("50").Total = 0
                    mCONCEPTOS.Item("50").Gravado = 0
                    mCONCEPTOS.Item("50").Capturado = False
                    'Percepciones Modificadas
                    '-------------------------------------------------------
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    If mPERIODO.Tabla_Ispt.Trim = "99" Then   'Frecuencia económica
                        'GENERALES
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'Proyecta Ingreso para SUBSIDIO
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'Proyecta Ingreso para ISPT
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'Proyecta Ingreso para SUBSIDIOS en Cero
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Both branches end with the totals and the check amount recomputed, so they
                ' reflect the final "50" and tax.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Runs instead of the whole calculation when the worker is flagged not to be
                ' calculated.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            ' Any error stops the rest of this worker's calculation. Concepts already written
            ' keep their values; a message is shown and the error is passed to the caller.
            MessageBox.Show("CLS_NASAF.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Computes an aguinaldo payment for one worker. Days come first, then the aguinaldo
    ''' perception, the "50" and 890Z adjustments, and the totals. Tax is chosen by the Reglamento
    ''' of concept "30". A short set of deductions follows, then totals and the check amount. Unlike
    ''' the regular payroll, this path does not look at Tabla_Ispt, Modo_Operacion or a
    ''' perceptions/days test before taxes.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJADOR.CalcularNomina = True Then
                'DIAS DE AGUINALDO
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '**********************************************************
                'GENERALES
                '+-----------PERCEPCIONES -----------------
                '--------------------------------
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '--------------------------------

                '50-AJUSTE SUELDO NETO
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs after the "50" adjustment routine and before the totals, so the totals
                ' include both.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'MODIFICADO 30_OCT_2020
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 'Proyecta Ingreso para SUBSIDIO
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 'Proyecta Ingreso para ISPT
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 'Proyecta Ingreso para SUBSIDIOS en Cero
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select

                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only these three deductions are applied for aguinaldo.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'GENERALES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The 2% amount is computed last, after the check amount.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' A worker flagged not to be calculated gets only the not-calculated routine, as
                ' in the regular payroll.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' The message names this routine; Throw passes the original exception on, leaving any
            ' concepts already written as they are.
            MessageBox.Show("CLS_NASAF.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

End Class
