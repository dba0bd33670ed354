' Builds a worker's payroll for a period by running fixed sequences of concept routines over one
' shared concept collection, whose entries are reached by codes such as "01A", "50" or "PGR1".
' Each I_FORMULARIO entry point first checks the worker's CalcularNomina flag and then calls its
' steps in a set order. Later steps read the Total, Cap and Capturado values that earlier steps
' left in the same collection, so reordering the calls changes the results. The helpers here pick
' a concept's total from its first nonzero capture, add taxable amounts into the PGR1 to PGR3
' accumulators, reset deductions before tax, and find the latest hiring anniversary. Most routines
' catch their own exceptions and show them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 01A from its captures and, only when 01A has a nonzero capture, derives
    ''' concepts 61 and 50 from it. Each concept uses the same precedence: a nonzero Cap1 wins, then
    ''' Cap2, then Cap3, and a value is computed only when all three are zero.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lPERIODO As CLS_PERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lBase As Double

            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            Dim DiasMes As Double
            DiasMes = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)

            Dim IMSS As Double
            IMSS = lCONCEPTOS("50").Total

            ' When all three captures of 01A are zero, the whole block is skipped, so 01A, 61 and
            ' 50 keep whatever totals they already had.
            If lCONCEPTOS("01A").Cap1 <> 0 Or lCONCEPTOS("01A").Cap2 <> 0 Or lCONCEPTOS("01A").Cap3 <> 0 Then

                If lCONCEPTOS("01A").Cap1 <> 0 Then
                    ' Cap1 is taken as a foreign amount and Cap2 or Cap3 as an amount already in local
                    ' currency. With Cap1 = 100 and TipoCambio = 20.5, Total = 2050 and lBase
                    ' = 1025.
                    lCONCEPTOS("01A").Total = lCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    ' Whichever capture is chosen, lBase is half of the resulting 01A total; the
                    ' outer test ensures that one of these three branches runs before lBase is
                    ' used for 61.
                    lBase = lCONCEPTOS("01A").Total / 2
                ElseIf lCONCEPTOS("01A").Cap2 <> 0 Then
                    lCONCEPTOS("01A").Total = lCONCEPTOS("01A").Cap2
                    lBase = lCONCEPTOS("01A").Total / 2
                ElseIf lCONCEPTOS("01A").Cap3 <> 0 Then
                    lCONCEPTOS("01A").Total = lCONCEPTOS("01A").Cap3
                    lBase = lCONCEPTOS("01A").Total / 2
                End If

                ' 61 is computed only when nothing was captured for it; a captured value is taken
                ' as it is and does not depend on 01A at all.
                If lCONCEPTOS("61").Cap1 <> 0 Then
                    lCONCEPTOS("61").Total = lCONCEPTOS("61").Cap1
                ElseIf lCONCEPTOS("61").Cap2 <> 0 Then
                    lCONCEPTOS("61").Total = lCONCEPTOS("61").Cap2
                ElseIf lCONCEPTOS("61").Cap3 <> 0 Then
                    lCONCEPTOS("61").Total = lCONCEPTOS("61").Cap3
                Else
                    ' The computed 61 is lBase less whatever total 65A holds when this runs. With
                    ' lBase = 1025 and 65A = 200, 61 = 825.
                    lCONCEPTOS("61").Total = lBase - lCONCEPTOS("65A").Total
                    ' Storing the result in Cap1 and flagging it as captured means that a later
                    ' run of this function takes the Cap1 branch above and reuses 825, instead of
                    ' recomputing it from a changed 01A or 65A. The incidence is recorded under
                    ' the worker's Clave.
                    lCONCEPTOS("61").Cap1 = lCONCEPTOS("61").Total
                    lCONCEPTOS("61").Capturado = True
                    lCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If lCONCEPTOS("50").Cap1 <> 0 Then
                    ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                    lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap1
                    lCONCEPTOS("50").Capturado = True
                    lCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf lCONCEPTOS("50").Cap2 <> 0 Then
                    lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap2
                ElseIf lCONCEPTOS("50").Cap3 <> 0 Then
                    lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap3
                Else
                    ' The computed 50 is 61's total less the current CHEQ total. Continuing the
                    ' example with CHEQ = 500, 50 = 825 - 500 = 325. Like 61, it is written back
                    ' into Cap1, so later runs keep it.
                    lCONCEPTOS("50").Cap1 = lCONCEPTOS("61").Total - lCONCEPTOS("CHEQ").Total
                    lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap1
                    lCONCEPTOS("50").Capturado = True
                    lCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If
        Catch w As Exception
            ' A failure is only shown here; any concepts already changed above stay changed.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & w.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTO As CLS_CONCEPTO
            For Each lCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, lCONCEPTO.Clave.Trim) <> 0 Then

                End If
            Next
        Catch w As Exception
            MessageBox.Show("c_IETU() : " & w.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to an accumulator chosen by its
    ''' Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and any other value leaves all three
    ''' unchanged. Because it adds rather than assigns, the accumulators must be cleared before a
    ''' pass over the concepts, and calling it twice for one concept counts that concept twice.
    ''' Example: Total 1000 with Exento 300 under 86 adds 700 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch w As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & w.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares every deduction concept, meaning TipoConcepto "D" after trimming and upper-casing,
    ''' before tax and the d_ routines run. A captured deduction takes its first nonzero capture in
    ''' Cap1, Cap2, Cap3 order, or zero when all three are zero. An uncaptured one goes to
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is true and IsManejaSaldo is set; otherwise
    ''' its Total is kept. Concepts of any other type are not touched.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            Dim lCONCEPTO As CLS_CONCEPTO
            For Each lCONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If lCONCEPTO.Capturado Then
                        If lCONCEPTO.Cap1 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap1
                        ElseIf lCONCEPTO.Cap2 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap2
                        ElseIf lCONCEPTO.Cap3 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap3
                        Else
                            lCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If lCONCEPTO.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(lCONCEPTO, mSALDOS, Operacion)
                    End If
                    ' Exento and Gravado are zeroed for every deduction, captured or not, so a
                    ' split left from an earlier pass does not carry into this one.
                    lCONCEPTO.Exento = 0
                    lCONCEPTO.Gravado = 0
                End If
            Next
        Catch w As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & w.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso, measured from today's date rather than from
    ''' any payroll period. It builds this year's date and returns it if it is at least one whole
    ''' day in the past; otherwise it returns last year's date. Example: for a hire on 15/3, today
    ''' 20/3 gives 15/3 of this year, and today 10/3 gives 15/3 of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        Dim Cadena As String

        ' A hire date of 29 February falls back to 28 February in a non-leap year, because that
        ' day does not exist there; the same rule is applied to last year further down.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' The date is built as "day/month/year" text and parsed by Convert.ToDateTime,
                ' which follows the current culture, so the day and month come out in that order
                ' only under a day-first date format.
                Cadena = CStr(Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year.ToString
            Else
                Cadena = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            Cadena = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
        End If

        Dim aniversario As Date = Convert.ToDateTime(Cadena)

        ' DateDiff with DateInterval.Day counts whole days, so on the anniversary itself the
        ' difference is zero and last year's date is returned.
        If CInt(DateDiff(DateInterval.Day, aniversario, Date.Now)) > 0 Then
            Return aniversario
        End If

        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(DateTime.Now.Year - 1) = False Then
                ' Arithmetic binds tighter than &, so Year - 1 is computed before it is appended
                ' to the text.
                Cadena = CStr(Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year - 1
            Else
                Cadena = Dia & "/" & Mes & "/" & DateTime.Now.Year - 1
            End If
        Else
            Cadena = Dia & "/" & Mes & "/" & DateTime.Now.Year - 1
        End If

        Return Convert.ToDateTime(Cadena)

    End Function
    ''' <summary>
    ''' Regular payroll run for one worker. Its groups run in this order: the c_D day routines, the
    ''' p_ routines, c_PERC/c_EXEN/c_PGR1, the deduction reset, one of the two d_51 routines, the
    ''' other d_ routines, the c_P provision routines, and then the final totals. Each step sees
    ''' only what the earlier ones wrote to mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' A worker with CalcularNomina false gets only c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_NORMAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This is called with AplicaSaldos True and operation "N", after the first
                ' perception totals and before every d_ routine. That way, captured and
                ' balance-driven deductions are settled, and their Exento and Gravado are zeroed,
                ' before tax is computed.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' A Tabla_Ispt of "99" after trimming selects d_51_ISPT_, which also receives the
                ' annual concepts; any other value uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time here, after all the d_ and provision
                ' routines, ahead of c_DEDU_DEDUCCIONES_, c_CHEQ_NOMINA_ELECTRONICA2_ and
                ' d_REDO_REDONDEO_.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch w As Exception
            ' The whole sequence sits in one Try, so an exception that reaches here skips every
            ' step after the one that threw and leaves mCONCEPTOS partly calculated.
            MessageBox.Show("CLS_WELNOMEX.ProcesarCalculo : " & w.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only p_29 and p_30 among the p_ routines. It uses d_51D_AjusteAnualIspt in place of the
    ''' d_51 tax routines and c_CHEQ_NOMINA_ELECTRONICA_ rather than the variant ending in 2, and it
    ''' has no deduction reset step.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch w As Exception
            MessageBox.Show("CLS_WELNOMEX.ProcesarCalculoAguinaldo : " & w.Message)
        End Try
    End Sub
    ''' <summary>
    ''' There is no Else branch, so a worker with CalcularNomina false is left untouched. No d_
    ''' routine runs in this sequence.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then


                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch w As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & w.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calls d_51_ISPT_ whatever the value of Tabla_Ispt, runs c_EXEN_EXENTOS_NOMINA_ before any
    ''' c_PERC_PERCEPCIONES_ call, and does not call c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch w As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & w.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only recomputes totals from values already in mCONCEPTOS, because no p_ or d_ routine runs.
    ''' A worker with CalcularNomina false is left untouched.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch w As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & w.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch w As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & w.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch w As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & w.Message)
        End Try
    End Sub

End Class
