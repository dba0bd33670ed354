' Runs one worker's payroll calculation for each kind of run the I_FORMULARIO interface exposes:
' regular payroll, aguinaldo, savings fund, PTU, special period and two further entries. Each
' entry point receives the worker, the period and the concept collection keyed by concept code. It
' calls the c_, p_ and d_ routines in a fixed order, and all of them write into the same
' mCONCEPTOS items. The c_PERC, c_EXEN and c_PGR1 totals run after the amount routines. Every
' entry point that calls both c_DEDU and c_CHEQ calls c_DEDU first. The shared helpers fill
' perception and deduction concepts that no specific routine set, and route taxable amounts into
' accumulators by regulation number.
Imports System.Windows.Forms
Imports System.Math
Imports MOD_FUNCIONES

Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

#Region "Metodos"

#Region "Procesos Especiales"

    ''' <summary>
    ''' Writes the worker's day counts into DINCAP, DVAC and DAUS and zeroes one payment concept.
    ''' ProcesarCalculoPTU uses it for workers whose CalcularNomina is false. Any exception is shown
    ''' in a message box and not raised again, so the caller continues as if it had succeeded.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The pay type is trimmed and upper-cased before the test, so " tarjeta " matches. In
            ' that case CHEQ becomes 0 and TOTA keeps its value. Any other type, such as
            ' "EFECTIVO", zeroes TOTA instead. Or evaluates both sides, and a null TipoPago raises
            ' an exception that the Catch shows.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0.0#
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0#
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Calculos Basicos"

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' InStr returns the 1-based position of the trimmed key inside the ConceptosIETU
                ' text, or 0 when it is absent. A nonzero position converts to True, so a plain
                ' substring match counts: key "01" matches inside "P010".
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If

            Next

        Catch ex As Exception
            ' The exception is shown and not raised again, so callers carry on.
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Funciones Comunes"

    ''' <summary>
    ''' Fills in perception concepts (TipoConcepto "P", trimmed, any case) that are still at zero
    ''' after the specific routines. It then sets their taxable split. Concepts that already have a
    ''' nonzero Total are skipped entirely, so their Total, Exento and Gravado stay as the routine
    ''' that set them left them.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                         ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' And evaluates both conditions. A perception with Total 0 that was not captured
                ' still passes, and its Exento and Gravado are reset to 0 below.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And (mCONCEPTO.Total = 0) Then
                    If mCONCEPTO.Capturado Then
                        ' Takes the first nonzero capture, checking Cap1, then Cap2, then Cap3.
                        ' With Cap1=0, Cap2=150 and Cap3=200 the Total becomes 150. With all three
                        ' at 0 it stays 0.
                        mCONCEPTO.Total = If(mCONCEPTO.Cap1 <> 0, mCONCEPTO.Cap1, If(mCONCEPTO.Cap2 <> 0, mCONCEPTO.Cap2, If(mCONCEPTO.Cap3 <> 0, mCONCEPTO.Cap3, 0.0#)))
                    End If
                    mCONCEPTO.Exento = 0
                    ' The ClaseCon test is exact and case-sensitive with no trimming, so "normal"
                    ' or "NORMAL " gives Gravado 0. With ClaseCon "NORMAL" and Total 150, Gravado
                    ' is 150 and Exento is 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            ' The exception is swallowed, so ProcesarCalculoNomina goes on to the totals with
            ' whichever concepts were processed before the failure.
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the concept's non-exempt amount (Total minus Exento) to one of three accumulators,
    ''' chosen by its Reglamento value. For example, Total 1000, Exento 300 and Reglamento 86 add
    ''' 700 to PGR2. Values other than 80, 86 and 79 add nothing. Because it uses +=, the
    ''' accumulators must start from their intended base, and calling it twice for one concept
    ''' counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every deduction concept (TipoConcepto "D", trimmed, any case). A captured concept
    ''' takes its first nonzero capture. Otherwise, when AplicaSaldos is true and the concept keeps
    ''' a balance, fnCALCULaSALDoCONCEPTo computes it from mSALDOS with the given Operacion. Every
    ''' deduction then gets Exento and Gravado set to 0.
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
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' Unlike the perception helper, there is no Total = 0 test here. A captured
                    ' deduction is overwritten even if it already had an amount. For example,
                    ' Total 50 with all three captures at 0 becomes 0.
                    If mCONCEPTO.Capturado Then
                        mCONCEPTO.Total = If(mCONCEPTO.Cap1 <> 0, mCONCEPTO.Cap1, If(mCONCEPTO.Cap2 <> 0, mCONCEPTO.Cap2, If(mCONCEPTO.Cap3 <> 0, mCONCEPTO.Cap3, 0.0#)))
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' The exception is swallowed, so the deduction routines that follow in
            ' ProcesarCalculoNomina still run.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Regular payroll run. This entry point has no CalcularNomina test and runs for every worker
    ''' it is given. The order is day counts, then specific perceptions, then the fill-in of
    ''' remaining perceptions, then the totals. Deductions, tax and provisions run only when the
    ''' PERC total is positive. The closing totals and the net always run last.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                         ) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' The day-count concepts are filled before any p_ routine, so any perception routine
            ' that reads them sees this period's values.
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' "N" is the Operacion code this run passes to its helpers. The same letter goes to
            ' fnAplicaPercepciones, fnAplicaSaldoSyDeducciones and d_51_ISPT_ProyectaSUBSMen.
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

            ' Placed after every specific perception routine. Only perceptions those routines left
            ' at zero take captured amounts here, and the taxable split is set before the totals
            ' below read it.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO,
                                          mCONCEPTOS, mANUALES,
                                          mSALDOS, mHORAsEXTRAS, "N")

            ' The totals are computed here so that the PERC test just below sees this run's
            ' perceptions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' When PERC is zero or negative, every deduction, tax and provision step is skipped,
            ' and those concepts keep whatever values they held. The closing totals after this
            ' block still run.
            If mCONCEPTOS("PERC").Total > 0 Then

                ' AplicaSaldos is True, so uncaptured deductions that keep a balance are computed
                ' from mSALDOS before the specific d_ routines run.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO,
                                                  mCONCEPTOS, mANUALES,
                                                  mSALDOS, mHORAsEXTRAS, True, "N")

                ' Tabla_Ispt is trimmed before the comparison. For "99" the variant depends on
                ' gPARAMS02.ISPTProyectaPeriodo: 1, 2 or 3 picks one routine, and any other value
                ' runs no d_51 routine at all. Every other table code goes to
                ' d_51_ISPT_SegunTabla.
                If (mPERIODO.Tabla_Ispt.Trim = "99") Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS, mANUALES)

                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(
                                     mTRABAJADOR,
                                     mPERIODO,
                                     mCONCEPTOS)
                End If

                ' The d_51B and d_51C adjustments run after whichever d_51 variant was chosen, so
                ' they see its result.
                d_51B_AJUSTE_ISPT_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS, mSALDOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_52_IMSS_(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS)

                d_53_VALES_DESPENSA_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)

                ' Three savings-fund deductions run in sequence, and all three receive mSALDOS and
                ' mANUALES.
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS)

                d_56_CREDITO_INFONAVIT_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)
                d_56B_SEGURO_VIVIENDA_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS, mANUALES)


                d_58_CUOTA_SINDICAL_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)

                d_58A_CUOTA_INSCRIP_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS, mANUALES)

                d_59_ALIMENTOS_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)


                d_60_SEG_VIDA_CROC_(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS)

                d_60A_SEG_VIDA_CONFI_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS)

                d_61_PAGO_X_CHEQUE_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)

                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS, mSALDOS)


                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS, mSALDOS)


                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_65_HABITACION_(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS, mSALDOS)

                d_65B_GAFETES_(mTRABAJADOR,
                                       mPERIODO,
                                       mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR,
                                             mPERIODO,
                                             mCONCEPTOS)

                d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_65F_TARJETA_SALUD_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)

                d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                ' The provisions are computed only inside the positive-PERC branch, after all
                ' deductions.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

            ' PERC is recomputed after the branch, then c_DEDU and then c_CHEQ. This way the net
            ' covers both the path that skipped deductions and any change made inside the branch.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs after the net has been computed.
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Any exception stops the remaining steps for this worker and keeps whatever earlier
            ' steps already wrote into mCONCEPTOS. It shows a modal message and then raises the
            ' exception again, so the caller can tell the calculation failed.
            MessageBox.Show("CLS_VELNENEX.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. Like the regular run it has no CalcularNomina test. It fills the days concept
    ''' and the aguinaldo concept, then the adjustment perceptions, and then the totals. A reduced
    ''' set of deductions follows before the final totals. It uses d_51x_REGLAMENTO_86_, not the
    ''' _PTU variant used by the regular and PTU runs. Errors are shown and then raised again.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                    ) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs after c_PGR1 and the other totals, so it sees the totals this run just
            ' computed.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' The d_590Z adjustment deduction comes after the other deductions and before the
            ' final totals, so c_DEDU includes it.
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund run, done only for workers with CalcularNomina set. Other workers' concepts are
    ''' left as they were received. It computes interest and both refund perceptions from mSALDOS,
    ''' then the totals and two deductions, then the net. This run has no tax step and no
    ''' c_DOS_POR_CIENTO_SN_ call.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                   ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. Workers with CalcularNomina set get days, perceptions, totals, the d_51x _PTU step,
    ''' pension, deductions, net and the final c_DOS_POR_CIENTO_SN_ step. All other workers go
    ''' through c_NO_CALCULADO_INCAPACITADO instead.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                   ) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here c_PGR1 runs before c_PERC and c_EXEN, the reverse of the order used by the
                ' regular, aguinaldo and savings-fund runs.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The d_51x _PTU step comes after the three totals and before the pension
                ' deduction.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' A worker who is not calculated still gets day counts copied and one payment
                ' concept zeroed. That helper swallows its own errors, so this branch never
                ' reaches the Catch below.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run for workers with CalcularNomina set. Here d_51x_REGLAMENTO_86_PTU_ runs
    ''' before the three totals, whereas the PTU run calls it after them. Workers without the flag
    ''' are left unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                   ) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This is the only deduction routine in this run, and it is called before c_DEDU
                ' and c_CHEQ so the net includes it.
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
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
            ' Unlike the runs that end with Throw, this Catch only shows the message, so the
            ' caller sees no failure.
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
            ' Same as ProcesarCalculoContingencia: the exception is shown and not raised again.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
