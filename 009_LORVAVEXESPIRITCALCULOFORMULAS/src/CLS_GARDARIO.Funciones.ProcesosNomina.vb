' Implements the payroll calculation entry points of the class's form interface, one for each run
' type: regular payroll, year-end bonus, savings fund, profit sharing and special periods. Each
' entry point first checks the worker's calculation flag and then calls concept steps of the
' partial class in a fixed order. All steps share the worker, period and collection objects passed
' in, so each step sees whatever the earlier steps wrote. Earnings are totalled before taxes and
' deductions, and net and cash totals come last. A private helper finds the most recent
' anniversary of a start date.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ConexionOLD
Imports LORVAVEX.ESPIRIT.CONTROLES

Partial Public Class CLS_GARDARIO : Implements I_FORMULARIO

    ''' <summary>
    ''' Returns the anniversary of FechaIngreso that falls strictly before today: this year's date
    ''' if it has already passed, otherwise last year's. A 29 February start date becomes 28
    ''' February in any year that is not a leap year. Example: a start date of 15/3/2010, evaluated
    ''' on 10/6/2024, gives 15/3/2024; evaluated on 1/2/2024, it gives 15/3/2023.
    ''' </summary>
    Private Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim NewFecha As Date
        Dim sFechaAniversario As String
        Dim diaAniversario As Integer
        Dim mesAniversario As Integer
        Dim fechaAniversarioANNO As Date

        diaAniversario = FechaIngreso.Day
        mesAniversario = FechaIngreso.Month
        ' The Feb 29 case is handled separately because ParseExact throws a FormatException for
        ' 29/2 in a non-leap year.
        If (mesAniversario = 2 And diaAniversario = 29) Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                ' The string is built day first and read as d/M/yyyy, whatever the culture.
                sFechaAniversario = CStr(diaAniversario - 1) & "/" & CStr(mesAniversario) & "/" & Date.Now.Year.ToString
            Else
                sFechaAniversario = CStr(diaAniversario) & "/" & CStr(mesAniversario) & "/" & Date.Now.Year.ToString
            End If
        Else
            sFechaAniversario = CStr(diaAniversario) & "/" & CStr(mesAniversario) & "/" & Date.Now.Year.ToString
        End If
        ' InvariantCulture with an exact pattern makes the parse independent of the machine's
        ' regional date settings.
        fechaAniversarioANNO = DateTime.ParseExact(sFechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim difEnYears As Integer
        ' DateDiff with DateInterval.Day counts days, not years, from this year's anniversary to
        ' now, so the value is positive only when the anniversary is on an earlier calendar day.
        difEnYears = DateDiff(DateInterval.Day, fechaAniversarioANNO, Date.Now)
        ' A difference of zero (today is the anniversary) or less falls to the Else branch, so on
        ' the anniversary itself the result is last year's date.
        If difEnYears > 0 Then
            fnUltimoAniversario = fechaAniversarioANNO
        Else
            If (mesAniversario = 2 And diaAniversario = 29) Then
                ' The leap-year test uses the previous year here, because this string is built for
                ' that year.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    sFechaAniversario = CStr(diaAniversario - 1) & "/" & CStr(mesAniversario) & "/" & CStr(Date.Now.Year - 1)
                Else
                    sFechaAniversario = CStr(diaAniversario) & "/" & CStr(mesAniversario) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                    sFechaAniversario = CStr(diaAniversario) & "/" & CStr(mesAniversario) & "/" & CStr(Date.Now.Year - 1)
            End If
            NewFecha = DateTime.ParseExact(sFechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            fnUltimoAniversario = NewFecha
        End If

    End Function


    ''' <summary>
    ''' Full regular payroll run for one worker. Day counts come first, then base salary, then the
    ''' optional earnings, totals and exemptions, balances and deductions, income tax, the optional
    ''' deductions and provisions, final totals and rounding. If any step throws, the remaining
    ''' steps are skipped, the error is shown in a message box and the method returns normally.
    ''' Steps already run are not undone.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' Workers not flagged for calculation go to c_NO_CALCULADO_INCAPACITADO instead of any
            ' amount step.
            If mTRABAJADOR.CalcularNomina = True Then
                ' Vacation, paternity leave, worked, absence, rest and disability day counts are
                ' computed ahead of every money step in this method.
                Me.c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Only when the first character of Modo_Operacion is "A" do the extra earning
                ' concepts run; otherwise base salary is the only earning this method computes
                ' before totals. The same test also gates the deduction block and the rounding
                ' block below.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Me.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                ' The earnings total, exempt part and taxable part are computed after all earning
                ' steps, and before the tax steps that follow.
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Balances and deductions are applied with True and "N" before income tax is
                ' computed, so any concept these steps write is already in mCONCEPTOS when tax
                ' runs.
                Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' A Tabla_Ispt value of "99" after trimming selects d_51_ISPT_, which also
                ' receives the annual concepts; any other value selects d_51_ISPT_SegunTabla. A
                ' Nothing value makes Trim throw, and the error lands in the Catch below.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The two regulation adjustments and the credit adjustment always follow whichever
                ' tax step ran, whatever the operation mode.
                Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Me.d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Me.d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Me.d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The provision steps run last inside the "A" block, after every deduction
                    ' step.
                    Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The earnings total is computed a second time here, after the deduction and
                ' provision steps, then deductions are totalled and the electronic pay and cash
                ' totals are computed from it.
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Rounding and the two-percent step run only in "A" mode, and only after the
                    ' cash total exists.
                    Me.d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Else
                '----NO CALCULADO--------
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch e As Exception
            ' The message carries only the exception text with a fixed prefix; nothing is
            ' rethrown, so callers cannot tell that this worker failed.
            MessageBox.Show("CLS_GARDARIO.ProcesarCalculo : " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Year-end bonus run. The only earning step is p_30_AGUINALDO_. The run uses the annual tax
    ''' adjustment d_51D_AjusteAnualIspt in place of the periodic income tax steps, and no step is
    ''' gated by Modo_Operacion.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                'Si Se Calcula El Trabajador    
                Me.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Regulation 86 runs after the taxable part is known and before the annual
                ' adjustment, which receives the annual concepts, balances and overtime.
                Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The earnings total is recomputed after the tax and pension steps, before
                ' deductions and net pay are totalled.
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '------TOTAL_EFECTIVO----VIENE DE LA BASE-----
                Me.c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Unlike the regular run, the two-percent step here runs in every operation mode.
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                '----NO CALCULADO--------
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch e As Exception
            MessageBox.Show("CLS_GARDARIO.ProcesarCalculoAguinaldo : " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings fund run: interest, then the worker's and the company's returns, followed by totals.
    ''' No tax, deduction-specific or two-percent step is called. There is no Else branch, so a
    ''' worker not flagged for calculation gets no step at all, not even
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                'Si Se Calcula El Trabajador         
                Me.p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The worker's return is computed before the company's return; both receive the
                ' same balances and annual concepts.
                Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '------TOTAL_EFECTIVO----VIENE DE LA BASE-----
                Me.c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch e As Exception
            ' The message prefix omits the class name, unlike the regular and bonus runs.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Profit-sharing run: the PTU payment is the only earning. Income tax always goes through
    ''' d_51_ISPT_, whatever Tabla_Ispt holds, followed by the PTU variant of regulation 86. The
    ''' taxable-part step c_PGR1_PERCEPCION_GRAVADA_ is not called.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                'Si Se Calcula El Trabajador         
                Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Alimony is deducted after both tax steps, and deductions are totalled right
                ' after it.
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '------TOTAL_EFECTIVO----VIENE DE LA BASE-----
                Me.c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The two-percent step follows the cash total, and runs in every operation mode as
                ' in the bonus run.
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                'NO CALCULADO
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch e As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Special period run: no earning or deduction step computes an amount. It only totals
    ''' earnings, exempt and taxable parts and deductions, and computes electronic pay from whatever
    ''' concepts the collections already hold. A worker not flagged for calculation is left
    ''' untouched.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The deduction total is computed without the earnings total being recomputed,
                ' because no step between them changes earnings.
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch e As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' For a flagged worker no calculation step runs, so the collections are left as they were
    ''' passed in; only the error handler has any effect.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch e As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the contingency run: the flag is read and nothing else is called, whatever its
    ''' value.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch e As Exception
            ' The prefix names the run type, which is the only way to tell which entry point
            ' raised the message.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & e.Message)
        End Try
    End Sub


End Class
