' Runs the payroll calculations behind the I_FORMULARIO entry points for one worker: regular
' payroll, aguinaldo, fondo de ahorro, PTU, special period, contingency and a second special run.
' Each entry point first checks mTRABAJADOR.CalcularNomina and then calls a fixed sequence of
' helper steps. All of those steps read and write the same mCONCEPTOS collection, so the call
' order is the data flow: a later step sees totals that earlier steps left in the collection.
' Totals are recomputed near the end of each run so they reflect the deductions.
' fnAplicaSaldoSyDeducciones prepares deduction concepts before the tax and deduction steps of the
' regular run, and fnUltimoAniversario is a standalone date helper. Errors are shown in a message
' box and rethrown, except in the last two entry points.
Imports LORVAVEX.ESPIRIT.MOD_COLLECTION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prepares every deduction concept in mCONCEPTOS before the individual deduction steps run. A
    ''' captured concept takes its Total from the first non-zero of Cap1, Cap2 and Cap3. A concept
    ''' that is not captured but keeps a balance is handed to the balance routine, and only when
    ''' AplicaSaldos is set. Any other deduction keeps whatever Total it already had.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                ' The type check trims and upper-cases, so " d" also counts as a deduction;
                ' concepts of any other type are left untouched.
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' Captured values win over balances: a captured concept never reaches the
                    ' balance routine, even when AplicaSaldos is True.
                    If oCONCEPTO.Capturado Then
                        'Se agrego Nov/2020
                        If oCONCEPTO.Cap1 <> 0 Then
                            ' Priority example: Cap1=0, Cap2=150, Cap3=80 gives Total=150, and
                            ' Cap3 is ignored.
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            ' With all three captures at zero the Total is cleared rather than
                            ' kept, so a captured deduction with no amounts contributes nothing.
                            oCONCEPTO.Total = 0
                        End If

                    ElseIf AplicaSaldos Then
                        If oCONCEPTO.IsManejaSaldo Then
                            ' Operacion is passed through unchanged; the regular payroll run
                            ' passes "N".
                            MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Exento and Gravado are zeroed for every deduction concept, whichever branch
                    ' ran and even when Total was left as it was.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            ' The message is shown here and the exception is rethrown with its stack intact; a
            ' caller with its own Catch, such as the regular payroll run, then shows a second
            ' message.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is strictly before the current
    ''' moment. The month and day are kept, and the year is either this year or last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Fecha As String
        Dim FECHAui As Date
        Dim MES_INGRESO As Integer
        Dim DIA_INGRESO As Integer
        MES_INGRESO = FechaIngreso.Month
        DIA_INGRESO = FechaIngreso.Day
        ' A February 29 hire date has no anniversary in a non-leap year, so February 28 of that
        ' year is used instead.
        If MES_INGRESO = 2 And DIA_INGRESO = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' The string is built day first, and it is parsed as day/month/year whatever the
                ' current culture.
                Fecha = CStr(DIA_INGRESO - 1) & "/" & CStr(MES_INGRESO) & "/" & Date.Now.Year.ToString
            Else
                Fecha = CStr(DIA_INGRESO) & "/" & CStr(MES_INGRESO) & "/" & Date.Now.Year.ToString
            End If
        Else
            Fecha = CStr(DIA_INGRESO) & "/" & CStr(MES_INGRESO) & "/" & Date.Now.Year.ToString
        End If
        ' The unpadded "d" and "M" specifiers accept the one- or two-digit parts that CStr
        ' produces, so "5/3/" and "15/12/" both parse.
        FECHAui = Date.ParseExact(Fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts whole days, so it is 0 on the anniversary itself and negative
        ' before it. Example: hire date March 15, today March 10: diff is -5, so last year's March
        ' 15 is returned. On March 15 the diff is 0, so last year's date is still returned. On
        ' March 16 the diff is 1, so this year's date is returned.
        If CInt(DateDiff(DateInterval.Day, FECHAui, System.DateTime.Now)) > 0 Then
            fnUltimoAniversario = FECHAui
        Else
            ' The same February 29 rule is applied, this time checked against the leap status of
            ' last year rather than this year.
            If MES_INGRESO = 2 And DIA_INGRESO = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    Fecha = CStr(DIA_INGRESO - 1) & "/" & CStr(MES_INGRESO) & "/" & CStr(Date.Now.Year - 1)
                Else
                    Fecha = CStr(DIA_INGRESO) & "/" & CStr(MES_INGRESO) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                Fecha = CStr(DIA_INGRESO) & "/" & CStr(MES_INGRESO) & "/" & CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = Date.ParseExact(Fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

    ''' <summary>
    ''' Regular payroll for one worker: day counts, then perceptions, tax bases, deductions,
    ''' provisions and totals, all written into mCONCEPTOS. Any exception skips the remaining steps
    ''' and is shown and passed on to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' When the worker is not to be calculated, nothing below runs except the
            ' not-calculated step in the Else branch.
            If mTRABAJADOR.CalcularNomina Then


                ' Day counts run before any amount step; the deduction gate further down reads the
                ' DNOM and DVAC totals out of mCONCEPTOS.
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
                Call c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The category must equal "SEMANAL" exactly after trimming; the comparison is
                ' case-sensitive, so other spellings skip the weekly-only steps.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only the first character of Modo_Operacion is checked. If it is not "A", every
                ' perception, tax, deduction and provision step is skipped. The final totals below
                ' still run, over whatever the day steps left in the collection.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' The trailing "N" is the same operation code passed to the percepciones,
                    ' fondo de ahorro and deduction helpers in this run.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Runs after all the individual perception steps, so it sees their results in
                    ' mCONCEPTOS.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' PERC, exempt and taxed totals are computed here, before the gate that reads
                    ' PERC and before any tax step. They are computed again after the deductions.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions run only when there are perceptions and at least one of DNOM or
                    ' DVAC is non-zero. Example: PERC=5000, DNOM=0, DVAC=3 runs the deductions.
                    ' PERC=0 skips all of them, although the provisions below still run.
                    If ((mCONCEPTOS.Item("PERC").Total <> 0) And ((mCONCEPTOS.Item("DNOM").Total <> 0) Or (mCONCEPTOS.Item("DVAC").Total <> 0))) Then
                        ' AplicaSaldos is True, so captured deductions are set from their Cap
                        ' fields and balance-driven ones are computed before the tax and deduction
                        ' steps.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' With table "99" the tax step is chosen by ISPTProyectaPeriodo. Any value
                        ' other than 1, 2 or 3 leaves the regular tax step uncalled. Any other
                        ' table uses the table-based step.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' The indemnity, annual-adjustment and article 86 tax steps follow the
                        ' regular tax step, so they run after it has written its result to the
                        ' collection.
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' From here on the individual deduction steps run in this fixed order,
                        ' each against the same mCONCEPTOS.
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The provisions sit outside the deduction gate, so they run for every mode
                    ' "A" calculation even when no deductions were applied.
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' PERC and DEDU are recomputed after every step above, so the final figure
                ' includes the deductions; CHEQ runs last.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' This is the only step run for a worker with CalcularNomina off, so mCONCEPTOS
                ' receives its result and nothing else.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message text does not match the method name, but the exception is still rethrown
            ' to the caller.
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run: days and the aguinaldo amount come first, then totals, the tax step chosen by
    ''' concept "30", a few deductions, and the final totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The day count runs first, ahead of the aguinaldo amount step.
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' The adjustment runs after the aguinaldo amount and before the totals are taken.
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' PERC, exempt and taxed totals are built before the tax step that concept "30"
                ' selects.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Nuevo nov/2020
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------- Reglamento -------------------------------------------------
                If mCONCEPTOS("30").Reglamento = 80 Then

                    ' This is reached when concept "30" has Reglamento 80. Unlike the regular run,
                    ' Tabla_Ispt is not checked here, and an ISPTProyectaPeriodo outside 1 to 3
                    ' runs no tax step.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                    End Select
                End If
                ' The second check is independent, but the two values exclude each other. A
                ' Reglamento other than 80 or 86 means no tax step at all for the aguinaldo.
                If mCONCEPTOS("30").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '----------------------------------------------------------------------------------

                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The savings-fund deduction and the adjustment run after pension alimenticia and
                ' before the totals are recomputed.
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The totals are taken again so the deductions above are included.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the DOS_POR_CIENTO step runs after CHEQ, whereas the regular run calls it
                ' before the final totals.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fondo de ahorro refund run. It has no Else branch, so a worker with CalcularNomina off
    ''' leaves mCONCEPTOS unchanged here, unlike the other runs.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The worker and company refund steps come before the combined step that follows
                ' them.
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' No tax or deduction step runs in this flow; after the refunds, the perception
                ' totals feed straight into the final totals.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These are the same final three steps the other runs end with.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run: days, the PTU amount, exempt totals, the PTU form of the article 86 tax, pension
    ''' alimenticia, then the final totals.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The PTU day count runs before the PTU amount step.
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Nuevo nov/2020
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike the other runs, the taxed-perception total is not computed here, and the
                ' article 86 PTU tax step is called unconditionally.
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This tax step runs after the exempt totals and before pension alimenticia.
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is not recomputed before DEDU here, so the perception total from the start
                ' of this run is the one kept.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' 06/Nov/2020
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DOS_POR_CIENTO runs after CHEQ, as in the aguinaldo run.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' This is the only step run for a worker with CalcularNomina off.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Special-period run built around concept "29". Like the fondo de ahorro run, it has no Else
    ''' branch for a worker with CalcularNomina off.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The perception totals are built from this single perception step before the tax
                ' choice below.
                Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '--------------------- Reglamento Isr------------------------------------------------
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' For Reglamento 80 on concept "29", the same table "99" and
                    ' ISPTProyectaPeriodo dispatch as the regular payroll decides the tax step.
                    ' Reglamento 86 uses the article 86 step, and any other value runs no tax
                    ' step.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select
                    Else
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '-------------------------------------------------------------------------------------


                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Unlike the aguinaldo run, PERC is not recomputed here, so the value from the
                ' start of this run stands.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try

    End Sub


    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            ' The body is empty, so this entry point leaves mCONCEPTOS unchanged whatever
            ' CalcularNomina holds.
            If mTRABAJADOR.CalcularNomina Then
                ' con la estructura como esta ahora seria una sustitucion de la normal realmente !
            End If
        Catch ex As Exception
            ' This Catch shows the message but does not rethrow, unlike the runs above.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2


        Try
            ' Like the contingency run, the body is empty and the Catch does not rethrow.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)

        End Try
    End Sub

End Class
