' Computes one worker's payroll concepts for several kinds of payroll run by calling formula
' routines in a fixed order over a shared concept collection. Each Procesar routine serves one
' I_FORMULARIO entry point and first checks the worker's CalcularNomina flag. Each run computes
' day counts and earnings, then totals and exempt amounts, then taxes and other deductions, then
' the final totals and the check routine. The code reads the PERC, DNOM, DVAC, 29 and 30 entries
' after earlier routines have run, so the call order decides what those checks see.
' fnAplicaSaldoSyDeducciones sets deduction totals from captured amounts or balances, and
' fnUltimoAniversario returns the most recent anniversary of a hire date.
Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Walks the concept collection and changes only concepts whose type is "D". A captured concept
    ''' gets the first nonzero of Cap1, Cap2, Cap3 as its Total. A concept that is not captured gets
    ''' its Total from fnCALCULaSALDoCONCEPTo, with the balances and Operacion, when AplicaSaldos is
    ''' set and the concept handles balances. Any other concept keeps its Total. Every "D" concept
    ''' leaves with Exento and Gravado set to zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
        ByVal AplicaSaldos As Boolean,
        ByVal Operacion As String
        )
        Dim lCONCEPTO As CLS_CONCEPTO
        Try
            For Each lCONCEPTO In mCONCEPTOS
                ' Trim and ToUpper let " d" or "d" match as well as "D". Every other type is
                ' skipped and keeps all its fields.
                If lCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If lCONCEPTO.Capturado Then
                        ' The three captured fields are checked in order and the first nonzero one
                        ' wins. For example, Cap1 = 0, Cap2 = 150 and Cap3 = 80 gives a Total of
                        ' 150, and Cap3 is ignored.
                        If lCONCEPTO.Cap1 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap1
                        ElseIf lCONCEPTO.Cap2 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap2
                        ElseIf lCONCEPTO.Cap3 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap3
                        Else
                            ' When all three captured fields are zero, the Total is forced to 0
                            ' and any value already there is overwritten.
                            lCONCEPTO.Total = 0 ' cuando esta en cero el total
                        End If
                    Else
                        ' AndAlso skips reading IsManejaSaldo when AplicaSaldos is False. A
                        ' captured concept never reaches the balance routine, even when it handles
                        ' balances.
                        If AplicaSaldos AndAlso lCONCEPTO.IsManejaSaldo Then
                            '---rutina que calcula las deducciones sobre Saldo
                            fnCALCULaSALDoCONCEPTo(lCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Runs for captured and balance concepts alike, so no deduction carries an
                    ' exempt or taxed split out of this routine.
                    lCONCEPTO.Exento = 0
                    lCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' The error is shown and not rethrown, so the caller keeps going. Concepts after the
            ' one that failed are left unprocessed.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that falls on or before today, at midnight,
    ''' and drops the time of day. For example, with a hire date of 15/3/2010 and today 10/1/2024,
    ''' 15/3/2024 is still ahead, so the result is 15/3/2023. A hire date of 29/2 becomes 28/2 in
    ''' any year that is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As DateTime) As DateTime
        Dim FechaAniversario As DateTime
        Dim cFecha As String
        Dim lMes As Integer
        Dim lDia As Integer
        lMes = FechaIngreso.Month
        lDia = FechaIngreso.Day
        ' The leap-day case needs its own branch because "29/2" in a year that is not a leap year
        ' would make ParseExact throw. Both sides of And are Booleans, so both are simply
        ' evaluated.
        If lMes = 2 And lDia = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                ' lDia - 1 turns 29 into 28 before & joins the numbers as text. For example, in
                ' 2023 a hire date of 29/2/2012 gives "28/2/2023".
                cFecha = lDia - 1 & "/" & lMes & "/" & Date.Now.Year.ToString
            Else
                cFecha = lDia & "/" & lMes & "/" & Date.Now.Year.ToString
            End If
        Else
            ' Date.Now supplies the year, so the result depends on the machine clock at the moment
            ' of the call.
            cFecha = lDia & "/" & lMes & "/" & Date.Now.Year.ToString
        End If

        ' The text is built day/month/year and is read back in that same order, whatever the
        ' current culture.
        FechaAniversario = DateTime.ParseExact(cFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by days truncates the time span. On the anniversary day itself the count is 0,
        ' so the current year's date is returned from that day on. A date still ahead this year
        ' gives a negative count and falls back to last year.
        If CInt(DateDiff(DateInterval.Day, FechaAniversario, DateTime.Now)) >= 0 Then ' ya pasó su aniversario este año
            Return FechaAniversario
        Else
            ' Same leap-day rule, applied to the previous year. For example, on 1/2/2025 with a
            ' hire date of 29/2/2020, the candidate 28/2/2025 is still ahead, and 2024 is a leap
            ' year, so the result is 29/2/2024.
            If lMes = 2 And lDia = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    ' Subtraction binds tighter than &, so Date.Now.Year - 1 is computed as a
                    ' number before it is appended. The text ends in the previous year and is not
                    ' the year text followed by "-1".
                    cFecha = lDia - 1 & "/" & lMes & "/" & Date.Now.Year - 1
                Else
                    cFecha = lDia & "/" & lMes & "/" & Date.Now.Year - 1
                End If
            Else
                cFecha = lDia & "/" & lMes & "/" & Date.Now.Year - 1
            End If
            FechaAniversario = DateTime.ParseExact(cFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return FechaAniversario
        End If

    End Function



    ''' <summary>
    ''' Regular payroll run: day counts, then earnings, then earning totals, then deductions and
    ''' provisions, then final totals and the check routine. When CalcularNomina is False, only
    ''' c_NO_CALCULADO_INCAPACITADO runs.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                '******** D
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

                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************************
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*******************************
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '******** P
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                ' se mueve aqui
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '********* DESPUES DE VACACIONES***********
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '*** EL 7 ES AJUSTE ESPECIAL NO HAY FORMULA
                '***************************************************
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                '*********NO HAY 11, 12,14,17,32,33
                p_13_GRATIFICACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '********* NO HAY 17
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '**** NO HAY 23, 24, 25, 26, 27, 28, 30
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' fnAplicaPercepciones runs after every earnings routine. The PERC, EXEN and PGR1
                ' totals are computed next, before the deduction guard reads PERC.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' recalculando
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*******************************************************************
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60_COSTO_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************************************
                '**************** DEDUCCIONES ***************************************

                If (mCONCEPTOS.Item("PERC").Total <> 0) And (mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then
                    '*************************************************************************
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    '*******************************************************************
                    '***************CALCULO ISPT, PRIMERO BUSCA EL PERIODO DE ISPT
                    '*************SI ES PERIODO 99 QUIERE DECIR QUE BUSQUE UNA TABLA CON FECHAS Y PERIODO
                    '*********************************************************************************
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) <> "E" Then
                        ' Table "99" picks its tax routine by ISPTProyectaPeriodo. A value other
                        ' than 1, 2 or 3 runs none of the three, and the 51B to 51D routines still
                        ' follow.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    ' estas formulas son las que ocupa prosemanales
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    ' estas formulas son las que ocupa prosemanales
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    ' estas formulas son las que ocupa prosemanales
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' These run after whichever d_51 variant was chosen, and in this order.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' Runs whatever the operation mode, as long as the deduction guard passed.
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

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
                    d_71D_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '************************************************************************************************
                '*********************************COSTO SOCIAL***************************************************
                '************************************************************************************************
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '*************************************************************************************************

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Any error shows a message and is passed on to the caller, so a worker left partly
            ' computed is not taken as done. The same holds for the other Procesar routines.
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculo : " & ex.Message)
            ' A bare Throw passes the original exception and its stack trace on to the caller.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Year-end bonus run: bonus days, the bonus payment and its adjustment, then the totals, then
    ''' the tax chosen by concept "30". When CalcularNomina is False, only
    ''' c_NO_CALCULADO_INCAPACITADO runs.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '******************************************************************************************
                '***********************DEDUCCIONES********************************************************
                '******************************************************************************************
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            ' estas formulas son las que ocupa prosemanales
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            ' estas formulas son las que ocupa prosemanales
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            ' estas formulas son las que ocupa prosemanales
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' These three deductions run whichever tax branch was taken.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '****************************************************************************************
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '*********codigo de barras para la impresion del cheque********'
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here c_DOS_POR_CIENTO_SN_ runs after the check routine, while the regular run
                ' calls it before the final totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Savings-fund payout run: the worker and company refunds and their settlement, then the
    ''' totals and the check routine. There is no Else branch, so a worker with CalcularNomina False
    ''' gets no call at all, not even c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                '********************************************************************************************************************
                '**************************       PERCEPCIONES            ***********************************************************
                '********************************************************************************************************************
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '********************************************************************************************************************
                '**************************       PERCEPCIONES            ***********************************************************
                '********************************************************************************************************************

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Profit-sharing run: days and payment, then PERC and EXEN, then a fixed tax routine with no
    ''' Reglamento check. c_PGR1_PERCEPCION_GRAVADA_ is not called in this flow.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs every time, unlike the other runs, which pick the tax routine from a
                ' concept's Reglamento.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run: only earning concept 29 is computed, and its Reglamento picks the tax.
    ''' There is no Else branch for workers with CalcularNomina False.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' percepciones
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' deducciones
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                ' estas formulas son las que ocupa prosemanales
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                ' estas formulas son las que ocupa prosemanales
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' estas formulas son las que ocupa prosemanales
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                Else
                    If mCONCEPTOS.Item("29").Reglamento = 86 Then
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                End If
                ' These run whether or not a tax routine was chosen above.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
    '*********************************************
End Class
