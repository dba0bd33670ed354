' Runs the per-worker payroll calculation: every step reads and writes Total, Exento and Gravado
' on concepts held in one shared CLS_COLLECTION_CONCEPTOS, looked up by key such as EXEN, PGR1 or
' 2%SN. The two I_FORMULARIO entry points, ProcesarCalculoNomina and ProcesarCalculoAguinaldo,
' call the formula functions in a fixed order, since later steps total what earlier ones wrote.
' The helpers here fill captured perceptions and deductions, sum exempt amounts, split them by a
' percentage and compute 2%SN, with rates and key lists taken from the global gPARAMS02. Each
' helper shows its own errors in a message box and lets the sequence continue, while both entry
' points show the error and then rethrow it.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.Procedimientos

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the EXEN concept. A captured EXEN takes the first nonzero of Cap1, Cap2 and Cap3,
    ''' or zero when all three are zero. Otherwise EXEN becomes the sum of Exento over perceptions
    ''' with a nonzero Total, so two perceptions with Exento 300 and 150 give 450. Because it reads
    ''' Exento values set by earlier formulas, both entry points call it after the perception
    ''' formulas. Errors are shown and swallowed, and no return value is assigned.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                If .Item("EXEN").Capturado Then
                    If .Item("EXEN").Cap1 <> 0 Then
                        .Item("EXEN").Total = .Item("EXEN").Cap1
                    ElseIf .Item("EXEN").Cap2 <> 0 Then
                        .Item("EXEN").Total = .Item("EXEN").Cap2
                    ElseIf .Item("EXEN").Cap3 <> 0 Then
                        .Item("EXEN").Total = .Item("EXEN").Cap3
                    ElseIf .Item("EXEN").Cap1 = 0 Then
                        .Item("EXEN").Total = .Item("EXEN").Cap1
                    Else
                        .Item("EXEN").Total = 0
                    End If
                Else
                    ' The sum starts from zero on every call, so calling this again recomputes
                    ' EXEN rather than adding to it.
                    Dim EXENTO As Double = 0
                    For Each CONCEPTO In mCONCEPTOS
                        ' The type test is exact after Trim. A concept with zero Total adds
                        ' nothing even when it carries an Exento.
                        If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 Then
                            EXENTO += CONCEPTO.Exento
                        End If
                    Next
                    mCONCEPTOS("EXEN").Total = EXENTO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the percentage in FactorSubcidio. With EXEN 1000 and FactorSubcidio 40,
    ''' FACTOR is 0.4, EXDED gets 400 and EXNDE gets the remaining 600. When FactorSubcidio is zero,
    ''' neither EXDED nor EXNDE is touched, so both keep whatever they already held. EXEN must
    ''' already have been computed by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FACTOR As Double = (gPARAMS02.FactorSubcidio / 100)
                    Dim ContraSubsidio As Double = .Item("EXEN").Total * FACTOR
                    Dim EXENTO_ND As Double = .Item("EXEN").Total - ContraSubsidio
                    .Item("EXDED").Total = ContraSubsidio
                    .Item("EXNDE").Total = EXENTO_ND
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the taxable-perception calculation to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_. Its
    ''' only addition is the message-box error handling, which lets the caller's sequence go on.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes 2%SN from scratch. It zeroes the concept, then adds Total times
    ''' _2PorcientoSobreNomina for each perception listed in Conceptos2pSn that has a nonzero Total
    ''' and Totaliza set. The rate is a plain multiplier, so with a rate of 0.02 a listed P01 of
    ''' 1000 adds 20. Both entry points call this last, after the final perception totals are set.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            Dim CONCEPTO As CLS_CONCEPTO
            Dim Existe As String
            For Each CONCEPTO In mCONCEPTOS
                ' The key must match a whole entry of the comma-separated list in Conceptos2pSn,
                ' spaces ignored, so key P01 is looked up as ",P01,".
                Existe = "," & CONCEPTO.Clave.Trim & ","
                ' InStr returns a position, which is combined bitwise with the Boolean tests (True
                ' is -1). The condition is therefore nonzero only when the key is found and every
                ' other test holds. And does not short-circuit, so every operand is evaluated for
                ' every concept.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Existe) And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Used instead of the full calculation for workers whose CalcularNomina is off. It copies the
    ''' worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS. It then zeroes
    ''' CHEQ when TipoPago is TARJETA or CHEQUE, in any letter case, and zeroes TOTA otherwise. All
    ''' other concepts keep their current values.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CONSIDERAR_EN_IETU As Boolean
            For Each CONCEPTO In mCONCEPTOS
                CONSIDERAR_EN_IETU = (InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim))
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills perceptions (type P in any case) that the formula functions left at a zero Total: a
    ''' captured one takes the first nonzero of Cap1, Cap2 and Cap3. Perceptions with a nonzero
    ''' Total are skipped entirely, so a captured value never replaces a computed amount, and their
    ''' Exento and Gravado stay as the formulas set them. For the rest, Exento is cleared and
    ''' Gravado equals Total only when ClaseCon is exactly NORMAL. For example, a captured Cap2 of
    ''' 500 with ClaseCon NORMAL ends with Total 500, Gravado 500 and Exento 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 when Reglamento
    ''' is 80, 86 or 79; any other value changes nothing. For example, Total 1500 with Exento 500
    ''' under 86 adds 1000 to PGR2. Because it only accumulates, the targets need resetting before a
    ''' pass, and each concept must be passed once.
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
    ''' Sets every deduction (type D in any case). Unlike perceptions, a captured deduction is
    ''' overwritten whatever its current Total, taking the first nonzero of Cap1, Cap2 and Cap3, or
    ''' zero. A non-captured one changes only when AplicaSaldos is true and the deduction carries a
    ''' balance. In that case MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo computes it from mSALDOS, with
    ''' Operacion passed through. Otherwise its Total is left as it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Exento and Gravado are cleared for every deduction, including those whose
                    ' Total was left untouched.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs stored procedure sp_CAL_Get_No_Prima_ for one worker key. It returns the cap1 column of
    ''' the first row, or 0 when no row comes back. The Using block closes the connection before the
    ''' rows are read, and the DataTable keeps the data. A DBNull or non-numeric cap1 fails the
    ''' conversion to Double; like any other error, it is shown in a message box and leaves the
    ''' return value unassigned.
    ''' </summary>
    Function Get_No_Primas_(ByVal clave_trabajador As String)
        Try
            Dim dt As New DataTable()
            Dim cap1 As Double
            Using cnInVeNT As New SqlConnection(gCONFIG.CONN_STRING_SIST)

                cnInVeNT.Open()
                Dim comm_selec As New SqlCommand

                comm_selec.Connection = cnInVeNT
                ' CommandTimeout is in seconds, so 30000 lets the procedure run for over eight
                ' hours before it times out.
                comm_selec.CommandTimeout = 30000
                comm_selec.CommandType = CommandType.StoredProcedure
                comm_selec.CommandText = "sp_CAL_Get_No_Prima_"
                comm_selec.Parameters.Add("@clave_trabajador", CObj(clave_trabajador))

                Dim Adaptador_selec As New SqlDataAdapter(comm_selec)
                Adaptador_selec.Fill(dt)

            End Using
            If dt.Rows.Count > 0 Then
                cap1 = dt.Rows(0).Item("cap1")
            End If
            Get_No_Primas_ = (cap1)
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Full payroll pass for one worker, run in a fixed order because each step reads totals that
    ''' earlier steps wrote. The order is: day-count concepts, then the p_ formulas, then captured
    ''' perceptions, perception totals, EXEN and PGR1. After these come deductions with balances,
    ''' the d_51 formula chosen below, the remaining d_ formulas, the provision formulas and the
    ''' final totals. Workers with CalcularNomina off get only c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then 'A FUTURO
                c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N") 'A FUTURO
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*****************************************************************************************************************
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_28_REMONERACION_VARIABLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_34_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_35_MANUNTENCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'A FUTURO
                p_42A_FONDO_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_43_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'A FUTURO
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '*****************************************************************************************************************
                ' Runs after every p_ formula, so captured amounts fill only the perceptions that
                ' are still at zero once the formulas are done.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' EXEN sums Exento values that the p_ formulas and fnAplicaPercepciones have just
                ' set, so this call has to follow them.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' AplicaSaldos is True here, so non-captured deductions with balances are computed
                ' from mSALDOS before the tax and the other d_ formulas run.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' A Tabla_Ispt of 99 picks the method by ISPTProyectaPeriodo (1, 2 or 3), and any
                ' other value of that parameter runs no d_51 formula at all. Every other table
                ' code uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'A FUTURO
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '*****************************************************************************************************************
                d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51D_Dev_Subs_Para_el_EMpleo_Mes_Anterior_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54A_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'A FUTURO
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'A FUTURO
                d_59_ALIMENTACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                d_60_CUOTA_POR_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                d_60A_MULTA_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'A FUTURO
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) 'A FUTURO
                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES) 'A FUTURO
                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66D_BAZAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'A FUTURO
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC runs a second time here, after every d_ and provision formula. Its result
                ' thus reflects any concept changed since the first call at the perception stage.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 2%SN is computed last, from the final perception Totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Errors caught inside the individual formulas never reach this point. Anything that
            ' does is shown and then rethrown with its stack intact, so the caller sees the
            ' failure.
            MessageBox.Show("ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Shorter pass for the aguinaldo period. Unlike ProcesarCalculoNomina, it does not check
    ''' CalcularNomina, so every worker passed in is calculated. It runs the aguinaldo days and
    ''' p_30, the p_50, p_50A and p_890Z adjustments, then perception totals, EXEN and PGR1, and
    ''' only a few deductions. It ends with the same final totals and 2%SN as the payroll pass.
    ''' Errors are shown and rethrown as in the payroll pass.
    ''' </summary>
    Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50A_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' No fnAplicaPercepciones call comes before this, so EXEN sums only the Exento values
            ' set by the p_ formulas above.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Only d_51x_REGLAMENTO_86_ runs here; the d_51 method selection of the payroll pass
            ' does not apply to this pass.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception totals are recomputed after the deductions and d_590Z, so the final
            ' figures use the adjusted concepts.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

End Class
