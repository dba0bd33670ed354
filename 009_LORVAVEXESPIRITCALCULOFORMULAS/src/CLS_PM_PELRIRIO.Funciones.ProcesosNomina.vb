' Runs the per-worker payroll calculation for four kinds of run: regular payroll, year-end bonus
' (aguinaldo), savings-fund payout and profit sharing (PTU). Each run type has its own interface
' entry point, which calls concept routines in a fixed order on one shared concept collection.
' Later routines read totals that earlier ones wrote into that collection, so the call order is
' part of the logic. Two helpers fill perception and deduction totals from captured amounts. A
' date helper returns the most recent hiring anniversary before today.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MinetraLogic
Imports MinetraCore.MODELO_DATOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports System.Runtime.Serialization.Formatters.Binary
Imports LORVAVEX.ZALBENO


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_PM_PELRIRIO
        Implements I_FORMULARIO

#Region "FORMULAS DINAMICAS NOMINAL PLACAS NORMADAS"
        ''' <summary>
        ''' Fills totals for perception concepts (type "P", trimmed, any case) whose Total is still
        ''' zero when the loop reaches them. Totals already set by formula routines stay as they
        ''' are. For a captured concept, Total takes the first nonzero of Cap1, Cap2 and Cap3. For
        ''' example, Cap1=0, Cap2=150, Cap3=200 gives 150. A concept that is not captured keeps
        ''' Total 0 but still gets its exempt and taxable parts reset.
        ''' </summary>
        Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                       ByVal Operacion As String)

            Try

                Dim mCON As CLS_CONCEPTO

                For Each mCON In mCONCEPTOS


                    ' VB's And does not short-circuit, so TipoConcepto is trimmed and compared
                    ' even when Total is already nonzero.
                    If mCON.TipoConcepto.Trim.ToUpper = "P" And mCON.Total = 0.0# Then

                        If mCON.Capturado Then

                            If mCON.Cap1 <> 0.0# Then
                                mCON.Total = mCON.Cap1

                            ElseIf mCON.Cap2 <> 0.0# Then

                                mCON.Total = mCON.Cap2

                            ElseIf mCON.Cap3 <> 0.0# Then

                                mCON.Total = mCON.Cap3

                            Else

                                mCON.Total = 0.0#

                            End If

                        End If

                        mCON.Exento = 0.0#

                        ' The match on ClaseCon is exact, with no trim and no case change. With
                        ' ClaseCon "NORMAL" and Total 500, Gravado becomes 500; any other class
                        ' gives 0. IIf evaluates both branches and returns Object, which is
                        ' converted on assignment.
                        mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0.0#)

                    End If

                Next

            Catch Ex As Exception

                ' The error is shown and swallowed, so the caller goes on with whatever concepts
                ' were updated before the failure.
                MessageBox.Show("fnAplicaPercepciones : " & Ex.Message)

            End Try

        End Sub


        ''' <summary>
        ''' Sets totals for deduction concepts (type "D"). Unlike the perception helper, it has no
        ''' Total = 0 guard, so a captured deduction always replaces any earlier total. Non-captured
        ''' deductions are recalculated from balances only when AplicaSaldos is set and the concept
        ''' handles a balance. The balance work is passed to MOD_FUNCIONES together with the saldos
        ''' collection and Operacion.
        ''' </summary>
        Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal AplicaSaldos As Boolean,
                                       ByVal Operacion As String)

            Try

                Dim mCON As CLS_CONCEPTO

                For Each mCON In mCONCEPTOS


                    If mCON.TipoConcepto.Trim.ToUpper = "D" Then

                        If mCON.Capturado Then

                            If mCON.Cap1 <> 0.0# Then
                                mCON.Total = mCON.Cap1

                            ElseIf mCON.Cap2 <> 0.0# Then

                                mCON.Total = mCON.Cap2

                            ElseIf mCON.Cap3 <> 0.0# Then

                                mCON.Total = mCON.Cap3

                            Else

                                ' A captured deduction whose three captures are all zero is reset
                                ' to 0, discarding any total written earlier.
                                mCON.Total = 0.0#

                            End If

                        Else

                            ' A non-captured deduction that does not qualify for balance handling
                            ' keeps the Total it already had.
                            If AplicaSaldos Then

                                If mCON.IsManejaSaldo Then

                                    MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)

                                End If

                            End If

                        End If

                        ' Every deduction ends with Exento and Gravado at zero, whichever branch
                        ' set its total.
                        mCON.Exento = 0.0#

                        mCON.Gravado = 0.0#

                    End If

                Next

            Catch Ex As Exception

                ' As in the perception helper, the exception is only displayed, and the remaining
                ' concepts in the loop are not processed.
                MessageBox.Show("fnAplicaSaldoSyDeducciones : " & Ex.Message)

            End Try

        End Sub


        ''' <summary>
        ''' Builds this year's anniversary as a "day/month/year" string and parses it with
        ''' Convert.ToDateTime, which follows the current culture's date format. If that date is not
        ''' strictly before today, the same date in the previous year is used instead. The result
        ''' therefore always falls before the current day.
        ''' </summary>
        Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

            Dim AFecha As Date
            Dim XFecha As Date

            Dim Mes As Integer
            Dim Dia As Integer
            Dim STmp As String

            Mes = FechaIngreso.Month
            Dia = FechaIngreso.Day

            ' A February 29 hiring date maps to February 28 in a non-leap year, so the string
            ' still parses. In a leap year the 29th is kept.
            If Mes = 2 And Dia = 29 Then

                If Not Date.IsLeapYear(Date.Now.Year) Then
                    STmp = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
                Else
                    STmp = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
                End If
            Else
                STmp = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If

            AFecha = Convert.ToDateTime(STmp)

            ' DateDiff by day counts calendar-day boundaries, so an anniversary falling today
            ' gives 0 and is treated as not yet reached. For example, with an anniversary on 15/3:
            ' today 16/3 gives 1 and keeps this year; today 15/3 or 10/3 falls back to last year.
            If CInt(DateDiff(DateInterval.Day, AFecha, Date.Now)) > 0 Then

                XFecha = AFecha

            Else

                If Mes = 2 And Dia = 29 Then

                    ' The leap-year check is repeated against the previous year, because the year
                    ' used for the string changes here.
                    If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                        STmp = (Dia - 1) & "/" & Mes & "/" & (Date.Now.Year - 1)
                    Else
                        STmp = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
                    End If
                Else
                    STmp = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
                End If

                XFecha = Convert.ToDateTime(STmp)

            End If

            Return XFecha

        End Function

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Regular payroll calculation. Day counters (absences, leave, disability, vacation, rest,
        ''' worked days, then payroll days last) always come first, because the perception formulas
        ''' read them. Perceptions, deductions and provisions run only when the operation mode
        ''' starts with "A". The final totals and payment run for every worker that is calculated. A
        ''' worker not flagged for calculation gets only the not-calculated routine.
        ''' </summary>
        Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

            Try

                If mTRABAJADOR.CalcularNomina Then

                    ' Most day-count routines take only worker, period and concepts. The
                    ' special-permit routine below is the exception and also receives the annual,
                    ' balance and overtime collections.
                    Me.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SE DEBEN PROCESAR LOS DIAS DE INCAPACIDAD, PERMISOS, ETC

                    Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SIEMPRE AL FINAL
                    Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' Seventh-day counting runs only when the trimmed period category is
                        ' exactly "SEMANAL". A value of "SEMANAL " matches after the trim, but
                        ' "Semanal" does not.
                        Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Me.c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '-- aplicar PERCEPCIONES

                    If Mid(MOD_GLOBAL.gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                        'FECHA DE PAGO MENOR AL PERIODO
                        'APLICA LOS CONCEPTOS PARA EL RETRO.. EN NA MOD
                        '--------------------------------------------------------------------------

                        Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        ' Perception formulas start here. Each one writes the totals of its own
                        ' concepts into mCONCEPTOS. Some routines receive fewer collections than
                        ' others, as their argument lists show.
                        Me.p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' This check repeats the weekly test, so the seventh-day perception runs
                        ' only for weekly periods whose seventh-day count was computed above.
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                        Me.p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_15B_Tarjeta_One_Card_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_15C_Beneficios_Sociales_Sindicales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The vacation seventh-day perception is weekly-only as well, using the
                        ' same category test.
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then Me.p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        Me.p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Me.p_45P_Prevision_Social(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '---- RECALCULAR PERCEPCIONES

                        Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Runs after all formula perceptions and the net-salary adjustment.
                        ' Because the helper skips any perception whose Total is already nonzero,
                        ' it only fills concepts still at zero from captured amounts. It also
                        ' resets their exempt and taxable parts.
                        Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        '---- RECALCULAR DESDE EL FONDO DE PENSION

                        Me.c_FPEN_FONDO_PENSION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' This first total of perceptions feeds the PERC check just below. Exempt
                        ' and taxable totals follow, so the tax routines can read them.
                        Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Deductions and tax are applied only when total perceptions are nonzero
                        ' and either payroll days or vacation days are nonzero. For example, PERC
                        ' 0 skips every deduction and ISR routine for the worker, but provisions
                        ' and final totals still run.
                        If mCONCEPTOS.Item("PERC").Total <> 0 And (mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then

                            '-- aplicar SALDOS Y DEDUCCIONES

                            Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                            '- aplicar concepto del reglamento 
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                '- se calcula solo con la tabla del REGLAMENTO_86

                                Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                                    '< Proyeccion
                                    Case 1
                                        ' Reached only when the period's tax table is "99". Here
                                        ' the global ISPTProyectaPeriodo picks one of three ISR
                                        ' routines, and any value other than 1, 2 or 3 leaves ISR
                                        ' uncalculated on this path. Any other table code calls
                                        ' the period-table routine instead.
                                        Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                    Case 2
                                        Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                    Case 3 '----------------------------------> PROYECTAR + SUBSCIDIO HACIA ARRIBA

                                        Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")


                                End Select
                                '< Proyeccion

                            Else

                                '- se llama la tabla del periodo porque esta definida en el periodo despues de reglamento
                                Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            End If

                            ' The indemnity ISR, annual-adjustment and regulation-86 routines run
                            ' after the main ISR on both table paths.
                            Me.d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            Me.d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            ' The remaining deductions run after ISR, in this order, so each one
                            ' can read the tax and earlier deductions already stored in the
                            ' collection.
                            Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            Me.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            ' This call takes saldos before anuales in its argument list, unlike
                            ' its neighbours.
                            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Me.d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Me.d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' Provisions run for every worker in mode "A", whether or not the
                        ' deduction block ran.
                        Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    '--------------------------------

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions are totalled after the perceptions are recomputed just above. The
                    ' payment routine is last, so it sees both final totals. These run whenever
                    ' the worker is calculated, even outside mode "A".
                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else

                    'NO SE COBRA
                    Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch Ex As Exception

                ' Any exception skips the remaining steps for this employee, including totals and
                ' payment; it is shown in a message box and passed on to the caller.
                MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculo : " & Ex.Message)
                Throw

            End Try
        End Sub

        ''' <summary>
        ''' Year-end bonus calculation. It computes bonus days, the bonus and its adjustment, then
        ''' perception, exempt and taxable totals before the tax step. The tax method depends on the
        ''' Reglamento of concept "30": 80 uses the same projection switch as regular payroll, 86
        ''' uses the regulation-86 routine, and any other value applies no ISR. Pension,
        ''' savings-loan and adjustment deductions follow, then the final totals, payment and the
        ''' two-percent routine.
        ''' </summary>
        Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
            Try

                If mTRABAJADOR.CalcularNomina Then

                    Me.c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The Reglamento value is read from concept "30" in this worker's collection,
                    ' so each worker can follow a different tax path.
                    If mCONCEPTOS.Item("30").Reglamento = 80 Then

                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            '< Proyeccion
                            Case 1
                                Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 2
                                Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                            Case 3

                                ' A projection setting other than 1, 2 or 3 reaches no ISR routine
                                ' in this branch either.
                                Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select

                        '< Proyeccion

                    ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then

                        Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Here the two-percent routine runs after payment. In regular payroll it runs
                    ' among the provisions, before the final totals.
                    Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else

                    Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch Ex As Exception

                MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculoAguinaldo : " & Ex.Message)
                ' The exception is shown and then passed on to the caller, so the run stops for
                ' this worker.
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' Savings-fund payout calculation. It returns the worker's and the company's
        ''' contributions, then runs a combined liquidation concept. No tax or deduction formula
        ''' runs here, only totals and payment. There is no Else branch, so a worker not flagged for
        ''' calculation gets no routine at all, unlike the other entry points.
        ''' </summary>
        Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro


            Try

                If mTRABAJADOR.CalcularNomina Then

                    'PROCESO DE LIQUIDACION DE FONDO DE AHORRO

                    Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Me.p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' PERC is computed before exempt and taxable parts, and again afterwards at
                    ' the final-totals step.
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch Ex As Exception

                MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculoFondoAhorro : " & Ex.Message)
                ' As in the other entry points, the error is displayed and rethrown.
                Throw

            End Try

        End Sub

        ''' <summary>
        ''' Profit-sharing (PTU) calculation. It computes PTU days and payment, then perception and
        ''' exempt totals. Tax goes through a PTU-specific regulation-86 routine, and no
        ''' taxable-perception step is called before it. Alimony, deduction totals, payment and the
        ''' two-percent routine follow.
        ''' </summary>
        Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
            Try

                If mTRABAJADOR.CalcularNomina Then

                    Me.c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This tax routine runs right after the exempt totals, so it sees exempt parts
                    ' already set for the PTU payment.
                    Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else

                    ' Workers not flagged for calculation get the not-calculated routine, as in
                    ' regular payroll and the bonus run.
                    Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch Ex As Exception

                MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculoPTU : " & Ex.Message)
                ' The exception is displayed and rethrown to the caller.
                Throw

            End Try

        End Sub
#End Region

    End Class

End Namespace
