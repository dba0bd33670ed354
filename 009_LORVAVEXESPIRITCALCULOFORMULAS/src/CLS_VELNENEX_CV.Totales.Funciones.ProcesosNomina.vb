' Runs the payroll calculation for one worker and one period by calling concept formulas in a
' fixed order on a shared concept collection, which each step reads and writes by key. Each
' Procesar method is one I_FORMULARIO entry point: regular payroll, aguinaldo, savings fund, PTU,
' special period, contingency and a second special run. Most of them follow the same shape:
' compute amounts, total PERC, EXEN and PGR1, apply deductions, then recompute the closing totals
' and CHEQ. The helper routines fill percepciones and deductions from captured values, route
' taxable amounts into PGR1 to PGR3, and blank a worker who is not calculated. Errors appear in a
' message box; the helpers swallow them, while most Procesar methods raise them again.
Imports System.Windows.Forms
Imports CONSTANTES_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.DOMINIO.CLS_NOMINA_doc
Imports LORVAVEX.ESPIRIT.Procesos


Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO
#Region "Region un regimen a la vez VELNENEX"


    ''' <summary>
    ''' Used by ProcesarCalculoPTU when the worker is not calculated. It copies the worker's
    ''' incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS, then zeroes one pay
    ''' concept. It declares no return value, so callers get Nothing. Any failure, such as a missing
    ''' concept key, shows a message and returns normally, so ProcesarCalculoPTU never sees it.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' These three assignments run in order, so if one lookup fails, the later ones are
            ' skipped and the earlier ones keep their new values.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The payment type is trimmed and upper-cased before the comparison, so " tarjeta "
            ' counts as TARJETA. Or evaluates both sides, and a Nothing TipoPago throws on Trim,
            ' which the handler catches. For TARJETA or CHEQUE only CHEQ is zeroed; any other
            ' type, including an empty one, zeroes TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Walks every concept and tests its trimmed key against the key list held in
    ''' gPARAMS02.ConceptosIETU. It declares no return value, and errors are only shown.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each C_CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' InStr returns the 1-based position, or 0 when there is no match, and a nonzero
                ' result converts to True. It matches substrings, not whole keys, so a key such as
                ' P1 also matches inside a listed P10.
                If InStr(MOD_GLOBAL.gPARAMS02.ConceptosIETU, C_CONCEPTO.Clave.Trim()) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs after all percepcion formulas in ProcesarCalculoNomina. It only touches concepts of
    ''' type P whose Total is still zero, so amounts already set by a formula are kept as they are.
    ''' The trio mANUALES, mSALDOS and mTIEMPoEXTRA and the Operacion value are accepted but not
    ''' read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal Operacion As String)
        Try
            For Each C_CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' And, not AndAlso, so both tests always run. A P concept that is not Capturado
                ' keeps Total 0, but it still gets its Exento and Gravado reset below.
                If C_CONCEPTO.TipoConcepto.Trim().ToUpper() = "P" And C_CONCEPTO.Total = 0 Then
                    If C_CONCEPTO.Capturado Then
                        ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. Example:
                        ' Cap1 = 0, Cap2 = 150, Cap3 = 80 gives Total 150; all three zero gives
                        ' Total 0.
                        If C_CONCEPTO.Cap1 <> 0 Then
                            C_CONCEPTO.Total = C_CONCEPTO.Cap1
                        ElseIf C_CONCEPTO.Cap2 <> 0 Then
                            C_CONCEPTO.Total = C_CONCEPTO.Cap2
                        ElseIf C_CONCEPTO.Cap3 <> 0 Then
                            C_CONCEPTO.Total = C_CONCEPTO.Cap3
                        Else
                            C_CONCEPTO.Total = 0
                        End If
                    End If

                    ' All of a filled percepcion is treated as taxable or as neither. Example:
                    ' Total 150 with ClaseCon "NORMAL" gives Exento 0 and Gravado 150; any other
                    ' class gives Gravado 0. ClaseCon is compared exactly, with no trim or case
                    ' change, so "normal" or "NORMAL " gives 0.
                    C_CONCEPTO.Exento = 0
                    C_CONCEPTO.Gravado = IIf(C_CONCEPTO.ClaseCon = "NORMAL", C_CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3, depending
    ''' on its Reglamento value. Any other Reglamento adds nothing. Because it accumulates with +=,
    ''' calling it twice for the same concept counts that concept twice. Example: Total 1000, Exento
    ''' 300, Reglamento 86 raises PGR2 by 700.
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
    ''' Prepares every type D concept. Unlike fnAplicaPercepciones, there is no Total = 0 guard, so
    ''' a captured deduction always overwrites whatever a formula left there. Uncaptured ones are
    ''' sent to the balance routine only when balances apply. Exento and Gravado end at 0 for every
    ''' deduction.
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
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim().ToUpper() = "D" Then
                    ' Same priority as for percepciones: Cap1, then Cap2, then Cap3. A captured
                    ' deduction with all three at zero is forced to Total 0.
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 <> 0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    Else
                        ' AndAlso skips the IsManejaSaldo check when AplicaSaldos is False. The
                        ' routine receives the concept, the balance collection and the operation
                        ' code, and how it sets Total is decided there.
                        If AplicaSaldos AndAlso oConcepto.IsManejaSaldo Then MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                    End If

                    oConcepto.Exento = 0
                    oConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Regular payroll run. Day concepts come first, then each percepcion formula, then the
    ''' captured-value pass and the first PERC, EXEN and PGR1 totals. Deductions, ISPT and
    ''' provisions run only when PERC is positive. The closing totals, CHEQ and the two-percent step
    ''' run in every case.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements FORMULAS.I_FORMULARIO.ProcesarCalculoNomina
        Try
            '***************** PRIMERO LOS DIAS ********************+

            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'SISCOII
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'SISCOII
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'SISCOII
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'SISCOII


            '****************** PERCEPCIONES ************************
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")                    'SISCOII INTEGRACION DE SUELDO NORMAL
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'SISCOII

            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'SISCOII
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                'SISCOII
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
            p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'SISCOII
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 'SISCOII
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'SISCOII
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'SISCOII
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)     'SISCOII
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'SISCOII
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII

            ' Placed after every p_ formula so it fills only what those formulas left at zero. The
            ' PERC, EXEN and PGR1 totals computed right after it then include these captured
            ' amounts.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



            ' Gate on the first PERC total. When it is zero or negative, no deduction, ISPT,
            ' adjustment or provision step runs, and the closing totals are built from the
            ' percepciones alone.
            If mCONCEPTOS("PERC").Total > 0 Then
                ' Balances are applied (True) with operation "N", so uncaptured deductions that
                ' keep a balance are computed before the ISPT and deduction formulas below.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' The trimmed table code "99" selects the ISPT method from
                ' gPARAMS02.ISPTProyectaPeriodo: 1 calls d_51_ISPT_, 2 calls d_51_ISPT_Proyecta,
                ' and 3 calls d_51_ISPT_ProyectaSUBSMen with "N". Any other setting runs no ISPT
                ' step and raises no error. Every other table code uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                    Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 '--PROYECTA
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 '--PROYECTA
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case Else
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  'SISCOII
                End If
                ' These two adjustments run after whichever ISPT step was chosen, including when
                ' none ran.
                d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'SISCOII
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 'SISCOII
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'SISCOII
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' Provisions run last inside the gate, after all deductions. A worker with no
                ' positive PERC therefore gets no provisions either.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            ' PERC is computed a second time, so the closing DEDU and CHEQ totals read values
            ' refreshed after the gated block. When the block was skipped, it is recomputed from
            ' the same percepciones.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'SISCOII
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'SISCOII
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'SISCOII
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Any exception ends the run. Steps already done keep their values, later steps are
            ' skipped, and the error is raised again after the message, so the caller can tell.
            ' The other Process methods behave the same way.
            MessageBox.Show("CLS_VELNENEX_CV.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. Unlike the other runs, it does not check CalcularNomina, so it runs for every
    ''' worker it is called with. PERC is totalled once before the deduction steps and again before
    ''' DEDU and CHEQ, so the closing totals use current values.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                            Implements FORMULAS.I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'SISCOII
            ' The p_890Z adjustment comes after the aguinaldo and net-pay percepciones and before
            ' the first totals, so its amount is included in PERC, EXEN and PGR1.
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'SISCOII
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII              
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'SISCOII         
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               'SISCOII 
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'SISCOII
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)     'SISCOII              
            ' The d_590Z adjustment closes the deduction group, before PERC, DEDU and CHEQ are
            ' recomputed.
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX_CV.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund run. When CalcularNomina is False it does nothing at all, leaving the concepts
    ''' as received. Unlike the regular, aguinaldo and PTU runs, it ends at CHEQ without the
    ''' two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                                Implements FORMULAS.I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'SISCOII
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII
                ' Only the INFONAVIT adjustment and the employee receivable deduction are applied
                ' here, after the first totals and before PERC is taken again for the closing DEDU
                ' and CHEQ.
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'SISCOII
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)    'SISCOII
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'SISCOII
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. Calculated workers get PTU days, the PTU-related percepciones, totals, the PTU
    ''' regulation step, alimony, and the closing totals. Other workers go to
    ''' c_NO_CALCULADO_INCAPACITADO instead. That routine handles its own errors, so the rethrow
    ''' here only covers the calculated branch.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                 'SISCOII  20/09/2017
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'SISCOII                
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                   'SISCOII                
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'SISCOII                
                p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'SISCOII                                              
                ' Here PGR1 is totalled before PERC and EXEN, which is the reverse of the order
                ' used in the other runs.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'SISCOII
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'SISCOII
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'SISCOII           
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'SISCOII                                 
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run, guarded by CalcularNomina. The PTU regulation step runs before the PERC,
    ''' EXEN and PGR1 totals here, not after them as in ProcesarCalculoPTU, and the cheque deduction
    ''' runs before DEDU.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                                    Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'SISCOII
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'SISCOII
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'SISCOII
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'SISCOII
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'SISCOII
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'SISCOII             
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Contingency entry point. It computes nothing for either value of CalcularNomina.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                                 Implements FORMULAS.I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            ' Unlike the handlers that end with Throw, this one only shows the message, so the
            ' caller sees a normal return.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Second special entry point. Like the contingency one, it computes nothing for either value
    ''' of CalcularNomina.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            ' Errors are shown here but not raised again, so a failure does not reach the caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
