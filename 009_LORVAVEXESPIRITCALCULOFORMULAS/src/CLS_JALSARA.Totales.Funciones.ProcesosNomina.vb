' Runs the payroll calculation for one worker: each ProcesarCalculo entry point, picked by the
' kind of run, calls a fixed list of concept formulas in order on one shared
' CLS_COLLECTION_CONCEPTOS. Because every step gets the same collection, the totals one step
' leaves are what the next step finds, so the order of calls matters. When a worker's
' CalcularNomina is false, the list is skipped; the regular, aguinaldo and PTU runs then call
' c_NO_CALCULADO_INCAPACITADO instead. The helper routines here choose captured amounts over
' computed ones, reset the exempt and taxed parts of deductions, add taxable amounts to the PGR
' accumulators and find the last hire anniversary. Errors go to a message box, and the entry
' points that have steps then rethrow them.
Imports System.Math
Imports VB = Microsoft.VisualBasic

Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

#Region "CONCEPTOS MANUALES"
    ''' <summary>
    ''' Works out concepts 01A, 61 and 50 from one another in that order, writing directly into the
    ''' shared collection. The function never assigns a return value, so it returns Nothing; its
    ''' result is the changed concept totals.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vPERIODO = mPERIODO
            Dim vCONCEPTOS = mCONCEPTOS

            Dim vDiasMensuales As Integer = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim vSaldoNeto As Double = vCONCEPTOS("50").Total
            Dim SALDO As Double


            ' The whole calculation is gated on any of 01A's three captures being non-zero. If
            ' only Cap2 is set, the gate passes but neither inner branch runs, so 01A.Total keeps
            ' its old value and SALDO stays 0.
            If vCONCEPTOS("01A").Cap1 <> 0.0# Or vCONCEPTOS("01A").Cap2 <> 0.0# Or vCONCEPTOS("01A").Cap3 <> 0.0# Then


                ' Cap1 wins over Cap3. Cap1 is scaled by the global TipoCambio, while Cap3 is used
                ' as is. Example: Cap1 = 100 and TipoCambio = 20 give Total = 2000 and SALDO =
                ' 1000, half the total.
                If vCONCEPTOS("01A").Cap1 <> 0.0# Then
                    vCONCEPTOS("01A").Total = vCONCEPTOS("01A").Cap1 * MOD_GLOBAL.gPARAMS02.TipoCambio
                    SALDO = vCONCEPTOS("01A").Total / 2
                ElseIf vCONCEPTOS("01A").Cap3 <> 0.0# Then
                    vCONCEPTOS("01A").Total = vCONCEPTOS("01A").Cap3
                    SALDO = vCONCEPTOS("01A").Total / 2
                End If

                ' For 61, a captured amount takes priority, tried in the order Cap1, Cap2, Cap3.
                ' Only when all three are zero is the amount derived from SALDO.
                If vCONCEPTOS("61").Cap1 <> 0.0# Then
                    vCONCEPTOS("61").Total = vCONCEPTOS("61").Cap1
                ElseIf vCONCEPTOS("61").Cap2 <> 0.0# Then
                    vCONCEPTOS("61").Total = vCONCEPTOS("61").Cap2
                ElseIf vCONCEPTOS("61").Cap3 <> 0.0# Then
                    vCONCEPTOS("61").Total = vCONCEPTOS("61").Cap3
                Else
                    ' Continuing the example, SALDO 1000 minus 65A.Total 150 gives 850. This total
                    ' is then stored as Cap1 and flagged Capturado, with an incidence recorded
                    ' under the worker's Clave, so later steps see it as a captured value.
                    vCONCEPTOS("61").Total = SALDO - vCONCEPTOS("65A").Total
                    vCONCEPTOS("61").Cap1 = vCONCEPTOS("61").Total
                    vCONCEPTOS("61").Capturado = True
                    vCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' A captured Cap1 on 50 is reduced in place by the current CHEQ total, and the
                ' result becomes both Cap1 and Total. The Cap2 and Cap3 branches copy the capture
                ' without subtracting CHEQ and without setting Capturado.
                If vCONCEPTOS("50").Cap1 <> 0.0# Then
                    vCONCEPTOS("50").Cap1 = vCONCEPTOS("50").Cap1 - vCONCEPTOS("CHEQ").Total
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap1
                    vCONCEPTOS("50").Capturado = True
                    vCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)

                ElseIf vCONCEPTOS("50").Cap2 <> 0.0# Then
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap2

                ElseIf vCONCEPTOS("50").Cap3 <> 0.0# Then
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap3

                Else
                    ' With nothing captured on 50, it becomes 61 minus CHEQ. Example: 850 − 300 =
                    ' 550, stored in Cap1 and Total and recorded as an incidence.
                    vCONCEPTOS("50").Cap1 = vCONCEPTOS("61").Total - vCONCEPTOS("CHEQ").Total
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap1
                    vCONCEPTOS("50").Capturado = True
                    vCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller keeps going with whatever
            ' concepts were already updated before the failure.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' InStr does a substring test on the parameter text. A concept counts as listed if
                ' its trimmed Clave appears anywhere inside ConceptosIETU, not only as a whole
                ' entry.
                If InStr(MOD_GLOBAL.gPARAMS02.ConceptosIETU, vCONCEPTO.Clave.Trim) <> 0 Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "METODOS PROTEGIDOS DE APOYO PARA LAS FORMULAS"

#Region "METODOS PARA VIGENCIA"
    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to the PGR1, PGR2 or PGR3
    ''' accumulator, chosen by its Reglamento value. Any other Reglamento value adds nothing. The
    ''' accumulators are only added to, never cleared here, so repeated calls for the same concept
    ''' count it again.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento

                Case 80 ' P.G.R. Reglamento
                    ' Example: a concept with Reglamento 80, Total 1000 and Exento 250 adds 750 to
                    ' PGR1.Total.
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 ' P.G.R. Reglamento
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 ' P.G.R. Reglamento
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Settles the total of every deduction-type concept before the tax steps. A captured deduction
    ''' takes its first non-zero capture; an uncaptured one may be recalculated from the worker's
    ''' balances. Only mCONCEPTOS, mSALDOS, AplicaSaldos and Operacion affect the result; the other
    ''' parameters are passed but not read here.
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

            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                ' Deductions are found by TipoConcepto "D" after trimming and upper-casing, so "
                ' d" also matches. Concepts of any other type are left exactly as they are.
                If vCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' A captured deduction's total is replaced by Cap1, Cap2 or Cap3, whichever
                    ' comes first as non-zero. If all three are zero, the total becomes 0, even if
                    ' a formula had computed something earlier.
                    If vCONCEPTO.Capturado Then
                        If vCONCEPTO.Cap1 <> 0.0# Then
                            vCONCEPTO.Total = vCONCEPTO.Cap1
                        ElseIf vCONCEPTO.Cap2 <> 0.0# Then
                            vCONCEPTO.Total = vCONCEPTO.Cap2
                        ElseIf vCONCEPTO.Cap3 <> 0.0# Then
                            vCONCEPTO.Total = vCONCEPTO.Cap3
                        Else
                            vCONCEPTO.Total = 0
                        End If

                    Else

                        ' Balance handling needs both the caller's flag and the concept's own
                        ' IsManejaSaldo. The balance routine is handed the Operacion code; the
                        ' regular run passes "N".
                        If AplicaSaldos Then
                            If vCONCEPTO.IsManejaSaldo Then

                                Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(vCONCEPTO, mSALDOS, Operacion)

                            End If
                        End If
                    End If

                    ' Every deduction, captured or not, ends with Exento and Gravado at zero, so
                    ' none of its amount is counted as exempt or taxed.
                    vCONCEPTO.Exento = 0.0#
                    vCONCEPTO.Gravado = 0.0#

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls on or before today. On
    ''' the anniversary day itself the difference is 0, so this year's date is returned.
    ''' A 29 February hire date maps to 28 February in non-leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaAnt As DateTime
        Dim mes As Integer
        Dim dia As Integer
        Dim Fecha1, Fecha2 As String
        Dim dif As Integer
        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        ' ParseExact would throw on "29/2/yyyy" in a non-leap year, so the day is dropped to 28
        ' before the text is built.
        If mes = 2 And dia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                Fecha1 = CStr(dia - 1) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
            Else
                Fecha1 = CStr(dia) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
            End If
        Else
            Fecha1 = CStr(dia) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
        End If

        ' The day/month/year text is read as d/M/yyyy, whatever the culture.
        FechaAnt = DateTime.ParseExact(Fecha1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts whole day boundaries from the anniversary at midnight to now. A negative
        ' value means this year's anniversary is still ahead, so the previous year's date is used
        ' instead.
        dif = DateDiff(DateInterval.Day, FechaAnt, Date.Now)
        If dif >= 0 Then
            fnUltimoAniversario = FechaAnt
        Else
            ' The leap-year check is repeated for the previous year. For a 29 February hire
            ' checked in a leap year, last year's anniversary is the 28th.
            If mes = 2 And dia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    Fecha2 = CStr(dia - 1) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    Fecha2 = CStr(dia) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                Fecha2 = CStr(dia) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = DateTime.ParseExact(Fecha2, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

#End Region

#End Region

#Region "PROCESOS DE CALCULO"
    ''' <summary>
    ''' Full regular payroll run. It computes day counts first, then the earnings (p_), an interim
    ''' total, deductions (d_), provisions and final totals, all on the same mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The day-count steps (absences, paternity, lateness, vacation, worked, rest and
                ' incapacity days) run before any earning formula, so their results are already in
                ' the collection when p_01_Sueldo runs.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_RETA_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The seventh-day earning only runs when the period's trimmed Categoria is exactly
                ' "SEMANAL"; matching is case-sensitive.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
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
                ' Earnings, exempt and taxable totals are built here, before deductions are
                ' settled and before ISPT runs. c_PERC_PERCEPCIONES_ runs again near the end,
                ' after all deductions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs with AplicaSaldos True and operation "N". Captured deductions are fixed and
                ' balance-driven ones recalculated before the tax and social-security deductions
                ' below.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' A trimmed Tabla_Ispt of "99" selects d_51_ISPT_, which also receives the annual
                ' concepts. Any other value, including an empty one, goes to d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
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
                d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The provision steps come after every deduction and before the final earnings,
                ' deductions, electronic-payment, cash-total, rounding and two-percent steps.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The error is shown, then rethrown with Throw so the caller still sees the original
            ' exception and can stop processing.
            MessageBox.Show("CLS_JALSARA.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. It computes only the aguinaldo earning, builds the exempt and taxable totals,
    ''' applies the Reglamento 86 step and the annual ISPT adjustment, then pension and the final
    ''' totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The annual adjustment runs after PGR1 and the Reglamento 86 step, and before the
                ' pension deduction, so it sees the taxable totals of this run.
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

        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund run: interest and the worker's and company's refunds, then totals. There is no
    ''' else branch, so a worker with CalcularNomina false is left untouched, with no
    ''' c_NO_CALCULADO_INCAPACITADO call.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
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

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. After the PTU payment it goes straight to the exempt totals and d_51_ISPT_,
    ''' whatever Tabla_Ispt holds. Neither PGR1 nor the earnings total is built before the tax step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
    ''' Special-period run. It only recomputes totals from amounts already in the collection; no
    ''' earning or deduction formula runs. Workers with CalcularNomina false are skipped silently.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Contingency run. The body has no steps, and unlike the other runs an exception here is shown
    ''' but not rethrown.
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

    ''' <summary>
    ''' Second special run. Like the contingency run, it has no steps and swallows exceptions after
    ''' showing them.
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
