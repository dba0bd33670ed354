' Runs one employee's payroll calculation for each kind of period this class handles: ordinary,
' aguinaldo, savings fund, PTU, special, contingency and special 2. Each run calls the concept
' routines of the partial class in a fixed order over one shared concept collection. Each routine
' reads and writes entries of that collection by key, so every step sees the totals left by the
' steps before it: day counts first, then earnings, then the exempt and taxed splits, then tax and
' deductions, then provisions, and last the earnings, deductions and net totals. When a worker's
' CalcularNomina flag is off, the run either marks the worker through c_NO_CALCULADO_INCAPACITADO
' or leaves the collection untouched, depending on the period kind. Two helpers settle deduction
' amounts from captured values or balances and find the latest hire-date anniversary.
Imports Evrera.Helpers
Imports Espirit_INVERT

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Settles every deduction concept (TipoConcepto "D") in the collection. A captured deduction
    ''' takes its first nonzero capture field. A non-captured one goes through balance handling when
    ''' AplicaSaldos is set and the concept keeps a balance. Any other deduction keeps the Total an
    ''' earlier step gave it. The ordinary run calls this with AplicaSaldos True and Operacion "N",
    ''' just before tax.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Concepts that are not deductions are skipped entirely, so their Total, Exento and
            ' Gravado stay as earlier steps left them.
            For Each mCONCEPTO In mCONCEPTOS
                ' The type is trimmed and upper-cased before the test, so "d" or " D " is also
                ' treated as a deduction.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        ' Cap1, Cap2 and Cap3 are tried in that order and the first nonzero one
                        ' wins. With Cap1 = 0, Cap2 = 150 and Cap3 = 200, Total becomes 150. A
                        ' negative capture also counts as nonzero.
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' A captured deduction whose three capture fields are all zero ends
                            ' with Total 0, replacing whatever total it held before.
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' SI MANEJA SALDOS
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                ' Operacion is passed through unchanged to the balance routine,
                                ' which works on the concept and the balance collection.
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' DEDUCCIONES TIENEN QUE RESPETAR REGLAMENTO 85
                    ' ESNECIAL PARA CALCULOS ESPECIALES
                    mCONCEPTO.Exento = 0
                    ' Both the exempt and the taxed parts are zeroed for every deduction,
                    ' whichever branch above ran. Deductions therefore never add to the exempt or
                    ' taxed sums.
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' The exception is shown and not rethrown. Deductions after the failing one stay
            ' unsettled, and the caller carries on as if the call had succeeded.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before today. It
    ''' tries the anniversary in the current year first and falls back to the previous year. Only
    ''' the month and day of FechaIngreso are used, so the hire year has no effect.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim dA As Date
        Dim DiaN As String
        Dim MesI As Integer
        Dim DiaI As Integer

        MesI = FechaIngreso.Month
        DiaI = FechaIngreso.Day
        ' A 29 February hire date has no anniversary in a non-leap year, so 28 February is used
        ' for such years instead. For example, a hire on 29/2/2016 gives 28/2 in 2025 and 29/2 in
        ' 2024.
        If MesI = 2 And DiaI = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                DiaN = (DiaI - 1) & "/" & MesI & "/" & Date.Now.Year.ToString
            Else
                DiaN = DiaI & "/" & MesI & "/" & Date.Now.Year.ToString
            End If
        Else
            DiaN = DiaI & "/" & MesI & "/" & Date.Now.Year.ToString
        End If

        ' The date text is built day first, as "d/m/yyyy", and Convert.ToDateTime parses it with
        ' the current culture. The result is correct only under a day-first date format; under a
        ' month-first culture the day and month would be read the other way round.
        dA = Convert.ToDateTime(DiaN)
        ' DateDiff by day counts calendar-day boundaries from the candidate date to now. A
        ' positive count means this year's anniversary has already passed. For a hire on 15/3,
        ' today 1/6/2024 gives 15/3/2024. On 15/3/2024 itself the count is 0, so the previous
        ' year's date, 15/3/2023, is returned.
        If CInt(DateDiff(DateInterval.Day, dA, Date.Now)) > 0 Then
            Return dA
        Else
            If MesI = 2 And DiaI = 29 Then
                ' The leap-year test is repeated for the previous year. A hire on 29/2/2016 with
                ' today 10/1/2025 first gets 28/2/2025, which lies in the future, then falls back
                ' to 29/2/2024 because 2024 is a leap year.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    DiaN = (DiaI - 1) & "/" & MesI & "/" & (Date.Now.Year - 1)
                Else
                    DiaN = DiaI & "/" & MesI & "/" & (Date.Now.Year - 1)
                End If
            Else
                DiaN = DiaI & "/" & MesI & "/" & (Date.Now.Year - 1)
            End If
            dA = Convert.ToDateTime(DiaN)

            Return dA
        End If
    End Function


#Region "PERIODO ORDINARIO"
    ''' <summary>
    ''' Ordinary-period calculation. The order of the calls matters because each routine fills
    ''' concepts that later ones read: day counts first, then earnings, the exempt and taxed splits,
    ''' tax and deductions, provisions, and last the summary totals. Earnings and everything after
    ''' them run only in operation mode "A". The day counts and the final totals run in every mode.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try

            ' With CalcularNomina off, none of the steps below run; the worker only goes through
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                '1000 DIAS FALTAS INJUSTIFICADAS
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PERMISO DE PATERNIDAD
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '2000 DIAS INCAPACIDAD ENF. GENERAL
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '2000 DIAS INCAPACIDAD MATERNIDAD
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '2000 DIAS INCAPACIDAD RIESGO DE TRABAJO
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '1000 DIAS PERMISO SOLIDARIO
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '1000 DIAS PERMISO SIN SUELDO FONACOT
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '3000 DIAS RETARDOS
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '3000 DIAS SUSPENDIDOS
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '3000 DIAS AUSENTISMOS
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '4000 DIAS PERMISO ESPECIAL
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '5000 DIAS PERMISO CON SUELDO
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '5000 DIAS DE DESCANSO
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '5000 DIAS DE DESCANSO POR VACACIONES
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '5000 DIAS DE VACACIONES
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DIAS DE VACACIONES ANTICIPADAS (TICKETS)
                c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS VIGENTES
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DIAS DE NOMINA
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '6000 SEPTIMO DIA
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    ' The seventh-day counts are computed only for periods whose trimmed Categoria
                    ' is exactly "SEMANAL". The comparison is case-sensitive, so "Semanal" skips
                    ' them.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '7001 PERCEPCIONES SUELDO PER. NORMAL
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Earnings, tax, deductions and provisions run only when the first character
                    ' of Modo_Operacion is "A". In any other mode only the day counts above and
                    ' the totals at the end are computed.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '7002 PERCEPCIONES SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    'PASA A SUELDO 02/03/2011
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Each absence or leave kind gets its own earnings step after the salary and
                    ' seventh-day steps, reading the day counts filled earlier.
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '8000 COMISIONES
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '9000 CUARTOS EXTRAS
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '10000 DIAS PENDIENTES DE PAGO
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '11000 REMBOLSO INFONAVIT
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Overtime is the only earnings step here that receives the overtime
                    ' collection without the annual and balance collections.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    '16000 TURNOS DOBLES
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'PRIMA DOMINICAL
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '22000 VACACIONES
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' TOMAR EL FACTOR DE 1.47 DE CONCEPTO 18
                    'VACACIONES ANTICIPADAS
                    p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '22000 VACACIONES SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' Runs only for "SEMANAL" periods, matching the seventh-day day count
                        ' computed earlier.
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If


                    ' Vacation premium also receives the annual concepts, so its result can depend
                    ' on amounts accumulated outside this period.
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    '24000 PREMIO PRODUCTIVIDAD
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '26000 OTRAS PERCEPCIONES
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '37000 PREMIO PUNTUALIDAD
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '35000 PREMIO ASISTENCIA
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    'FONDO DE AHORRO SUBSIDIO
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'VALES DE DESPENSA
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'SUBSIDIO POR INCAPACIDAD
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'PREVISION SOCIAL
                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Runs after the social-welfare step and before the manual earnings, so those
                    ' manual concepts are not part of whatever this adjustment computes.
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' 31000 67000 PERCEPCIONES DE CONCEPTOS MANUALES
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '69000 PERCEPCIONES
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 70000 EXENTOS
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '71000 GRAVADOS
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Tax and deductions run only when total earnings are nonzero and there are
                    ' payroll days or vacation days. For example, PERC 500, DNOM 0 and DVAC 0
                    ' skips the whole block and goes straight to provisions. And/Or do not
                    ' short-circuit, so all three keys are looked up every time.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        ' Captured and balance-based deductions are settled before tax, and their
                        ' exempt and taxed parts are zeroed, so the tax steps below see only
                        ' earnings in the taxed sums.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' Table code "99" selects the tax method from the global
                        ' ISPTProyectaPeriodo parameter; any other code uses the period's own
                        ' table.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' 1 calculates on the period alone, 2 projects, and 3 projects with
                            ' the monthly subsidy. Any other value matches no case and computes no
                            ' regular tax at all.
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
                        'Indem 95
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The severance tax and the annual-adjustment tax come after the regular
                        ' tax, so they can build on the amount it produced.
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        'REGLAMENTO 86
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' No mover
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        ' 52000
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' 53000
                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The extraordinary union fee runs right after the vouchers deduction and
                        ' before the savings-fund deduction.
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' 54000      
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        '55 PENSION ALIMENTICIA
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '56000
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '56 INFONAVIT
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '58 CUOTA SINDICAL
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        '59 DESCUENTO COMEDOR
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'Seguro Vida
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '61 Anticipo Sueldo
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '65000 Otras deducciones (PRIMER AJUSTE)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '66000 Seguro Vivienda
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        'RESPONSABILIDADES
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'Duplicado de gafete
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'Reposicion de tarjeta de vales
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'Reposicion de tarjeta de nomina
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' PROVISIONES
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Provisions run whether or not the tax and deduction block ran, as long as
                    ' the mode is "A".
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The two-percent step is last within mode "A", after all provisions.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The totals are recomputed here, after every earnings and deduction step, so they
                ' include manual earnings and all deductions. Outside mode "A", these totals cover
                ' only what the day-count steps produced.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers not flagged for calculation get only this step.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception stops the remaining steps for this employee and leaves the concepts
            ' computed so far as they are. The message box waits for the user, then the exception
            ' is rethrown to the caller.
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculo : " & ex.Message)
            Throw
        End Try

    End Sub

#End Region
#Region "AGUINALDO"

    ''' <summary>
    ''' Aguinaldo calculation: bonus days and the bonus amount, the exempt and taxed split, tax
    ''' chosen by the bonus concept's rule, alimony, savings-box loan, an adjustment, then the
    ''' totals. Exceptions are shown and rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            'VERIFICAR EL PARAMETRO DE CALCULO POR INCAPACIDAD
            If mTRABAJADOR.CalcularNomina Then


                ' The bonus days are computed first because the bonus amount step reads them.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The earnings adjustment runs before the totals so it is included in the
                ' earnings, exempt and taxed figures below.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '69000 PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 70000 EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '71000 GRAVADOS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'ENERO 10 DEL 2014 si aguinaldo es REGLAMENTO 80

                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' Concept "30" with rule 80 picks the tax method from ISPTProyectaPeriodo.
                    ' Unlike the ordinary run, the period's Tabla_Ispt is not checked here. Values
                    ' other than 1, 2 and 3 compute no tax.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    ' Rule 86 uses its own tax step. Any rule other than 80 or 86 leaves the bonus
                    ' untaxed in this run.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The deduction adjustment runs after alimony and the savings-box loan, so both
                ' are in place when it runs.
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Earnings are recomputed so the totals reflect the adjustment and all deductions
                ' above.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the two-percent step runs after the net total, while the ordinary run
                ' places it before the totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers not flagged for calculation get only this step.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculoAguinaldo : " & ex.Message)
            ' The exception is rethrown after the message, so the caller sees the failure, as in
            ' the ordinary run.
            Throw
        End Try


    End Sub

#End Region
#Region "FONDO DE AHORRO"

    ''' <summary>
    ''' Savings-fund payout: the worker's and the employer's fund refunds, then the fund settlement,
    ''' then the exempt and taxed split and the totals. No tax or other deduction step runs. A
    ''' worker with CalcularNomina off is left untouched, without the marking the other runs apply.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro


        Try

            If mTRABAJADOR.CalcularNomina Then

                'DEVOLUCION PAGO FONDO AHORRO.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'FONDO DE AHORRO EMPRESA
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'LIQUIDACION FONDO DE AHORRO
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Earnings are summed before the exempt and taxed steps, which need that total,
                ' and summed again afterwards for the final figures.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 70000 EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '71000 GRAVADOS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Only deductions already present in the collection are summed, since this run
                ' computes none of its own.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Exceptions are shown but not rethrown, so the caller goes on to the next step as if
            ' the run had succeeded.
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try


    End Sub

#End Region
#Region "PTU"

    ''' <summary>
    ''' PTU payout: PTU days, the PTU payment, earnings and exempt totals, the rule-86 tax variant
    ''' for PTU, alimony, then the deduction and net totals and the two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


        Try

            If mTRABAJADOR.CalcularNomina Then
                'DIAS PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '28000 PROPARTICIPACION DE UTILIDADES
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Earnings are summed once, before the exempt step and the tax. The earnings total
                ' used for the net is this one. This run does not call the taxed-earnings step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 70000 EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'REGLAMENTO 86
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '55 PENSION ALIMENTICIA
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The net total is computed after the PTU tax and alimony, so both are included in
                ' it.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers not flagged for calculation get only this step.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Exceptions are shown but not rethrown, so the caller goes on to the next step as if
            ' the run had succeeded.
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculoPTU : " & ex.Message)
        End Try


    End Sub

#End Region
#Region "PERIODO ESPECIAL"

    ''' <summary>
    ''' Special-period calculation for other earnings only: concept "29", its exempt and taxed
    ''' split, tax chosen by that concept's rule, alimony, then the totals. A worker with
    ''' CalcularNomina off is left untouched.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial


        Try

            If mTRABAJADOR.CalcularNomina Then
                '26000 OTRAS PERCEPCIONES
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 70000 EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '71000 GRAVADOS
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax method follows concept "29"'s rule. Rule 80 uses the same table or
                ' parameter choice as the ordinary run. Rule 86 uses its own step. Any other rule
                ' computes no tax.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' As in the ordinary run, an ISPTProyectaPeriodo value other than
                                ' 1, 2 or 3 computes no tax.
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                '55 PENSION ALIMENTICIA
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Earnings are not summed again at the end; the total from before the tax step is
                ' used for the net.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Exceptions are shown but not rethrown, so the caller goes on to the next step as if
            ' the run had succeeded.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try


    End Sub

#End Region
#Region "PERIODO CONTINGENCIA"
    ''' <summary>
    ''' Implements the contingency entry point of I_FORMULARIO. The flagged branch is empty, so the
    ''' collections passed in come back unchanged for every worker.
    ''' </summary>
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

#End Region
#Region "CALCULO ESPECIAL 2"

    ''' <summary>
    ''' Implements the special-2 entry point of I_FORMULARIO. The flagged branch is empty, so the
    ''' collections passed in come back unchanged for every worker.
    ''' </summary>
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

#End Region

End Class
