' Runs one worker's calculation for each kind of run: regular payroll, year-end bonus, savings
' fund, profit sharing, special period and two more kinds. Each public entry point checks
' mTRABAJADOR.CALCULARNOMINA and then calls a fixed, ordered list of concept routines. Every
' routine receives the same mCONCEPTOS instance, so the call order decides which results each
' later step can see. Totals routines run after the routines that feed them, some of them twice in
' one sequence. Only the regular payroll run rethrows errors; the other runs show the error and
' return normally.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

#Region "PROCEDIMIENTOS PRIVADOS"
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that lies strictly before today. It
    ''' builds a "day/month/year" string for the current year and parses it, and it falls back to
    ''' the previous year when that date is today or still ahead. Example: hired 15/03/2010; on
    ''' 2024-06-01 it returns 2024-03-15, but on 2024-03-10 or on 2024-03-15 it returns 2023-03-15.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mAniversario As String
        Dim FechaAniver As Date
        Dim mMesIngreso As Integer = FechaIngreso.Month
        Dim mDiaIngreso As Integer = FechaIngreso.Day()
        ' A 29 February hire date is moved to the 28th in a non-leap year, because that date
        ' cannot be built. Example: hired 29/02/2000 and today in 2023 gives 28/2/2023.
        If mMesIngreso = 2 And mDiaIngreso = 29 Then
            If (Not Date.IsLeapYear(Date.Now.Year)) Then
                mAniversario = CStr(mDiaIngreso - 1) & "/" & CStr(mMesIngreso) & "/" & Date.Now.Year.ToString
            Else
                mAniversario = CStr(mDiaIngreso) & "/" & CStr(mMesIngreso) & "/" & Date.Now.Year.ToString
            End If
        Else
            mAniversario = CStr(mDiaIngreso) & "/" & CStr(mMesIngreso) & "/" & Date.Now.Year.ToString
        End If
        ' Convert.ToDateTime parses with the current culture, so this code needs a day-first date
        ' format. Under a month-first culture, a day above 12 does not parse, and other values are
        ' read with day and month swapped.
        FechaAniver = Convert.ToDateTime(mAniversario)
        ' A positive day difference means this year's anniversary has already passed. Zero,
        ' meaning today, or a negative difference sends the calculation to last year's date.
        If CType(DateDiff(DateInterval.Day, FechaAniver, Date.Now), Integer) > 0 Then
            fnUltimoAniversario = FechaAniver
        Else
            If mMesIngreso = 2 And mDiaIngreso = 29 Then
                ' The leap-year check is made again for the previous year, because the fallback
                ' date uses that year and not the current one.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    mAniversario = CStr(mDiaIngreso - 1) & "/" & CStr(mMesIngreso) & "/" & CStr(Date.Now.Year - 1)
                Else
                    mAniversario = CStr(mDiaIngreso) & "/" & CStr(mMesIngreso) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mAniversario = CStr(mDiaIngreso) & "/" & CStr(mMesIngreso) & "/" & CStr(Date.Now.Year - 1)
            End If
            FechaAniver = Convert.ToDateTime(mAniversario)
            fnUltimoAniversario = FechaAniver
        End If
    End Function
#End Region

#Region "NOMINA"
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception is shown in a message box and then rethrown. The steps after the
        ' failing one do not run, and the caller receives the exception.
        Try
            ' When the flag is false, none of the concept routines run. Only
            ' c_NO_CALCULADO_INCAPACITADO is called, in the Else branch.
            If mTRABAJADOR.CALCULARNOMINA Then
                ' The day-count routines run first, ahead of every perception and deduction
                ' routine. Routines later in the list receive the same mCONCEPTOS, so moving one
                ' of these calls changes what is present when the others run.
                c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' d_79_HorasNoLaboradas runs here with the same arguments as the later call among
                ' the deductions, so it runs twice in one payroll calculation.
                d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'PERCEPCIONES
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' From here on, most routines receive only the worker, the period and the
                ' concepts, plus mHORAsEXTRAS or mANUALES where listed. mSALDOS does not reach
                ' them.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                ' These four routines take the full argument set, including mSALDOS and
                ' mHORAsEXTRAS, unlike the routines just before them.
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PRIMERAS PERCEPCIONES Y EXENTOS
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' The totals run in this order: c_PERC, then c_EXEN, then c_PGR1. They follow
                ' every perception routine and the "N" pass of fnAplicaPercepciones, so the tax
                ' branch below sees totals built from all of them.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DEDUCCIONES
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' The period's tax table code is trimmed before matching, so " 99 " selects the
                ' "99" branch. Any other code, the empty string included, goes to
                ' d_51_ISPT_SegunTabla.
                Select Case mPERIODO.Tabla_Ispt.Trim
                    Case "99"
                        ' Under table "99", the global gPARAMS02.ISPTProyectaPeriodo chooses among
                        ' three tax routines. A value other than 1, 2 or 3 matches no Case, so no
                        ' tax routine runs for this worker.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : d_51_ISPT_SA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            ' Only this variant receives the "N" argument, the same flag passed to
                            ' fnAplicaPercepciones and fnAplicaSaldoSyDeducciones above.
                            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Case Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End Select
                ' These two adjustments and the credit adjustment run after whichever tax routine
                ' the Select chose. d_51C is also the only one of the three that receives mSALDOS.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The routines from here down that take mSALDOS are d_51C, d_52, d_54, d_56, d_62,
                ' d_65A and d_67. The others receive only worker, period and concepts, apart from
                ' d_66, which also takes mANUALES.
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This is the second call of d_79_HorasNoLaboradas, placed after every other
                ' deduction routine and before the provisions.
                d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'PROVISIONES
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The provision routines follow all deductions and take only worker, period and
                ' concepts.
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'SEGUNDAS PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals are computed again after the provisions: c_PERC on the line above,
                ' then deductions, then c_CHEQ_NOMINA_ELECTRONICA2 and c_DOS_POR_CIENTO_SN, which
                ' run last.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_MELRIVAN.ProcesarCalculo : " & ex.Message)
            ' A bare Throw rethrows the same exception object with its original stack trace.
            Throw
        End Try
    End Sub
#End Region


#Region "AGUINALDO"
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Unlike the regular payroll run, this Catch shows the message and does not rethrow. The
        ' caller returns normally, and any steps after the failing one are skipped silently.
        Try
            If mTRABAJADOR.CALCULARNOMINA Then
                ' The bonus day count runs before p_30_AGUINALDO_, which also takes mANUALES. The
                ' p_890Z adjustment then runs before the first pass of the totals. mSALDOS and
                ' mHORAsEXTRAS are never passed on in this sequence.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' No d_51 tax routine runs in this sequence. Only the d_51x adjustment, d_55 and
                ' the d_590Z adjustment run before the totals are computed a second time.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs again here, after the deduction routines, followed by
                ' the deductions total, c_CHEQ_NOMINA_ELECTRONICA2 and c_DOS_POR_CIENTO_SN.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_MELRIVAN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "FONDO AHORRO"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Errors are shown and swallowed, as in the bonus run.
        Try
            ' There is no Else branch. When the flag is false nothing is called, not even
            ' c_NO_CALCULADO_INCAPACITADO, which the payroll, bonus and profit-sharing runs call
            ' in that case.
            If mTRABAJADOR.CALCULARNOMINA Then
                ' The three savings-fund routines receive the full argument set. No tax, deduction
                ' or c_DOS_POR_CIENTO_SN routine follows them, only the totals.
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ is called a second time, right after
                ' c_PGR1_PERCEPCION_GRAVADA_, and before the deductions total and
                ' c_CHEQ_NOMINA_ELECTRONICA2.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "REPARTO UTILIDADES"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        ' Errors are shown and swallowed, so the caller cannot tell a failed profit-sharing
        ' calculation from a completed one.
        Try
            If mTRABAJADOR.CALCULARNOMINA Then
                ' The profit-sharing day count runs first, then the payment, then the exempt
                ' total. Tax then comes from d_51_ISPT_, which does not depend on Tabla_Ispt or
                ' gPARAMS02, and from its own d_51x variant. No c_PGR1 step runs in this sequence.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' In this run c_PERC_PERCEPCIONES_ runs only once, after the tax routines,
                ' together with the deductions total, c_CHEQ_NOMINA_ELECTRONICA2 and
                ' c_DOS_POR_CIENTO_SN.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "PERIODO ESPECIAL"
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        ' Errors are shown and swallowed here too.
        Try
            ' No concept routine runs. Only the totals are computed, from whatever mCONCEPTOS
            ' already holds when the method is called. When the flag is false, nothing is called.
            If mTRABAJADOR.CALCULARNOMINA Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals run in this order: perceptions, exempt, taxable, then deductions, and
                ' c_CHEQ_NOMINA_ELECTRONICA2 last. c_DOS_POR_CIENTO_SN is not called in this run.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "CALCULO_CONTINGENCIA"
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' Neither branch calls any routine, so only reading CALCULARNOMINA can reach the
            ' Catch.
            If mTRABAJADOR.CALCULARNOMINA Then
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "CALCULO_ESPECIAL2"
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' As in ProcesarCalculoContingencia, both branches are empty, and only the flag read
            ' can raise an error here.
            If mTRABAJADOR.CALCULARNOMINA Then
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
