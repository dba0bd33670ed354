' Runs one worker's payroll for each kind of period by calling formula steps in a fixed order over
' a shared concept collection keyed by code. Each Procesar method receives the worker, the period,
' the concepts, the balances, the overtime and the annual concepts. Earlier steps write Total
' values that the summary steps PERC, EXEN, PGR1, DEDU and CHEQ later read, so reordering calls
' changes results. The perception and deduction helpers fill in captured amounts from Cap1..Cap3
' and reset the exempt and taxable split. Errors are shown in a message box, and only the regular
' payroll run rethrows them.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Used as the PTU fallback for workers not flagged CalcularNomina. It copies the worker's
    ''' incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS, then zeroes one pay
    ''' total chosen by payment type. A failure part way, such as a null TipoPago making Trim throw,
    ''' shows a message and keeps the assignments already made.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The match ignores padding and case, so " tarjeta " becomes "TARJETA" and zeroes
            ' CHEQ. Any other type, such as "EFECTIVO", zeroes TOTA instead.
            If ((UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE")) Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Walks every concept and tests whether its trimmed key occurs anywhere inside
    ''' gPARAMS02.ConceptosIETU. InStr returns 0 only when the key is not found.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                ' This is a substring test, not an exact match. A key "P1" is found inside a list
                ' such as "P10,P20".
                If (InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) <> 0) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills in the amounts of perceptions that no formula step has set. Only concepts of type "P"
    ''' (trimmed, any case) whose Total is still 0 are touched, so amounts computed earlier in the
    ''' run are kept.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    ' A captured perception takes the first nonzero of Cap1, Cap2 and Cap3. For
                    ' example, Cap1=0, Cap2=150 and Cap3=200 give a Total of 150. A non-captured
                    ' perception keeps its Total of 0 but still gets its split reset below.
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    ' The split is rebuilt from the final Total. Total 150 of class NORMAL ends
                    ' with Exento 0 and Gravado 150, while the same Total of any other class ends
                    ' with Exento 0 and Gravado 0.
                    mConcepto.Exento = 0
                    ' ClaseCon is compared without padding and case-sensitive. Any class
                    ' other than NORMAL counts as fully non-taxable here.
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon.Trim = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part (Total minus Exento) to the accumulator PGR1, PGR2 or PGR3,
    ''' chosen by its Reglamento value. Any other Reglamento adds nothing. Example: Total 1000,
    ''' Exento 300 and Reglamento 86 add 700 to PGR2. Because it uses +=, calling it twice for the
    ''' same concept counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Settles every deduction before the d_ formula steps run. Captured deductions take their
    ''' amount from Cap1..Cap3, and balance-managed ones are recalculated against mSALDOS. Every
    ''' deduction ends with a zero exempt and taxable split.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                ' Unlike the perception pass, there is no Total = 0 check here. A captured
                ' deduction therefore overwrites any Total it already had, and with all three Cap
                ' values at 0 it is forced to 0.
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    Else
                        ' Only non-captured deductions reach this point. Their balance is
                        ' recalculated only when the caller passes AplicaSaldos True and the
                        ' concept is flagged IsManejaSaldo; otherwise the Total is left as it was.
                        If AplicaSaldos Then
                            If mConcepto.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions carry no exempt or taxable portion, so both are cleared whatever
                    ' the Total is.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Regular payroll run. The order is: day counts, formula perceptions, captured perceptions,
    ''' perception totals, then deductions only when PERC is positive, then employer provisions, and
    ''' finally the recomputed perception, deduction and net totals.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception skips all remaining steps for this worker; it is shown and then rethrown,
        ' so the caller receives it.
        Try

            ' The day-count concepts are all computed before any perception step, so they are
            ' already in mCONCEPTOS when the perceptions run.
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")

            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' This call must stay after every p_ step. It only fills perceptions whose Total is
            ' still 0, so formula results win and captured Cap values apply only where no formula
            ' produced an amount.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

            ' PERC, EXEN and PGR1 are computed here so that the ISPT and deduction steps can read
            ' them. PERC is computed again near the end, once deductions and provisions are in
            ' place.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' A worker whose perceptions sum to 0 or less skips every deduction, including ISPT
            ' and all balance-driven deductions. The provisions and final totals below still run
            ' for that worker.
            If mCONCEPTOS.Item("PERC").Total > 0 Then
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' With ISPT table "99" (trimmed), the variant is chosen by
                ' gPARAMS02.ISPTProyectaPeriodo. A value of 1, 2 or 3 selects a step, and any
                ' other value runs no d_51 step at all. Every other table code uses
                ' d_51_ISPT_SegunTabla.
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

                ' The ISPT and credit adjustments run after whichever d_51 variant was chosen, so
                ' they see its result.
                d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            End If

            ' Employer provisions are computed for every worker, whether or not the deduction
            ' block ran.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions are summed again before DEDU. CHEQ comes last because it is computed
            ' from both totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' conceptos nuevos

        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. It does not check CalcularNomina, so it runs for every worker passed in.
    ''' Unlike the regular run, an exception is only shown and not rethrown, which leaves the
    ''' remaining steps unrun without the caller learning of it.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            ' The bonus days are computed before p_30_AGUINALDO_, which runs immediately after
            ' them.
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The first set of totals gives the tax and deduction steps PERC, EXEN and PGR1 after
            ' the bonus and its adjustment have been posted.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is recomputed after the deduction steps and the d_590Z adjustment, just before
            ' DEDU and CHEQ are derived.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' conceptos nuevos
        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund settlement run, done only for workers with CalcularNomina set. Other workers'
    ''' concepts are left as they were, and errors are shown without being rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then


                ' Interest and both refunds are posted before any total, so PERC, EXEN and PGR1
                ' include them.
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The INFONAVIT adjustment runs between the two PERC computations and before DEDU,
                ' so DEDU and CHEQ include it.
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing run. Workers without CalcularNomina are not computed; instead they get their
    ''' day counts copied and their pay total zeroed through c_NO_CALCULADO_INCAPACITADO.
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


                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' In this run PGR1 is computed before PERC, which is the reverse of the other
                ' runs. Any dependence of PGR1 on PERC would show up here.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step runs after PERC and EXEN are set, and before pension deductions and
                ' DEDU are summed.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' conceptos nuevos
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run, done only for workers with CalcularNomina set. The bonus and its tax
    ''' step come first, then the perception totals, then payment and deduction totals, and finally
    ''' the net amount in CHEQ.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' In this run the tax step comes before PERC, EXEN and PGR1, so it runs before
                ' those totals are computed for this run.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The payment-by-cheque deduction is posted before DEDU so that it is counted in
                ' deductions and in CHEQ.
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
