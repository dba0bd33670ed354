' Runs the per-worker payroll calculation for four kinds of run: the ordinary payroll, the
' year-end bonus (aguinaldo), the savings-fund payout and profit sharing (PTU). Each of these four
' implements an I_FORMULARIO member. Each checks the worker's CalcularNomina flag and then calls
' concept routines in a fixed order on the shared mCONCEPTOS collection: day counts, perceptions,
' the perception total, the exempt and taxable split, tax and deductions, and finally the
' recomputed totals and the payment concept. The order matters because later steps read totals
' that earlier steps wrote into the same collection. Two helpers copy captured amounts into
' perception and deduction concepts, and a date helper returns the latest anniversary of a hire
' date.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.CONSTANTES


Partial Public Class CLS_DISENOS 
    Implements I_FORMULARIO


#Region " SECCION FUNCIONES GENERALES"

    ' *************************************************************************************
    ' Calcula los conceptos de Percepciones
    ' *************************************************************************************
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String)
        ' If an exception occurs, the loop stops and a message is shown. The exception is not
        ' rethrown, so ProcesarCalculoNomina carries on with the concepts that were already
        ' handled.
        Try
            Dim oConcepto As CLS_CONCEPTO

            ' Only perception concepts are touched here, that is, type "P" after trimming and
            ' upper-casing, whose Total is still zero. Totals already set by the p_ routines that
            ' ran earlier in ProcesarCalculoNomina are therefore kept.
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "P" And oConcepto.Total = 0 Then
                    ' For a captured concept, the first of Cap1, Cap2 and Cap3 that tests true, in
                    ' that order, becomes the Total; if none does, Total is 0. Example: with Cap1
                    ' = 0 and Cap2 = 350, Total becomes 350.
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    End If

                    ' This reset also applies to concepts that were not captured and whose Total
                    ' stayed 0, so every zero-total perception leaves this step with Exento 0.
                    oConcepto.Exento = 0

                    ' Only class "NORMAL" makes the whole amount taxable. A Total of 500 gives
                    ' Gravado 500; any other class gives Gravado 0, and with Exento also 0, this
                    ' step assigns no split at all.
                    oConcepto.Gravado = IIf(oConcepto.ClaseCon = "NORMAL", oConcepto.Total, 0)

                End If
            Next oConcepto

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ' *************************************************************************************
    ' Calcula los conceptos de Deducciones y aplica cuando los conceptos maneja sistema de saldo
    ' *************************************************************************************
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal AplicaSaldos As Boolean, _
                                        ByVal Operacion As String)
        ' Errors are shown in a message and not rethrown, so the caller continues with the tax
        ' routines.
        Try
            Dim oConcepto As CLS_CONCEPTO

            For Each oConcepto In mCONCEPTOS
                ' Unlike the perception helper, deductions are processed whatever their current
                ' Total is, so a captured amount replaces any value set before this call.
                If oConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured amount takes precedence. The first of Cap1, Cap2 and Cap3 that
                    ' tests true becomes the Total, and 0 is used if none does.
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        ' The saldos routine is used only for deductions that are not captured,
                        ' when AplicaSaldos is True and the concept manages a balance. It receives
                        ' the balances collection and the Operacion code.
                        If oConcepto.IsManejaSaldo = True Then
                            Call fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions never carry an exempt or taxable part, so both are cleared for
                    ' every type "D" concept.
                    oConcepto.Exento = 0
                    oConcepto.Gravado = 0

                End If
            Next oConcepto

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls on an earlier calendar day
    ''' than today. It uses the current year's date when that date has already passed and the
    ''' previous year's date otherwise.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As DateTime) As Date
        Dim Strdate As String
        Dim sFechaAniversario As Date
        Dim FechaAniv As Date
        Dim Mes2 As Integer = FechaIngreso.Month
        Dim Dia2 As Integer = FechaIngreso.Day
        ' A 29 February hire date becomes the 28th in a non-leap year. Subtraction binds tighter
        ' than &, so Dia2 - 1 yields 28 before it is joined into "28/2/yyyy".
        If Mes2 = 2 And Dia2 = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                Strdate = Dia2 - 1 & "/" & Mes2 & "/" & Date.Now.Year.ToString
            Else
                Strdate = Dia2 & "/" & Mes2 & "/" & Date.Now.Year.ToString
            End If
        Else
            Strdate = Dia2 & "/" & Mes2 & "/" & Date.Now.Year.ToString
        End If

        FechaAniv = Convert.ToDateTime(Strdate)
        ' DateDiff by day counts calendar-day boundaries, so an anniversary falling today gives 0
        ' and the previous year's date is used. Example: for a hire date of 15/3/2010, today 10/6
        ' returns this year's 15/3, while today 10/2 returns last year's 15/3.
        If DateDiff(DateInterval.Day, FechaAniv, Date.Now) > 0 Then
            sFechaAniversario = FechaAniv
        Else
            ' The leap-year check is repeated against the previous year, because 29 February has
            ' to be valid in that year too.
            If Mes2 = 2 And Dia2 = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    ' Year - 1 is evaluated before the & concatenation, so the previous year's
                    ' number is appended to the string.
                    Strdate = Dia2 - 1 & "/" & Mes2 & "/" & Date.Now.Year - 1
                Else
                    Strdate = Dia2 & "/" & Mes2 & "/" & Date.Now.Year - 1 'Anio Anterior
                End If
            Else
                Strdate = Dia2 & "/" & Mes2 & "/" & Date.Now.Year - 1 'Anio Anterior
            End If

            sFechaAniversario = Convert.ToDateTime(Strdate)
        End If
        Return sFechaAniversario
    End Function


#End Region

#Region " SECCION FUNCIONES INTERFACES FORMULARIO"

    ' *************************************************************************************
    ' Calcula los conceptos de una nomina normal
    ' *************************************************************************************
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' A worker whose CalcularNomina flag is false skips every calculation and goes only to
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                ' The day-count routines run first. The deduction gate below tests the DNOM, DVAC,
                ' DINCAP, DIAST and DIASM totals, so those totals have to be filled before it is
                ' reached.
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DPE_DiasPermisoEspecial is the only day-count routine that also receives the
                ' annual, balance and overtime collections.
                Call c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day count is taken only for periods whose trimmed Categoria is
                ' exactly "SEMANAL". The matching p_02_SeptimoDia perception below uses the same
                ' test.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Perceptions, deductions and provisions run only when the first character of
                ' gPARAMS02.Modo_Operacion is "A". In any other mode, only the recalculation
                ' section at the end runs after the day counts.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' SUELDOS
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' This runs only for weekly periods, matching the seventh-day count taken
                        ' above.
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' FALTA INJUSTIFICADA
                    Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' INCAPACIDAD ENFERM. GENERAL
                    Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' INCAPACIDAD MATERNIDAD
                    Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' INCAPACIDAD TRABAJO
                    Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' PERMISO SOLIDARIO
                    Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'PERMISO SIN SUELDO
                    Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' RETARDOS
                    Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' SUSPENSION
                    Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' PERMISO PENDIENTE DE PAGO
                    Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' PERMISO PATERNIDAD
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' 13.01
                    Call p_02Q_Ajuste_Horas_Pendiente_Pago(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'DIAS POR DESCUENTO (13.02)
                    Call p_02R_Ajuste_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' COMISIONES
                    Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' TIEMPO EXTRA
                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' DIAS PENDIENTES
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'REMBOLSOS DE INFONAVIT
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'HORAS EXTRAS
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    'TURNOS DOBLES
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PRIMA_DOMINICAL
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'VACACIONES
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PRIMA_VACACIONAL
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    'PREMIO POR PRODUCTIVIDAD
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'OTRAS PERCEPCIONES
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PREMIO PUNTUALIDAD (40)
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'PREMIO ASISTENCIA (41)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'FONDO AHORRO (42)
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'VALES DESPENSA (45)
                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'SUBSIDIO POR INCAPACIDAD (46)
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'CASO ESPECIAL REPORTE DE PREVISION SOCIAL
                    Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'DIFERENCIAS POR PAGO A SUELDO NETO
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    'APLICA LAS PERCEPCIONES CAPTURADAS
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'SECCION DE CONCEPTOS MANEJADOS POR SISTEMA
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' The exempt and taxable totals run after c_PERC_PERCEPCIONES_, so they follow
                    ' the summed perceptions. They also run before the deduction gate, so the tax
                    ' routines inside it see them.
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Se calculan las deducciones solo si hay percepciones
                    If Not (mCONCEPTOS("PERC").Total = 0) And (Not (mCONCEPTOS("DNOM").Total = 0) Or Not (mCONCEPTOS("DVAC").Total = 0) Or Not (mCONCEPTOS("DINCAP").Total = 0) Or Not (mCONCEPTOS("DIAST").Total = 0) Or Not (mCONCEPTOS("DIASM").Total = 0)) Then

                        ' This is reached only when PERC is nonzero and at least one of DNOM,
                        ' DVAC, DINCAP, DIAST or DIASM is nonzero. Not binds tighter than And, and
                        ' VB's And/Or evaluate every operand, so all six concepts are looked up.
                        ' Example: PERC 1200, DNOM 0 and DVAC 6 passes; PERC 0 never passes.
                        ' AplicaSaldos is True here, so deductions that manage a balance are
                        ' charged.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        'Revisamos primero si se calcula ISPT en Proyeccion
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' When Tabla_Ispt is "99", the projection mode chooses the routine: 1
                            ' runs d_51_ISPT_, 2 runs d_51_ISPT_Proyecta and 3 runs
                            ' d_51_ISPT_ProyectaSUBSMen. Any other value runs none of them.
                            Select Case gPARAMS02.ISPTProyectaPeriodo '1 = Iguala Mes, 2= Continua Proyeccion con Diferencia, 3= Proyeccion con todos los subsidios al empleo del mes, 4 = Actual
                                Case 1
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            ' Any table code other than "99" uses the period's tax table directly
                            ' instead of a projection.
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        'Siempre se calcula Indemnizacion
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'Siempre se calcula Ajuste Anual
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'Reglamento 86
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'AQUI SE CALCULA A PARTIR DE 2.0.1.17 (4 de Septiembre de 2012)
                        ' This runs after the Reglamento 86 routine and the other ISR routines,
                        ' and only inside the deduction gate.
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'IMSS E INFONAVIT
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'VALES DESPENSA - DEDUCCION
                        Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'CUOTA SINDICAL  EXTRAORDINARIA
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'FONDO AHORRO
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        'PENSION ALIMENTICIA (Se pasa aqui y se quitan AdelantoSalarisales, 55-C (17-10-2016)
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'CREDITO INFONAVIT
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'AJUSTE INFONAVIT (17-10-2016)
                        Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'FONACOT
                        Call d_57A_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        'CUOTA SINDICAL
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        'COMEDOR EMPLEADOS
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'SEGURO DE VIDA
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'ANTICIPO DE SUELDOS
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'OTRAS DEDUCCIONES
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'COBRO SEGURO DE VIVIENDA
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        'RESPONSABILIDADES
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'DUPLICADO DE GAFETE
                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'REPOSICION DE TARJETA DE VALES DE DESPENSA
                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'REPOSICION DE TARJETA DE NOMINA
                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    '** PROVISIONES
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Provisions run for every worker in mode "A", whether or not the deduction
                    ' gate passed.
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '2.0.1.18 (12 de diciembre de 2012)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '14 de Diciembre de 2012 2.0.1.20
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '25 de diciembre de 2012 version 2.0.1.22
                    ' In the ordinary payroll, c_DOS_POR_CIENTO_SN_ runs among the provisions,
                    ' before the final totals. In the aguinaldo and PTU runs it comes after the
                    ' payment concept.
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                'SECCION DE RECALCULOS
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' Recalculation runs for every calculated worker in any mode. Perceptions are
                ' summed again by the call just above, then deductions, and the payment concept
                ' comes last, once both totals are current.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers who are not calculated still pass through this routine, so their
                ' concepts are handled rather than left untouched.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception skips every remaining step for this worker and is passed on to the
            ' caller. Concepts keep whatever values were set before the failure.
            MessageBox.Show("CLS_DISENOS.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ' *************************************************************************************
    ' Calcula los conceptos de la nomina de aguinaldo
    ' *************************************************************************************
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' As in the ordinary payroll, a worker with CalcularNomina false goes only to
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                ' Bonus days are filled before the bonus perception and the other perceptions that
                ' follow it.
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_34A_CANASTANAVIDENA2020(mTRABAJADOR, mPERIODO, mCONCEPTOS) '19-08-2020
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '20-08-2020
                'SECCION DE CONCEPTOS MANEJADOS POR SISTEMA
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The exempt and taxable split follows the first perception total and precedes the
                ' tax choice below.
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'ISPT
                ' A PARTIR DE 2.0.07 (02 DE AGOSTO DE 2013)
                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' The tax method depends on the Reglamento of concept "30". A value of 80
                    ' chooses by projection mode, as in the ordinary payroll: 1, 2 or 3, with any
                    ' other value running nothing. Otherwise, 86 on any of "30", "34" or "34A"
                    ' runs the Reglamento 86 routine. Any other combination computes no tax here.
                    Select Case gPARAMS02.ISPTProyectaPeriodo '1 = Iguala Mes, 2= Continua Proyeccion con Diferencia, 3= Proyeccion con todos los subsidios al empleo del mes, 4 = Actual
                        Case 1
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf (mCONCEPTOS("30").Reglamento = 86) Or (mCONCEPTOS("34").Reglamento = 86) Or (mCONCEPTOS("34A").Reglamento = 86) Then
                    'Reglamento 86
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                'PENSION ALIMENTICIA
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PRESTAMO CAJA AHORRO
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'AJUSTE
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '26-08-2020

                ' Perceptions are summed again after the deductions and adjustment, and before the
                ' deduction total and the payment concept.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DOS_POR_CIENTO_SN_ runs after the payment concept in this run.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DISENOS.ProcesarCalculoAguinaldo : " & ex.Message)
            ' The exception is rethrown after the message, so the caller sees that this worker's
            ' bonus calculation stopped partway.
            Throw
        End Try
    End Sub

    ' *************************************************************************************
    ' Calcula los conceptos de la nomina Fondo de Ahorro
    ' *************************************************************************************
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' There is no Else branch, so a worker with CalcularNomina false gets no call at all,
            ' not even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                ' The worker's refund and the company's refund are computed before
                ' p_44Z_LIQFAEMPTRAB_, which runs third.
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SECCION DE CONCEPTOS MANEJADOS POR SISTEMA
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' No tax or deduction routine runs in this payroll, but the exempt and taxable
                ' split is still computed from the perception total.
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions are summed again right after the split, then deductions are totalled
                ' and the payment concept is computed.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DISENOS.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' The exception is rethrown after the message, as in the other payroll runs.
            Throw
        End Try
    End Sub

    ' *************************************************************************************
    ' Calcula los conceptos de la nomina de PTU
    ' *************************************************************************************
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' A worker who is not calculated goes to c_NO_CALCULADO_INCAPACITADO, as in the
            ' ordinary and bonus runs.
            If mTRABAJADOR.CalcularNomina Then

                ' PTU days are filled before the PTU payment and its compensation.
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'SECCION DE CONCEPTOS MANEJADOS POR SISTEMA
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PTU variant of the Reglamento 86 routine is the only tax routine in this
                ' run. It runs after the taxable part is known.
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '23-06-2020
                'PENSION ALIMENTICIA
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SECCION DE RECALCULOS
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike the other runs, perceptions are not summed a second time at the end. Only
                ' deductions are totalled, after the alimony deduction, and then the payment
                ' concept is computed.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DOS_POR_CIENTO_SN_ runs last, after the payment concept, as in the bonus run.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers who are not calculated are handled the same way as in the ordinary
                ' payroll.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DISENOS.ProcesarCalculoPTU : " & ex.Message)
            ' The exception is rethrown after the message, so the caller knows this worker's PTU
            ' calculation did not complete.
            Throw
        End Try
    End Sub

#End Region

End Class
