' Implements the three calculation entry points of I_FORMULARIO: regular payroll, aguinaldo and
' savings fund. Each runs a fixed sequence of routines that read and write one shared mCONCEPTOS
' collection, keyed by concept code. The helpers in the region build totals: the exempt sum EXEN,
' its deductible split, taxable PGR1, the 2% payroll amount, and captured amounts for perceptions
' and deductions. Order matters, because the total routines read the Total and Exento values that
' earlier routines leave in the collection. Helpers show errors in a message box and carry on,
' while the entry points show the error and rethrow it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CLASES_NOMINA

Imports System.Data.SqlClient
Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

#Region "Secciones GLOBO"


    ''' <summary>
    ''' Sums Exento over every perception with a nonzero Total and assigns the sum to EXEN,
    ''' replacing any earlier value, so running it again gives the same result. For example,
    ''' perceptions with Exento 100 and 50 plus one with Total 0 and Exento 30 give EXEN = 150.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim bExentos As Double = 0
            Dim Concept As CLS_CONCEPTO
            For Each Concept In mCONCEPTOS
                ' Only Trim is applied to the type code here, so unlike fnAplicaPercepciones a
                ' lowercase "p" does not count as a perception.
                If Concept.TipoConcepto.Trim = "P" And Concept.Total <> 0 Then
                    bExentos += Concept.Exento

                End If
            Next

            mCONCEPTOS("EXEN").Total = bExentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the percentage in gPARAMS02.FactorSubcidio. With EXEN 1,000 and a factor of
    ''' 53, EXDED becomes 530 and EXNDE becomes 470. When the factor is zero, neither concept is
    ''' written, so both keep whatever they held before.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim _exento As Double
                Dim _deducible As Double
                Dim _conceptosnoDed As Double

                'Si aplica deducciones del exento, calculamos los conceptos cancelados.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    _exento = gPARAMS02.FactorSubcidio / 100
                    _deducible = .Item("EXEN").Total * _exento
                    _conceptosnoDed = .Item("EXEN").Total - _deducible

                    .Item("EXDED").Total = _deducible 'deducible
                    .Item("EXNDE").Total = _conceptosnoDed 'no deducible
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PGR1 is produced by GENERA_PERCEPCION_GRAVADA_ and then reduced by RPGR1. In
    ''' ProcesarCalculoNomina, c_RPGR1_RestaPGR1_ runs before this call, so RPGR1 is already set
    ''' when it is subtracted.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'CONCEPTOS
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            mCONCEPTOS("PGR1").Total -= mCONCEPTOS("RPGR1").Total

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds each listed perception times gPARAMS02._2PorcientoSobreNomina into 2%SN. The parameter
    ''' is used directly as a multiplier, so a value of 0.02 turns a Total of 5,000 into 100.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concept As CLS_CONCEPTO
            ' Zeroed first because the loop accumulates; the entry points call this once, as their
            ' last step, after totals are final.
            mCONCEPTOS("2%SN").Total = 0

            For Each Concept In mCONCEPTOS
                ' Wrapping the key in commas keeps a short key such as "1" from matching inside
                ' "11" or "21".
                Dim mClave As String = "," & Concept.Clave.Trim & ","
                ' InStr returns the match position, and with Option Strict Off the And terms
                ' combine bitwise on integers, so the test passes only when the key is found
                ' and every other condition holds. The key is searched between commas in the
                ' list with its spaces removed, so the Conceptos2pSn list is expected to end
                ' each key with a comma.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), mClave) And Concept.TipoConcepto.Trim = "P" And Concept.Total <> 0 And Concept.Totaliza Then
                    mCONCEPTOS("2%SN").Total += Concept.Total * gPARAMS02._2PorcientoSobreNomina


                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into their day concepts. It then
    ''' zeroes one of two amounts depending on the payment type: CHEQ for card or cheque payment,
    ''' and TOTA for anything else.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Trimmed and upper-cased, so "tarjeta " and "Cheque" match too.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'SI EL CONCEPTO ESTA EN CONCEPTOSIETU, ES DEDUCIBLE DEL IMPUESTO
            Dim Concept As CLS_CONCEPTO

            For Each Concept In mCONCEPTOS
                Dim AUX As String
                If InStr(gPARAMS02.ConceptosIETU, Concept.Clave.Trim) Then
                    AUX = "x"
                End If

            Next


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try



    End Function

    ''' <summary>
    ''' Fills in perceptions that no earlier p_ routine gave an amount, meaning those whose Total is
    ''' still 0. A captured one takes the first nonzero of Cap1, Cap2 and Cap3: with Cap1 0, Cap2
    ''' 250 and Cap3 400 it gets 250. Perceptions that already have a nonzero Total are left
    ''' completely untouched.
    ''' </summary>
    Protected Overloads Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim Concept As CLS_CONCEPTO
        Try

            For Each Concept In mCONCEPTOS
                If Concept.TipoConcepto.Trim.ToUpper = "P" And Concept.Total = 0 Then
                    If Concept.Capturado Then
                        If Concept.Cap1 <> 0 Then
                            Concept.Total = Concept.Cap1
                        ElseIf Concept.Cap2 <> 0 Then
                            Concept.Total = Concept.Cap2
                        ElseIf Concept.Cap3 <> 0 Then
                            Concept.Total = Concept.Cap3
                        Else
                            Concept.Total = 0
                        End If
                    End If
                    ' Every zero-Total perception has Exento reset and Gravado set, even when it
                    ' is not captured. Only ClaseCon exactly "NORMAL" (case-sensitive, untrimmed)
                    ' counts as fully taxable.
                    Concept.Exento = 0
                    Concept.Gravado = IIf(Concept.ClaseCon = "NORMAL", Concept.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to the PGR bucket chosen by Reglamento: 80 goes
    ''' to PGR1, 86 to PGR2 and 79 to PGR3; any other value adds nothing. A concept with Total
    ''' 1,200, Exento 200 and Reglamento 86 adds 1,000 to PGR2. Because it adds instead of
    ''' assigning, the buckets build up across calls.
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
    ''' Unlike the perception pass, this handles every deduction whatever its current Total. A
    ''' captured deduction with all three Cap values at zero is forced to 0. Non-captured deductions
    ''' that keep a balance are sent to fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is True.
    ''' Exento and Gravado are always zeroed, because deductions are not taxable income.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim Concept As CLS_CONCEPTO
        Try

            For Each Concept In mCONCEPTOS
                ' Upper-cased, so "d" and "D" both count as deductions.
                If Concept.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concept.Capturado Then
                        If Concept.Cap1 <> 0 Then
                            Concept.Total = Concept.Cap1
                        ElseIf Concept.Cap2 <> 0 Then
                            Concept.Total = Concept.Cap2
                        ElseIf Concept.Cap3 <> 0 Then
                            Concept.Total = Concept.Cap3
                        Else
                            Concept.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If Concept.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concept, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    Concept.Exento = 0
                    Concept.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs sp_CAL_Get_No_Prima_ for the given worker key and returns the cap1 column of the first
    ''' row returned. When the procedure returns no rows, _valor stays at 0 and the function returns
    ''' 0.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)

        Dim _table As New DataTable
        Dim _valor As Double

        Try
            'Obtenemos las horas extras de la tabla horas extras.
            Using conn_replica As New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn_replica.Open()
            Dim cmd_replica As New System.Data.SqlClient.SqlCommand

            cmd_replica.Connection = conn_replica
            ' SqlCommand.CommandTimeout is measured in seconds.
            cmd_replica.CommandTimeout = 30000
            cmd_replica.CommandType = CommandType.StoredProcedure

            cmd_replica.CommandText = "sp_CAL_Get_No_Prima_"
            cmd_replica.Parameters.Add("@clave_trabajador", clave_trabajador)


            Dim adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(cmd_replica)
            adapter.Fill(_table)
            conn_replica.Close()
            End Using

            If _table.Rows.Count > 0 Then
                ' With Option Strict Off, the cell value is converted to Double implicitly.
                _valor = _table.Rows.Item(0).Item("cap1")
            End If

            Get_No_Primas_ = _valor

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try

    End Function


#End Region


    ''' <summary>
    ''' Regular payroll: day counts first, then the individual perceptions, then the captured
    ''' perceptions. After that come the perception totals, the deductions, the provisions and the
    ''' final summary. Day concepts come first because later amounts can depend on them. Errors are
    ''' shown and rethrown so the caller knows this worker failed.
    ''' </summary>
    Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try
            '----------------------------------------------- PERCEPCIONES ---------------------------------------------------------------------
            'INICIO.Dias
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FIn.Dias
            'INICIO.Percepciones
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
            p_28_Remuneracion_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ': FIn.Percepciones

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

            ' Runs before c_PGR1_PERCEPCION_GRAVADA_ so that RPGR1 is ready to be subtracted from
            ' PGR1.
            c_RPGR1_RestaPGR1_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INICIO.TOTALES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after fnAplicaPercepciones so that captured perceptions, whose Exento was reset
            ' to zero, are counted with their final values.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FIn.TOTALES

            '----------------------------------------------- DEDUCCIONES ---------------------------------------------------------------------
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

            ' Table "99" picks the tax method from ISPTProyectaPeriodo: 1 for plain, 2 for
            ' projected, 3 for projected with monthly subsidy. Any other setting computes no ISPT.
            ' Any table other than "99" uses the per-table calculation.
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

            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' PERC here is the perception total computed before the deductions, so union dues and
            ' CROC life insurance are charged only when the worker has some perception this
            ' period.
            If mCONCEPTOS("PERC").Total > 0 Then
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            'RESUMENx
            '----------------------------------------------- PROVISIONES -------------------------------------------------------------------
            'PROVISIONES
            '---------------------------------------------------------------------------------------------------------------
            'INICIO.Provision
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INICIO.20121012
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'FIN.20121012

            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Totals are recomputed after all deductions and provisions, so PERC, DEDU and the net
            ' in CHEQ reflect every change made above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs last so that it works on final perception totals; it resets 2%SN before
            ' summing.
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FIn.Provision
            ': FIn.Resumen 
            '---------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL.ProcesarCalculo : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Aguinaldo run: a reduced sequence of aguinaldo days, the aguinaldo amount, adjustments and
    ''' taxes, followed by the same closing totals as the regular payroll. Errors are shown and
    ''' rethrown.
    ''' </summary>
    Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Computed here so the exempt and taxable totals that follow see this run's
            ' perceptions. It is computed again after the deductions so that it includes any
            ' change made in between.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'RESUMEN
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("CLS_ROYAL.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Savings-fund run: interest and refunds as perceptions, the fund-loan discount as a
    ''' deduction, then totals and the net amount. Errors are shown and rethrown.
    ''' </summary>
    Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            ' Workers with CalcularNomina False are skipped completely, so their concepts keep
            ' whatever values they already had.
            If mTRABAJADOR.CalcularNomina Then
                'PERCEPCIONES
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'TOTAL
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DEDUCCIONES
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'TOTAL
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PROVISION
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try


    End Sub

End Class
