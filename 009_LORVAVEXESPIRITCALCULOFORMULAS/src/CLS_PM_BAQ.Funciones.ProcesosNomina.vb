' Runs the payroll calculation sequences for one worker: the ordinary period, the year-end bonus,
' the savings-fund payout and the PTU payment, each as an entry point of I_FORMULARIO that calls
' concept routines in a fixed order. Every routine reads and writes the same mCONCEPTOS
' collection, so a later step sees the totals that earlier steps left behind, and the order of
' calls is part of the result. Day counters come first, then perceptions, then the aggregate
' totals, then deductions and tax, then the totals and net amount again. Two helpers fill any
' totals still missing from captured values, and fnUltimoAniversario gives the latest anniversary
' of a hire date.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Globalization

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

#Region "FUNCIONES FIJAS DE ESTE FORMULARIO "
    ''' <summary>
    ''' Walks every concept and handles only type "P" whose Total is still exactly zero, so any
    ''' total already set by an individual perception routine is kept. A captured concept takes the
    ''' first nonzero of Cap1, Cap2 and Cap3, checked in that order. For example, Cap1=0, Cap2=150
    ''' and Cap3=80 give a Total of 150.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim vConcepto As CLS_CONCEPTO
            For Each vConcepto In mCONCEPTOS
                ' Uses And, not AndAlso, so both tests always run. The type code is trimmed and
                ' upper-cased, so " p " also matches.
                If vConcepto.TipoConcepto.Trim().ToUpper = "P" And vConcepto.Total = 0.0 Then
                    If vConcepto.Capturado Then
                        If vConcepto.Cap1 <> 0.0 Then
                            vConcepto.Total = vConcepto.Cap1
                        ElseIf vConcepto.Cap2 <> 0.0 Then
                            vConcepto.Total = vConcepto.Cap2
                        ElseIf vConcepto.Cap3 <> 0.0 Then
                            vConcepto.Total = vConcepto.Cap3
                        Else
                            ' A captured concept with all three values at zero keeps a Total of
                            ' zero, but its Exento and Gravado are still rewritten below.
                            vConcepto.Total = 0.0
                        End If
                    End If
                    ' Exento is reset to zero for every handled perception, whether or not it was
                    ' captured.
                    vConcepto.Exento = 0.0
                    ' The comparison is exact and case-sensitive, with no trim. Only ClaseCon
                    ' "NORMAL" makes the whole Total taxable; any other class leaves Gravado at 0.
                    vConcepto.Gravado = IIf(vConcepto.ClaseCon = "NORMAL", vConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            ' The exception is not rethrown, so the concepts after the failing one stay
            ' unprocessed and the caller carries on with its next step.
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles every type "D" concept, whatever its current Total, so a captured value overwrites a
    ''' total set earlier, even with zero when all three captures are zero. The Cap1, Cap2, Cap3
    ''' priority is the same as for perceptions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            Dim vConcepto As CLS_CONCEPTO
            For Each vConcepto In mCONCEPTOS
                If vConcepto.TipoConcepto.Trim().ToUpper = "D" Then
                    If vConcepto.Capturado Then
                        If vConcepto.Cap1 <> 0.0 Then
                            vConcepto.Total = vConcepto.Cap1
                        ElseIf vConcepto.Cap2 <> 0.0 Then
                            vConcepto.Total = vConcepto.Cap2
                        ElseIf vConcepto.Cap3 <> 0.0 Then
                            vConcepto.Total = vConcepto.Cap3
                        Else
                            vConcepto.Total = 0.0
                        End If
                    ElseIf (AplicaSaldos) Then
                        If vConcepto.IsManejaSaldo Then
                            ' Operacion is passed through unchanged and lets the balance routine
                            ' tell the calling run apart.
                            fnCALCULaSALDoCONCEPTo(vConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are zeroed for every
                    ' deduction concept, including balance-driven ones.
                    vConcepto.Exento = 0.0
                    vConcepto.Gravado = 0.0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
            ' Unlike fnAplicaPercepciones, this rethrows. In ProcesarCalculoNomina the outer Catch
            ' then shows a second message and skips every remaining step of that run.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso on or before today. It tries the current
    ''' year first and falls back to the previous year. A 29 February hire date becomes 28 February
    ''' in any year that is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim strFecha As String
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        ' Both tests are evaluated, because the operator is And. Only the exact 29 February case
        ' needs the leap-year adjustment.
        If Mes = 2 And Dia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                ' In a non-leap current year, 29/2 would not parse, so the day drops to 28, giving
                ' "28/2/" followed by the year.
                strFecha = CStr(Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString()
            Else
                strFecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString()
            End If
        Else
            strFecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString()
        End If

        ' The string is built day first and parsed with that exact day/month/year pattern,
        ' whatever the current culture.
        Dim Fecha As Date = Date.ParseExact(strFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' The week arguments have no effect for DateInterval.Day. When this year's date is not yet
        ' reached by today, the previous year is used instead.
        If CInt(DateDiff(DateInterval.Day, Fecha, Date.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) >= 0 Then
            ' Fecha is at midnight and Date.Now is not earlier on the same day, so an anniversary
            ' that falls today is returned as today. For example, a hire on 15/3/2010 checked on
            ' 20/3/2024 gives 15/3/2024.
            Return Fecha
        Else
            ' The previous year needs its own leap check. For example, a 29/2/2016 hire checked on
            ' 1/2/2024 falls back to 2023, which is not a leap year, and so gives 28/2/2023.
            If Mes = 2 And Dia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    strFecha = CStr(Dia - 1) & "/" & Mes & "/" & (Date.Now.Year - 1)
                Else
                    strFecha = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
                End If
            Else
                ' For example, a hire on 15/3/2010 checked on 10/2/2024 gives a negative day
                ' difference for 15/3/2024, so 15/3/2023 is returned.
                strFecha = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
            End If
            Fecha = Date.ParseExact(strFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
            Return Fecha
        End If
    End Function

#End Region
    ''' <summary>
    ''' Main period calculation. A worker with CalcularNomina off gets only the not-calculated step.
    ''' Otherwise day counts are computed first, because the later perception and deduction routines
    ''' run on the same collection after them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' This flag alone chooses between the full calculation and the not-calculated branch.
            If mTRABAJADOR.CalcularNomina Then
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
                ' This day routine is the only one here that also receives the yearly, balance and
                ' overtime collections.
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The category is trimmed but compared case-sensitively, so only "SEMANAL" adds
                ' the seventh-day counters. The same test guards the seventh-day perceptions
                ' further on.
                If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '--------------- INICIO PROCESAR CONCEPTOS DE NOMINA -------------->

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' This block, through the provisions, runs only when the first character of
                    ' gPARAMS02.Modo_Operacion is "A". An empty mode yields "" from Mid, so the
                    ' run skips straight to the closing totals and net amount.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    If mPERIODO.Categoria.Trim() = "SEMANAL" Then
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

                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15B_Tarjeta_One_Card_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15C_Beneficios_Sociales_Sindicales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_45P_Prevision_Social(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Runs after every individual perception routine, so only perceptions still at
                    ' zero take captured values. It must come before the aggregate totals that
                    ' follow, or those values would be left out of them.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    c_FPEN_FONDO_PENSION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions and tax run only when the perceptions total is nonzero and either
                    ' DNOM or DVAC is nonzero. For example, PERC=5000, DNOM=0 and DVAC=3 pass the
                    ' test, while PERC=0 skips every deduction. And and Or evaluate all three
                    ' lookups every time.
                    If mCONCEPTOS("PERC").Total <> 0.0 And (mCONCEPTOS("DNOM").Total <> 0.0 Or mCONCEPTOS("DVAC").Total <> 0.0) Then
                        ' Passes True, so non-captured concepts that handle balances take their
                        ' amount from mSALDOS. Captured deductions are filled in before the tax
                        ' routines run.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' Table "99" picks the tax routine from gPARAMS02.ISPTProyectaPeriodo. A
                        ' value other than 1, 2 or 3 matches no Case, so no tax routine from this
                        ' Select runs.
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                'caso 0 no existe para la opcion nueva
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            ' Any table code other than "99" goes through the table-based routine
                            ' instead of the Select.
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The provision routines run whether or not the deduction test above passed,
                    ' but only in mode "A".
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' These three run for every calculated worker in any mode. In mode "A" this is the
                ' second perceptions-total call, made after all deductions are in place.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '--------------- FIN PROCESAR CONCEPTOS DE NOMINA -------------->
        Catch ex As Exception
            ' The message is shown and the Sub returns normally, so the caller cannot tell that
            ' the run stopped partway.
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Bonus run. It counts days, computes the bonus and its adjustment, then totals, and applies
    ''' tax according to the Reglamento of concept "30". Unlike the period run, there is no test on
    ''' the perceptions total or on the days before the deductions.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Reglamento 80 reuses the same ISPTProyectaPeriodo choice as the period run,
                ' without looking at Tabla_Ispt. A value of 86 uses the other tax routine, and any
                ' other value applies no tax at all.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' These deductions run for every calculated worker, whichever tax branch was
                ' taken.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Totals are recomputed after the deductions, so the net amount reflects tax and
                ' the other deductions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here this step runs after the net amount. In the period run it runs before the
                ' closing totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund payout. It has no else branch, so a worker with CalcularNomina off gets no
    ''' not-calculated step, unlike the other runs. No tax or deduction routine is called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perceptions total is computed here and again after the exempt and taxable
                ' totals. The second call sits just before the deductions total and the net
                ' amount.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. It computes days and the payment, then totals, then its own tax routine and one
    ''' deduction. There is no taxable-perception total step, unlike the other runs.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This tax routine is called for every calculated worker, with no condition on a
                ' Reglamento value.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perceptions total is not recomputed after the deductions, so the net amount
                ' uses the value computed before the tax step.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the other runs, the error is only shown and the Sub returns normally.
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub


End Class
