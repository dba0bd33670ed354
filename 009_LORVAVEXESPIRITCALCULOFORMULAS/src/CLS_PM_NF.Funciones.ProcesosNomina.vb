' Computes one worker's payroll concepts for four run types, each through an I_FORMULARIO entry
' point that calls this class's concept routines in a fixed order against one shared concept
' collection. In the regular run, day counts are worked out first, then earnings, then the total,
' exempt and taxed figures, then tax and other deductions, and last the totals and net amount.
' This order lets each step read totals that earlier steps have written. Two helpers fill in
' captured amounts for earning and deduction concepts and clear their exempt and taxed parts, and
' a date helper finds the latest hire anniversary. Every entry point shows an error and rethrows
' it.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms

Imports MINETRA.INVERT.CALCULO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_PM_NF
        Implements I_FORMULARIO

        ''' <summary>
        ''' Fills in earning concepts (type "P") that no earlier routine has given a total. Earning
        ''' routines only set Total, so this pass picks up amounts that were typed in by hand.
        ''' ProcesarCalculoNomina calls it after every p_ routine and before PERC is summed, so
        ''' captured earnings are part of that sum. The parameters besides mCONCEPTOS are not read
        ''' here.
        ''' </summary>
        Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal Operacion As String)

            ' Each concept in the loop is changed in place, so every change is seen through
            ' mCONCEPTOS by later steps.
            Dim conceptoP As CLS_CONCEPTO

            ' Errors are shown but not rethrown, so the caller goes on to the deduction and tax
            ' steps with whatever concepts were filled before the failure.
            Try

                '3.- Calculo de las PERCEPCIONES de menor valor a mayor
                For Each conceptoP In mCONCEPTOS

                    ' A nonzero Total means an earlier routine has already calculated this
                    ' concept, so it is left untouched. The code type is trimmed and upper-cased,
                    ' so " p" also matches.
                    If conceptoP.TipoConcepto.Trim.ToUpper = "P" And conceptoP.Total = 0 Then

                        ' Concepts that are not captured keep Total at zero. They still go through
                        ' the exempt and taxed reset below.
                        If conceptoP.Capturado Then

                            ' The first nonzero capture field wins, in the order Cap1, Cap2, Cap3.
                            ' For example, Cap1 = 0, Cap2 = 150 and Cap3 = 90 gives a Total of
                            ' 150, and Cap3 is ignored.
                            If conceptoP.Cap1 <> 0 Then
                                conceptoP.Total = conceptoP.Cap1
                            ElseIf conceptoP.Cap2 <> 0 Then
                                conceptoP.Total = conceptoP.Cap2
                            ElseIf conceptoP.Cap3 <> 0 Then
                                conceptoP.Total = conceptoP.Cap3
                            Else
                                conceptoP.Total = 0
                            End If

                        End If

                        ' All of an earning is treated as taxed when its ClaseCon is exactly
                        ' "NORMAL", and otherwise it gets no taxed or exempt part. For example, a
                        ' NORMAL concept with a Total of 500 gets Gravado 500 and Exento 0. The
                        ' class text is compared without trimming or changing case.
                        conceptoP.Exento = 0 : conceptoP.Gravado = IIf((conceptoP.ClaseCon = "NORMAL"), conceptoP.Total, 0)

                    End If

                Next

            Catch ex As Exception

                MessageBox.Show("fnAplicaPercepciones : " & ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Sets the amount of every deduction concept (type "D"). Unlike the earnings pass, it does
        ''' not check Total first, so a captured deduction replaces any earlier value. Deductions
        ''' that are not captured can take their amount from a tracked balance through
        ''' fnCALCULaSALDoCONCEPTo when AplicaSaldos is True. Operacion is passed on to that call
        ''' unchanged. The regular run calls this once, with True and "N", before income tax and the
        ''' other deduction routines.
        ''' </summary>
        Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                                 ByVal AplicaSaldos As Boolean,
                                                 ByVal Operacion As String)

            Dim conceptoD As CLS_CONCEPTO

            Try

                '4.- Calculo de deducciones
                For Each conceptoD In mCONCEPTOS

                    If conceptoD.TipoConcepto.Trim.ToUpper = "D" Then

                        ' For a captured deduction, the capture fields are read in the same order
                        ' as for earnings (Cap1, then Cap2, then Cap3). If all three are zero, the
                        ' Total is forced to zero.
                        If conceptoD.Capturado Then

                            If conceptoD.Cap1 <> 0 Then
                                conceptoD.Total = conceptoD.Cap1
                            ElseIf conceptoD.Cap2 <> 0 Then
                                conceptoD.Total = conceptoD.Cap2
                            ElseIf conceptoD.Cap3 <> 0 Then
                                conceptoD.Total = conceptoD.Cap3
                            Else
                                conceptoD.Total = 0
                            End If

                        Else
                            ' A balance is applied only to deductions that are not captured and
                            ' that are flagged as handling a balance. A captured amount always
                            ' wins over the balance.
                            If AplicaSaldos AndAlso conceptoD.IsManejaSaldo Then : fnCALCULaSALDoCONCEPTo(conceptoD, mSALDOS, Operacion) : End If
                        End If

                        ' Deductions never carry an exempt or taxed part, so both are zeroed every
                        ' time, whether or not the Total was changed.
                        conceptoD.Exento = 0 : conceptoD.Gravado = 0

                    End If

                Next

            Catch ex As Exception

                ' An error ends the loop here too, leaving later deductions without their captured
                ' amount or balance, so it is passed on to the caller.
                MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' Returns the hire-date anniversary that falls in this year, or the one in last year if
        ''' this year's has not yet passed. Only the month and day of FechaIngreso are used, and the
        ''' year comes from the system clock. For example, with a hire day of 15 March and a run on
        ''' 10 June, this year's 15 March is 87 days back and is returned. With a run on 10 March,
        ''' the gap is negative and last year's 15 March is returned.
        ''' </summary>
        Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

            Dim Aniversario As Date

            Dim FechaStr As String

            Dim Mes As Integer = FechaIngreso.Month
            Dim Dia As Integer = FechaIngreso.Day

            ' The date is built as day/month/year text and read back with that exact pattern in the
            ' invariant culture, whatever the current culture. A 29 February hire date becomes 28
            ' February in a non-leap year, because that text would not parse.
            If Mes = 2 And Dia = 29 And Not Date.IsLeapYear(Date.Now.Year) Then
                FechaStr = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                FechaStr = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If

            Dim Fecha As Date = Date.ParseExact(FechaStr, "d/M/yyyy", CultureInfo.InvariantCulture)

            ' DateDiff counts day boundaries from midnight of the candidate date to now. On the
            ' anniversary day itself the result is 0, so the previous year's date is returned.
            Dim Dias As Integer = DateDiff(DateInterval.Day, Fecha, Date.Now)
            If Dias > 0 Then
                Aniversario = Fecha
            Else
                ' The leap-year check is done again for the previous year, because that year may
                ' differ from the current one.
                If Mes = 2 And Dia = 29 And Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    FechaStr = (Dia - 1) & "/" & Mes & "/" & (Date.Now.Year - 1)
                Else
                    FechaStr = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
                End If
                Aniversario = Date.ParseExact(FechaStr, "d/M/yyyy", CultureInfo.InvariantCulture)
            End If

            Return Aniversario

        End Function

        ''' <summary>
        ''' Runs the regular payroll for one worker. The day-count routines run first and always in
        ''' this order. Earnings and deductions run only when the first character of
        ''' gPARAMS02.Modo_Operacion is "A". Totals and the net amount are computed in every mode. A
        ''' worker with CalcularNomina off gets only c_NO_CALCULADO_INCAPACITADO.
        ''' </summary>
        Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

            Try

                If mTRABAJADOR.CalcularNomina Then

                    '1.- CALCULO DE LOS DATOS BASICOS (ENTRADAS)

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

                    ' This is the only day-count routine that also receives the annual, balance
                    ' and overtime collections.
                    c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The seventh-day counts are computed only when the period category, trimmed,
                    ' is exactly "SEMANAL". The matching earnings below use the same test.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Only the first character of the operating mode is compared, so any mode text
                    ' starting with "A" turns on the full calculation.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                        '2A.- Calculo de las PERCEPCIONES de mayor valor a menor
                        p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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

                        ' The vacation seventh-day earning depends on the same weekly-period test
                        ' as the other seventh-day steps.
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then : p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) : End If

                        p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' PULIR EL CONCEPTO SALDOS POSITIVOS
                        fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        '!!! CALCULO DE DEDUCCIONES EN ORDEN
                        c_FPEN_FONDO_PENSION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '2.1) FONDO DE PENSION

                        '2.99.- CONCLUIDO EL ORDEN DE LAS DEDUCCIONES Y FINAL DE PERIODO REVISO ESPOSIBLE SALDO
                        '2.- Calculo Percepciones y Exentos
                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Exempt and taxed amounts are worked out after the first PERC sum. The
                        ' income tax routines below run after these and can rely on them.
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'IMSS E ISR  SE CALCULA TODO LO DE ARRIBA
                        'ESTA VALIDACION ES PARA REVISAR SI SE CALCULA ISR E IMSS DE LO CONTRARIO NO
                        If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                            ' This deduction pass comes before the income tax routines, so
                            ' captured deductions and balances are already set when they run.
                            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                            ' When the period's tax table is "99", the ISPTProyectaPeriodo setting
                            ' chooses among three tax methods. Any other value of that setting
                            ' runs none of them. Any other table runs the table-based method.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                                End Select
                            Else
                                d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If

                            d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            'Se procede con el deduccion de Fondo
                            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            'OTRAS DEDUCCIONES (CAPTURADO O CALCULADO)
                            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            ' The trailing note records that income tax, exempt and taxed amounts
                            ' are already computed at this point. The housing insurance deduction
                            ' is therefore placed after them.
                            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'YA SE CALCULO EL ISR EXENTO O GRAVADA
                            d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            'DEDUCCIONES ESPECIALES POR CONCEPTO DE REPOSICION DE TARJETAS (VALES, NOMINA, GAFETES)
                            d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        '3 DEDUCCIONES ESPECIALES
                        p_45P_Prevision_Social(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        'PROVISIONES PATRONALES

                        c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The employer provisions run after the deduction block, whatever the
                        ' outcome of the guard above.
                        c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' This 2% step runs before the final totals in the regular run. In the
                        ' bonus and profit-sharing runs it comes after the net amount.
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    'CALCULO DE TOTALES
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Calculo final del concepto PERC
                    ' The deductions total and the net amount come last, so they reflect every
                    ' concept set above, in both operating modes.
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Calculo del cheque o neto del empleado

                Else
                    ' A worker flagged not to be calculated gets only this routine, with no day
                    ' counts, earnings or totals.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            Catch ex As Exception

                ' An error stops the remaining steps for this worker; it is shown and passed on
                ' to the caller.
                MessageBox.Show("CLS_PM_NF.ProcesarCalculo : " & ex.Message)
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' Runs the bonus calculation. The bonus days are counted first, then the bonus and its
        ''' adjustment are paid. Totals, exempt and taxed amounts follow, then tax, two deductions
        ''' and an adjustment, and finally the totals and net amount.
        ''' </summary>
        Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

            Try

                If mTRABAJADOR.CalcularNomina Then

                    c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' PERC is summed once before tax, so the exempt and taxed steps can use it. It
                    ' is summed again after the deductions for the final figures.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The tax method follows the Reglamento value of concept "30". A value of 80
                    ' uses the same projection setting as the regular run, and 86 uses the
                    ' separate method. Any other value applies no income tax in this run.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' In this run the 2% step comes after the net amount has been computed.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            Catch ex As Exception

                MessageBox.Show("CLS_PM_NF.ProcesarCalculoAguinaldo : " & ex.Message)
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' Runs the savings-fund return. Unlike the other entry points, a worker with
        ''' CalcularNomina off is left untouched here, because there is no else branch. No income
        ''' tax or deduction routine is called, so the net amount comes from the earnings and
        ''' whatever deductions already exist in the collection.
        ''' </summary>
        Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

            Try

                If mTRABAJADOR.CalcularNomina Then

                    p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The employer-share return comes after the worker-share return, and the
                    ' settlement concept after both.
                    p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  '18 APORTACION EMPRESA
                    p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '19

                    ' PERC is summed before the exempt and taxed split. The existing note says the
                    ' taxed step is what keeps PERC positive, and PERC is then summed again.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'PARA QUE EL PERC SEA POSITIVOS
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch ex As Exception

                MessageBox.Show("CLS_PM_NF.ProcesarCalculoFondoAhorro : " & ex.Message)
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' Runs the profit-sharing payment. The days are counted first, then the payment, the total
        ''' and exempt amounts, the dedicated tax method and the alimony deduction, and then the
        ''' totals and net amount. No taxed-amount step is called here.
        ''' </summary>
        Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

            Try

                If mTRABAJADOR.CalcularNomina Then

                    c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' PERC is summed only once in this run, before tax. No later step adds an
                    ' earning, so that sum is also the final one.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This tax routine must come after the exempt amounts and before the
                    ' deductions total, as the existing note says.
                    d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' CUALQUIER CALCULO DE ISR VA ANTES DE ESTE RENGLON

                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The deductions total follows the alimony deduction, so the net amount
                    ' includes both the tax and the alimony.
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Calculo del cheque o neto del empleado

                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else
                    ' As in the other runs, a worker flagged not to be calculated gets only the
                    ' not-calculated routine.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            Catch ex As Exception

                MessageBox.Show("CLS_PM_NF.ProcesarCalculoPTU : " & ex.Message)
                Throw

            End Try

        End Sub

    End Class

End Namespace
