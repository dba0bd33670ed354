' Runs the payroll calculation for one worker and one period through the I_FORMULARIO entry
' points, one for each kind of run: regular payroll, year-end bonus, savings fund, profit sharing
' and special periods. Each entry point first checks the worker's CalcularNomina flag. It then
' calls a fixed sequence of concept routines that all share the same worker, period and concept
' collection; the balances, overtime and annual collections go only to the routines that take
' them. In the shown order, every sum routine comes after the concept routines above it, and the
' pay-record routine comes after the sums. Errors appear in a message box, and the regular, bonus,
' savings and profit-sharing runs then rethrow them while the special-period run does not.
' fnUltimoAniversario is a standalone helper that returns the most recent anniversary of a date.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_ELLAVO : Implements I_FORMULARIO

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has already passed, otherwise last
    ''' year's, so the result is never later than today. Only the day and month of FechaIngreso are
    ''' used and its year is ignored. Example: a start date of 15/03/2010 checked on 01/06/2024
    ''' gives 15/03/2024, and checked on 10/03/2024 it gives 15/03/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mResultado As Date
        Dim mfechaAniversario As Date
        Dim mFecha As String
        Dim mMes, mDia As Integer
        mMes = FechaIngreso.Month
        mDia = FechaIngreso.Day
        ' A 29 February start date has no anniversary in a common year, so it falls back to 28
        ' February. A start date of 29/02/2000 checked in 2023 builds 28/2/2023, and checked in
        ' 2024 it builds 29/2/2024.
        If mMes = 2 And mDia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                mFecha = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & Date.Now.Year.ToString()
            Else
                mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & Date.Now.Year.ToString()
            End If
        Else
            ' Day and month are written without leading zeros, which the single-letter d/M pattern
            ' below accepts; 5 July becomes 5/7 followed by the year.
            mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & Date.Now.Year.ToString()
        End If

        ' The string is parsed with the exact day/month/year pattern and the invariant culture, so
        ' the machine culture does not change how it is read.
        mfechaAniversario = Date.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts whole days from the candidate date to now, and only a strictly positive
        ' count means the anniversary has passed. On the anniversary day itself the count is zero,
        ' so the previous year's date is returned instead.
        If CInt(DateDiff(DateInterval.Day, mfechaAniversario, Date.Now)) > 0 Then
            mResultado = mfechaAniversario
        Else
            If mMes = 2 And mDia = 29 Then
                ' The leap test is repeated for the previous year because the fallback date falls
                ' in that year. For a start date of 29/02/2000 checked on 10/01/2025, 2024 is a
                ' leap year, so the result is 29/02/2024 even though 2025 is not.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    mFecha = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & CStr(Date.Now.Year - 1)
            End If
            mResultado = Date.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return mResultado
    End Function

    ''' <summary>
    ''' Regular payroll run for one worker and period. All routines write into the same concept
    ''' collection in a fixed order: day counts, each earning concept, the earnings, exempt and
    ''' taxed sums, the balance and deduction step, income tax, the remaining deductions, the
    ''' employer provisions, and finally the totals, pay record and two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' An exception in any step stops the remaining steps for this worker. The catch shows a
        ' message box and passes the exception on to the caller.
        Try


            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then

                ' 01 dias

                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The day-count routines take only the worker, period and concepts. They all run
                ' before any earning concept, and the worked-days and payroll-days counts come
                ' last in this group.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Categoria is trimmed before the comparison, so a value padded with spaces still
                ' counts as weekly. Any other category skips both the seventh-day count here and
                ' the seventh-day payment below.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' aplicar el salario devengado
                End If
                ' ------------------------------------01 PERCEPCIONES----------------------------------------------------------

                ' 01 ------------------------------------Sueldo------------------------------------------------
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 02 ------------------------------------PAGADO_ 7o_DIA  ------------------------------------------------
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    ' This uses the same weekly test as the seventh-day count above, so the
                    ' seventh-day payment and its day count are either both called or both
                    ' skipped.
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                End If

                ' CONCEPTO 02A FALTA INJUST
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)

                ' CONCEPTO 02B IncapEG
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                ' CONCEPTO 02C DIAS IncapM
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)

                ' CONCEPTO 02D DIAS IncapMRT
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)

                ' CONCEPTO 02E DIAS PermisoSolidario
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)


                ' CONCEPTO 02F DIAS PERMISO SIN SUELDO
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                ' CONCEPTO 02G DIAS Retardos
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                ' CONCEPTO 02H DIAS Suspendidos
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                ' CONCEPTO 02I DIAS Permiso c/Sueldo
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                ' CONCEPTO 02P DIAS Permiso Paternidad
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)

                ' 03 ------------------------------------COMISIONES  ------------------------------------------------
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                   mSALDOS, mHORAsEXTRAS)
                ' 04 CUARTOS EXTRAS 
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS)
                ' 05 ------------------------------------DIAS PENDIENTES----------------------------------------------------------
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS)
                ' 06 DESTAJOS
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS)
                '07 NIVELACION DE PUESTO
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS)
                ' 08 DESC. DESPENSA
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                      mSALDOS, mHORAsEXTRAS)
                'hrs ext
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                ' The overtime step above receives only the overtime collection besides the
                ' worker, period and concepts, while the double-hours concept receives every
                ' collection.
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                      mSALDOS, mHORAsEXTRAS)

                'Ant Sueldo
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Gratificaciones 
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'RETROACTIVO
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'TURNOS DOBLES
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Compensacion
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   ' es una percepcion anual

                'Eventos
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 18 ------------------------------------DESCANSO TRABAJADO----------------------------------------------------------
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20 ------------------------------------VACACIONES----------------------------------------------------------
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 21 ------------------------------------PRIMA VACACIONAL Q / dias vacaciones---------------------------------------

                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) ' este concepto es discontinuo //

                ' 21A ------------------------------------PRIMA VACACIONAL P Ejercicios Ant_---------------------------------------

                p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' este concepto es discontinuo
                ' 22 ------------------------------------PREMIO PRODUCTIVIDAD----------------------------------------------------------
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 23 ------------------------------------COMPENSACION F----------------------------------------------------------
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 24 ------------------------------------FONDO_FIJO----------------------------------------------------------
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 25 ------------------------------------INCENTIVO----------------------------------------------------------
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 27 ------------------------------------AYUDA ALQUILER----------------------------------------------------------
                'ayuda renta
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   ' 29 a 27 a solicitud-------
                'ayuda renta B
                p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   ' 29 a 27 a solicitud-------
                ' 29 ------------------------------------OTRAS PERCEPCIONES----------------------------------------------------------
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 30 ------------------------------------AGUINALDO----------------------------------------------------------
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' 31 ------------------------------------REPARTO IND. UTIL----------------------------------------------------------
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS)

                '41 PREMIO ASISTENCIA
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS)

                ' codigo de fondo de ahorro
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N") ' soloEmpresa 

                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                      mSALDOS, mHORAsEXTRAS) ' pago y descuento pago

                p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                       mSALDOS, mHORAsEXTRAS) ' pago y descuento pago
                ' de persepciones
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '26 a 46 a solicitud-------
                ' 50 ------------------------------------AJUSTE NETO A PAGAR----------------------------------------------------------

                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' This is the last earning concept in the sequence; every routine after it sums,
                ' taxes, deducts or provisions.
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                        mSALDOS, mHORAsEXTRAS)
                ' 100 ------------------------------------SUMAS PERCP., EXENTS., F.G., G. PGR1----------------------------------------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' In this run the exempt and taxed sums are computed only here, after the first
                ' earnings sum and before the balance step and the income-tax choice below.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'saldos

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' ----------------------------------------------------------------------------------------------------------
                ' ----------------------------------------------------------------------------------------------------------
                '51 51x y  51A ISPT 

                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' Period tax table 99 picks the income-tax variant from the global
                    ' gPARAMS02.ISPTProyectaPeriodo setting: 1 is estimated, 2 is projected from
                    ' days worked, and 3 is projected without subsidy. Any other value matches no
                    ' Case, so no concept 51 routine runs for that period.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            '51 ISPT estimado
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            '51 ISPT (sesgada de los dias trabajados)
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            '51 ISPT ProyectadoSinsubsidio
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                Else
                    ' Any tax table other than 99 uses the table-based routine, whatever the
                    ' global setting holds.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '51x ISPT REGLAMENTO DE 1986 

                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' ajuste de Crédito al salario

                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                '51D ULTIMO BIMESTRE AJUSTE ANUAL MENSUALIZADO
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The annual adjustment and the employment-subsidy complement run after whichever
                ' tax routine was chosen above, and both receive the balances collection.
                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '52 IMSS
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 53 ------------------------------------VALES DESPENSA----------------------------------------------------------
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '54 fondo ahorro
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                '55 PENSION ALIMENTICIA
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '56 INFONAVIT pago
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 58 ------------------------------------CUOTA SINDICAL----------------------------------------------------------
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 61 ------------------------------------Pr. SUELDO U ANTICIPO----------------------------------------------------------
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'OTRAS DEDUCCIONES
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                'NACIONAL BAJA RETROACTIVO
                d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'descuento de llamadas
                d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                'NOTAS de consumo
                d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' hrs no laboradas..  se considera una deduccion...
                d_77_HrsNoLaboradas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                '99 ------------------------------------SOBREGIR ---- to avoid negative netpay
                d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' 900 ------------------------------------CÁLCULOS CEFERENTES A DATOS EMPRESA Y TRABAJADOR NO APLICAN A NOMINAS

                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This provision routine and the ones around it run after every deduction,
                ' including the overdraft step, and before the final sums.
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The sports concept runs after the provisions and before the final sums.
                c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earnings are summed a second time here, after the provisions and the sports
                ' concept, while the first sum came before the tax step. The deductions total
                ' follows, then the pay-record routine; only this run uses the variant with the 2
                ' suffix, and the other runs call the one without it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The two-percent routine is the last step of the regular run and comes after the
                ' pay record.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else ' como el trabajador no esta activo tiene que existir el 998 que no tenga percepcioens ni deducciones
                ' For such a worker none of the concept routines above runs, and this is the only
                ' call made.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ELLAVO.ProcesarCalculo : " & ex.Message)
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. It computes only concept 30, its sums and the tax that depends on it,
    ''' then pension, totals, pay record and the two-percent step. Unlike the regular run it has no
    ''' day counts and no balance and deduction step, and it ignores the period's tax table.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then

                ' ------------------------------------30 AGUINALDO----------------------------------------------------------
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' ----------------------------------------------------------------------------------------------------------
                ' ---------------------------------------------------------------------------------------------------------- 
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '51 ISPT
                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' Here the Reglamento of concept 30 selects the tax method. A value of 80 uses
                    ' the same three-way global choice as the regular run, 86 uses the 1986
                    ' regulation routine below, and any other value calls neither, leaving only
                    ' the annual adjustment.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            '51 ISPT estimado
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            '51 ISPT (sesgada de los dias trabajados)
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            '51 ISPT ProyectadoSinsubsidio
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                End If


                '51x ISPT REGLAMENTO DE 1986 
                If mCONCEPTOS("30").Reglamento = 86 Then
                    ' This runs only when Reglamento is 86, so at most one of the two tax paths
                    ' executes for the bonus.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' This runs whatever value Reglamento holds, including when neither tax path above
                ' ran.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'si aplica


                ' 55 ------------------------------------PENSION ALIMENTICIA C----------------------------------------------------------
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' ----------------------------------FIN NOMINA------------------------------------------------------

                ' ----------------------------------SUMATORIAS------------------------------------------------------
                ' 100 ------------------------------------SUMAS PERCP., EXENTS., F.G., G. PGR1----------------------------------------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The bonus, savings, profit-sharing and special-period runs all use the
                ' pay-record routine without the 2 suffix.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' ----------------------------------------------------------------------------------------------------------
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else ' como el trabajador no esta activo tiene que existir el 998 que no tenga percepcioens ni deducciones
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ELLAVO.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund settlement run: interest, return of the worker's and the employer's
    ''' contributions, and the combined settlement concept, followed by sums and the pay record.
    ''' There is no Else branch, so a worker with CalcularNomina false gets no routine at all, not
    ''' even the not-calculated one.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then

                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '  SUMAS PERCP., EXENTS., F.G., 
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The exempt and taxed sums follow the earnings sum, but no tax routine runs in
                ' this method.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '  SUMATORIAS     
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earnings were summed again just before this deductions total, and this method
                ' calls nothing in between that could change them.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ELLAVO.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing run: the PTU payment and its compensation, the exempt sum, and the
    ''' PTU-specific 1986-regulation tax routine, followed by totals, pay record and the two-percent
    ''' step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then


                '  PTU
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Only the exempt sum runs before the tax routine here. No taxed sum is called in
                ' this run, and the earnings sum comes only after tax.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '51x ISPT REGLAMENTO DE 1986 
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '----------------------------------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------------------------------
                '  SUMATORIAS     ----------------------------------------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' ----------------------------------------------------------------------------------------------------------
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else ' como el trabajador no esta activo tiene que existir el 998 que no tenga percepcioens ni deducciones
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ELLAVO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run: it calls only the sums and the pay record and no concept routine of its
    ''' own, so it works on whatever the concept collection already holds. Like the savings run, it
    ''' has no branch for a worker with CalcularNomina false.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then


                '  SUMAS PERCP., EXENTS., F.G., 
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '  SUMATORIAS     
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' Unlike the regular, bonus, savings and profit-sharing runs, this catch does not
            ' rethrow, so after the message box the caller carries on as if the worker had been
            ' processed.
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try


            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            ' cuando el trabajador no ha sido baja entonces se calcula normalmente
            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
