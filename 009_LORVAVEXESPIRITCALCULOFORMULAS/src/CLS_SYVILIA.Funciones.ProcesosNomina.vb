' Runs the per-worker payroll calculation behind each entry point of the I_FORMULARIO interface:
' regular payroll, aguinaldo, savings fund, PTU and special periods. Each entry point calls
' concept routines in a fixed order, passing the same worker, period, concept, balance, overtime
' and annual objects to every routine. In regular payroll the order is: day counts, then earnings,
' then earnings, exempt and taxable totals, then ISR, then deductions and provisions, and finally
' the closing totals. Several blocks run only when the first character of gPARAMS02.Modo_Operacion
' is "A". A private helper finds the most recent anniversary of a hire date.
Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns the hire date's anniversary in the current year if that day is today or already
    ''' past, otherwise the anniversary in the previous year. For example, hired 15/08/2010 and
    ''' today 01/03/2024: 15/08/2024 is still ahead, so the result is 15/08/2023. Only the hire day
    ''' and month are used. The date is built as a day/month/year string and parsed with
    ''' Convert.ToDateTime, so it depends on the current culture reading that order. The result
    ''' always has a midnight time.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaCalculado As Date
        Dim FechaAniversarioAño As Date
        Dim sCadena As String

        '/
        Dim dia As Integer = FechaIngreso.Day
        ' The hire year plays no part from here on; only this day and month are carried into the
        ' built dates.
        Dim mes As Integer = FechaIngreso.Month
        '/
        'Cuando el Dia de su INGRESO es 29 de FEBRERO
        If mes = 2 And dia = 29 Then
            ' A 29 February hire date has no anniversary in a non-leap year, so 28 February of the
            ' current year is used instead.
            If Date.IsLeapYear(Date.Now.Year) = False Then
                sCadena = CStr(dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
                ' The jump skips the general assignment below, which would otherwise overwrite the
                ' 28 February string with the invalid 29/2.
                GoTo Xxx1
            End If
        End If
        ' Reached for every hire date except 29 February in a non-leap current year.
        sCadena = dia & "/" & mes & "/" & Date.Now.Year.ToString
Xxx1:
        '--Convertir a una Fecha
        FechaAniversarioAño = Convert.ToDateTime(sCadena)

        Dim total As Integer

        ' -- El Aniversario cae antes O es el Dia de hoy
        total = DateDiff(DateInterval.Day, FechaAniversarioAño, Date.Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        ' DateDiff counts days from the anniversary to today. Zero or more means the anniversary
        ' is today or has passed. The week arguments have no effect on a day count.
        If total >= 0 Then
            FechaCalculado = FechaAniversarioAño
        Else
            ' -- El Aniversario es despues de la fecha
            'Cuando el Dia de su INGRESO es 29 de FEBRERO
            If mes = 2 And dia = 29 Then
                ' The leap check is repeated for the previous year, because it can differ from the
                ' current one. For example, hired 29/02/2016 and today 10/01/2025: 28/02/2025 is
                ' ahead, and 2024 is leap, so the result is 29/02/2024.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    sCadena = CStr(dia - 1) & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                    GoTo Xxx2
                End If
            End If
            ' Fallback to the previous year's anniversary for every other hire date.
            sCadena = dia & "/" & mes & "/" & CStr(Date.Now.Year - 1)
Xxx2:
            '--Convertir a una Fecha
            FechaCalculado = Convert.ToDateTime(sCadena)
        End If
        Return FechaCalculado
    End Function

    ''' <summary>
    ''' Regular payroll for one worker. The day-count concepts (vacation, paternity leave, days
    ''' worked, absences, rest days, incapacity) run before any earnings. Base salary is always
    ''' calculated. The remaining earnings, deductions, provisions, rounding and the two-percent
    ''' step depend on the operating mode.
    ''' </summary>
    Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        '/
        '/ Calculando Nomina
        Try
            ' Workers flagged not to be calculated skip every concept and get only
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
                '///////////////////////////////////////////////////
                '//    SI ESTA DADO de BAJA   //
                '///////////////////////////////////////////////////
                'Si esta dado de Baja el Parametro Especial ya no inservible para los Dias de Vacaciones,
                'se deben recomponer los dias de VACACIONES anteriores

                c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The day-count steps differ in their arguments: some receive only the worker,
                ' period and concepts, others also the annual, balance and overtime collections.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'percepciones
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Only when the first character of Modo_Operacion is "A" are these extra earnings
                ' calculated. In any other mode, sueldo (p_01) is the only earnings concept.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                End If

                'isr
                'Total Exento
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The earnings, exempt and taxable totals are computed here, after every earnings
                ' step and before ISR. Any earnings concept added to the list above must stay
                ' above these calls to count toward them.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The balances-and-deductions routine that follows is called with True and "N",
                ' then ISR runs.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'deducciones
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                'ISPT
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' A period whose ISPT table code is "99" after trimming uses d_51_ISPT_, which
                    ' also receives the annual collection. Any other code uses
                    ' d_51_ISPT_SegunTabla.
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The article 86 and article 79 regulation steps run after ISR, whichever ISR
                ' routine was chosen above.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'AJUSTE AL CREDITO
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                '/
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' In mode "A" only: IMSS, the INFONAVIT steps and the other deductions,
                    ' followed by the employer provisions. In other modes none of these run, and
                    ' the totals below cover only what was calculated earlier.
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '/
                    '/  Provisiones
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Provision steps run after every deduction step in this block.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                '///////////////////////////////////////////////////
                '//    TOTALES    //
                '///////////////////////////////////////////////////
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The earnings total is recomputed here, after all deduction steps, and then the
                ' deductions, electronic payroll and cash totals are computed in that order.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Rounding and the two-percent step run after the final totals, and only in
                    ' mode "A".
                    d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '/
                '/
            Else
                ' Also reached whenever CalcularNomina is False, not only for incapacity.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Any exception shows a message box and skips every remaining step for this worker,
            ' totals included. It is then rethrown, so the caller can tell the calculation
            ' stopped early. The box blocks until it is dismissed.
            MessageBox.Show("CLS_SYVILIA.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
        '/
        '/
    End Sub

    ''' <summary>
    ''' Aguinaldo period: the only earnings concept is p_30. Its totals feed the article 86 step and
    ''' the annual ISPT adjustment d_51D, and alimony runs after them. Unlike regular payroll, no
    ''' step depends on the operating mode, so the two-percent step always runs here.
    ''' </summary>
    Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        '/
        '/ Calculando Aguinaldo
        Try
            ' Workers not flagged for calculation get only c_NO_CALCULADO_INCAPACITADO, as in
            ' regular payroll.
            If mTRABAJADOR.CalcularNomina = True Then
                '///////////////////////////////////////////////////
                '//    PERCEPCIONES   //
                '///////////////////////////////////////////////////
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '///////////////////////////////////////////////////
                '//    ISR por AGUINALDO   //
                '///////////////////////////////////////////////////
                'aguinaldo ya es total para ser gravado
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '///////////////////////////////////////////////////
                '//    TOTALES    //
                '///////////////////////////////////////////////////
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Like regular payroll, the error is shown and then rethrown to the caller, so the
            ' remaining steps for this worker are skipped.
            MessageBox.Show("CLS_SYVILIA.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
        '/
        '/
        '/
    End Sub

    ''' <summary>
    ''' Savings-fund period: interest, then the worker's and the company's fund returns, then
    ''' earnings, exempt and taxable totals, then the closing totals. There is no Else branch, so a
    ''' worker not flagged for calculation gets no step at all.
    ''' </summary>
    Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        '/
        '/ Calculando FondoAhorro
        Try
            ' The earnings total is computed once before the exempt and taxable steps and once
            ' more among the closing totals.
            If mTRABAJADOR.CalcularNomina = True Then
                '///////////////////////////////////////////////////
                '//    PERCEPCIONES   //
                '///////////////////////////////////////////////////

                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '///////////////////////////////////////////////////
                '//    ISR por FONDO AHORRO   //
                '///////////////////////////////////////////////////
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '///////////////////////////////////////////////////
                '//    TOTALES    //
                '///////////////////////////////////////////////////
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller continues as if this worker had
            ' been calculated.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
        '/
        '/
        '/
    End Sub

    ''' <summary>
    ''' PTU period: the PTU payment, then ISR through d_51_ISPT_ whatever the period's ISPT table
    ''' code. The PTU variant of the article 86 step follows, then alimony and totals. No c_PGR1
    ''' taxable-total step runs here, and the earnings total is computed only once, before ISR.
    ''' </summary>
    Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        '/
        '/ Calculando PTU
        Try
            ' Workers not flagged for calculation get only c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '///////////////////////////////////////////////////
                '//    ISR por PTU   //
                '///////////////////////////////////////////////////
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '///////////////////////////////////////////////////
                '//    TOTALES    //
                '///////////////////////////////////////////////////
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The deductions total is computed just before this, and the two-percent step runs
                ' last, with no operating-mode check.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown and not rethrown, so the caller does not learn that this worker's
            ' PTU stopped early.
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
        '/
        '/
        '/
    End Sub

    ''' <summary>
    ''' Special period: no concept is calculated here. Only the earnings, exempt, taxable,
    ''' deductions and electronic payroll totals are recomputed from what the concept collection
    ''' already holds. The cash total is not computed.
    ''' </summary>
    Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        '/
        '/ Calculando Periodo Especial
        Try
            ' There is no Else branch, so a worker not flagged for calculation gets no step.
            If mTRABAJADOR.CalcularNomina = True Then
                '///////////////////////////////////////////////////
                '//    TOTALES    //
                '///////////////////////////////////////////////////
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the other special periods, the error is shown and not rethrown.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
        '/
        '/
        '/
    End Sub

    Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        '/
        '/ Calculando Periodo Especial de Contingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
        '/
        '/
        '/
    End Sub

    Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        '/
        '/ Calculando Periodo Especial A
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
        '/
        '/
        '/
    End Sub


End Class
