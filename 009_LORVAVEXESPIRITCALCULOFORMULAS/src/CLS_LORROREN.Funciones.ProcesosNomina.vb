' Runs the payroll calculation for one worker and one period. It does this by calling a fixed
' sequence of formula routines on one shared concept collection, which every routine reads and
' writes by concept code such as PERC, DVIG, DNOM and DVAC. ProcesarCalculoNomina computes day
' counts first and then earnings. In operation mode "A" it goes on to exempt and taxable totals,
' deductions (only when there is pay and counted days) and provisions; in mode "C" it runs the fee
' and fee-tax routines. It ends with the grand totals, so the order of calls matters wherever a
' later routine reads a Total that an earlier one writes. fnAplicaSaldoSyDeducciones sets
' deduction totals from captured amounts or balances, and fnUltimoAniversario gives the most
' recent hire-date anniversary.
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms


Partial Public Class CLS_LORROREN

    Implements I_FORMULARIO

    ''' <summary>
    ''' Walks every concept whose type is "D" and sets its Total. A captured concept takes the first
    ''' nonzero of Cap1, Cap2 and Cap3, or zero. An uncaptured concept that handles a balance gets
    ''' its Total from fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is True, and Operacion is
    ''' passed on to it. Exento and Gravado are reset to zero for each deduction. Errors are shown
    ''' and swallowed, so the caller goes on with whatever concepts were handled before the failure.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal AplicaSaldos As Boolean,
                                             ByVal Operacion As String)
        'DEDUCCIONES 
        ' regla general para deducciones y aplicacion de saldo
        '1.-APLICAMOS LOS CONCEPTOS CON CAPTURA PROCESO NORMAL             PERO SI TIENE SALDO NO SE MODIFICA
        '2.-APLICAMOS LOS CONCEPTOS CON CAPTURA=SI Y MANEJA SALDO          EN SALDOS PERO SI NO ES CAPTURADO APLICAMOS SALDO
        '3.-APLICAMOS LOS CONCEPTOS CON CAPTURA=SI Y NO MANEJA SALDO       
        '4.-SI TIENE SALDO Y NO TIENE CAPTURA SE SACA DE SALDOS
        Try
            ' The concept objects are changed in place, so the new Totals are what the later
            ' deduction and tax routines read from the same collection.
            For Each XCONCEP As CLS_CONCEPTO In mCONCEPTOS
                ' The type code is trimmed and upper-cased first, so values like "d" or " D " also
                ' count as deductions, and every other type is left untouched.
                If XCONCEP.TipoConcepto.Trim.ToUpper = "D" Then
                    If XCONCEP.Capturado Then
                        ' The capture fields are checked in order and the first nonzero one wins.
                        ' For example, Cap1 0, Cap2 150 and Cap3 80 give a Total of 150. A
                        ' captured concept with all three at zero gets Total 0, which overwrites
                        ' anything set earlier.
                        If XCONCEP.Cap1 <> 0 Then
                            XCONCEP.Total = XCONCEP.Cap1
                        ElseIf XCONCEP.Cap2 <> 0 Then
                            XCONCEP.Total = XCONCEP.Cap2
                        ElseIf XCONCEP.Cap3 <> 0 Then
                            XCONCEP.Total = XCONCEP.Cap3
                        Else
                            XCONCEP.Total = 0
                        End If
                    Else
                        ' An uncaptured concept that has no balance, or any uncaptured concept
                        ' when AplicaSaldos is False, keeps whatever Total it already had.
                        If AplicaSaldos Then
                            If XCONCEP.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(XCONCEP, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' This runs for captured and uncaptured deductions alike, so no deduction
                    ' reaching this step keeps an exempt or taxable part.
                    XCONCEP.Exento = 0
                    XCONCEP.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' The exception is not rethrown here. Concepts after the failing one keep their
            ' previous Totals, and ProcesarCalculoNomina goes on to the tax routines.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub 'ok

    ''' <summary>
    ''' Returns the latest anniversary of the hire date on or before today, built from its day
    ''' and month in the current year or the year before.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaAniv As Date
        Dim UltimoAniv As Date

        Dim CadenaFecha As String

        ' Only the day and month of the hire date are used and its year is ignored, so the result
        ' always falls in the current year or the year before.
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day

        'compruebo si esta en un año bisiesto
        If mes = 2 And dia = 29 Then
            ' A hire date of February 29 becomes the 28th when the current year is not a leap
            ' year, so that the built string is a real date and ParseExact does not throw.
            If Not Date.IsLeapYear(Date.Now.Year) Then
                CadenaFecha = CStr(dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                CadenaFecha = dia & "/" & mes & "/" & Date.Now.Year.ToString
            End If
        Else
            CadenaFecha = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If

        ' The string is built day first and read day first, whatever the current culture.
        FechaAniv = Date.ParseExact(CadenaFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff in days truncates, and the parsed anniversary is at midnight, so an anniversary
        ' falling today gives 0 and this year's date is returned.
        If CInt(DateDiff(DateInterval.Day, FechaAniv, Date.Now)) >= 0 Then
            UltimoAniv = FechaAniv
        Else
            ' A negative day difference means this year's anniversary is still ahead. The date is
            ' rebuilt for the previous year, with the same leap-year check applied to that year.
            ' For example, a hire in month 9 with today in month 3 gives a negative difference, so
            ' month 9 of last year is returned.
            If mes = 2 And dia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    CadenaFecha = CStr(dia - 1) & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                Else
                    CadenaFecha = dia & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                CadenaFecha = dia & "/" & mes & "/" & CStr(Date.Now.Year - 1)
            End If
            UltimoAniv = Date.ParseExact(CadenaFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        ' The result is at midnight and is never later than today.
        Return UltimoAniv

    End Function 'ok

    ''' <summary>
    ''' Runs the full calculation only when the worker's CalcularNomina flag is set; otherwise only
    ''' c_NO_CALCULADO_INCAPACITADO runs. The first character of gPARAMS02.Modo_Operacion picks the
    ''' block: "A" runs earnings, deductions and provisions, and "C" runs fees and their taxes. Any
    ''' other first character runs neither block, and goes straight from the day counts to the final
    ''' totals. Every error is shown and rethrown, which stops the rest of the sequence.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        'VALORES DEL TRABAJADOR SE PASAN A LAS VARIABLES DEL TRABAJADOR
        Try

            'ANTES DE PROCESAR LAS FORMULAS VERIFICAMOS SI ES NORMAL O ESPECIAL
            If mTRABAJADOR.CalcularNomina Then

                'LO PRIMERO QUE SE HACE ES CALCULAR LOS DIAS
                'DIAS LIBRES QUE INCLUYE : DIAS DE ACTIVIDAD, FINES DE SEMANA Y DIAS "NO NOMINA"	
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Each day-count routine fills its own concept in the shared collection. All of
                ' them run before c_DVIG and c_DNOM, which come next in the sequence.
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

                'AHORA SI CALCULAMOS LOS DIAS DE NOMINA
                'LUEGO DIAS DE VIGENCIAS 
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DNOM runs after DVIG. Together with DVAC, these totals later decide whether any
                ' deductions are calculated at all.
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    ' The weekly check needs the trimmed Categoria to equal "SEMANAL" exactly and
                    ' TipoNomina to differ from "6". The same test comes back in mode "A" for
                    ' p_02_SeptimoDia, and its opposite on TipoNomina decides p_20A and p_30.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'verifico que tipo de calculo
                'A = RETROACTIVO
                'B = NORMAL
                'C = ESPECIAL
                'D = NEGATIVO

                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then 'RETROACTIVO
                    ' The "N" argument also goes to p_05, p_42, fnAplicaPercepciones, d_52 and the
                    ' third ISPT variant. In fnAplicaSaldoSyDeducciones it goes on to
                    ' fnCALCULaSALDoCONCEPTo.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then

                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'actualizamos saldo solo filtra si concepto esta en el array
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' All of the earning routines write their own concepts into the shared
                    ' collection before PERC is totalled further down, so a new earning must be
                    ' called above that total.
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The overtime routines, p_10_HORAS_EXTRAS_ and p_10C_HORAS_EXTRAS_FIJAS_,
                    ' also take the overtime collection, along with the concepts.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        ' Only weekly periods of payroll type "6" get the proportional vacation
                        ' and year-end bonus routines here, while p_20_VACACIONES_ runs for every
                        ' period.
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' p_21_PRIMA_VACACIONAL_ also takes the annual concepts collection, in
                    ' addition to the period's concepts.
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'el anterior es el17F.- GRATIFICACION_ESPECIAL_
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'premio de puntualidad
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The punctuality, attendance and productivity bonuses run after all of the
                    ' basic earnings above them.
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' p_42_FondoAhorro receives the same "N" argument as the other routines that
                    ' take one.
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This is the last earning routine before totals are taken, so any earning
                    ' added after it would miss the first PERC total.
                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    'TOTAL DE PERCEPCIONES 

                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' PERC is totalled here, after the earnings are applied and before the exempt
                    ' and taxable totals. The deduction guard reads it, so this call must come
                    ' before the guard.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' EXEN is computed before PGR1, and both come after PERC.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'DEDUCCIONES
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SI HAY INGRESOS SE CALCULAN DESCUENTOS DE LO CONTRARIO NO HAY
                    If mCONCEPTOS.Item("PERC").Total <> 0 And (mCONCEPTOS.Item("DVIG").Total <> 0 Or mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then
                        ' Deductions run only when PERC is nonzero and at least one of DVIG, DNOM
                        ' or DVAC is nonzero. For example, PERC 5000 with DVIG 0, DNOM 0 and DVAC
                        ' 3 enters this block, while PERC 5000 with all three at zero skips it,
                        ' tax included. Captured and balance-based deductions are set first, with
                        ' AplicaSaldos True, before the tax and specific deduction routines run.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' A trimmed tax table code of "99" picks one of three ISPT variants by
                        ' ISPTProyectaPeriodo. Any value other than 1, 2 or 3 matches no case and
                        ' runs no base ISPT routine. Any other table code runs
                        ' d_51_ISPT_SegunTabla instead.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    ' Only this third variant of the projection takes the "N"
                                    ' argument.
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else

                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' The special ISR routines run after the base ISPT routine chosen above,
                        ' in this order.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'este lo puse para resolver el booleadno de aplicar el isr ajuste o no
                        'si no se hace el calculo de isr en cada periodo 
                        ' 9/Marzo/2018
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The two employment-subsidy adjustment routines run one after the other.
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The social security deductions run after the whole ISR and subsidy
                        ' group.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' d_54_FONDO_AHORRO_ gets both the balances and the annual concepts.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The three housing-credit routines run together, from the credit itself
                        ' to its complement.
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_65A_GASTOS_FUNERALES_ is the only routine in this group that takes the
                        ' balances collection.
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO,
                                                mCONCEPTOS)

                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO,
                                                mCONCEPTOS)
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO,
                                                 mCONCEPTOS)
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO,
                                              mCONCEPTOS)
                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO,
                                              mCONCEPTOS)
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO,
                                                     mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO,
                                                      mCONCEPTOS)

                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'SE DESCUENTA PORQUE TERMINO EL DESCUENTO CON VISION360 
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_91 is the last deduction in the block.
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' The provisions run in mode "A" whether or not the deduction block was
                    ' entered, so they run even when PERC is zero.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'CONCEPTOS , QUE SON SUMATORIA O PROMEDIOS 
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_DOS_POR_CIENTO_SN_ is the last routine of mode "A".
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' Mode "C" is checked on its own, but since only one first character is possible,
                ' at most one of the two blocks runs.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                    ' The fee amount is computed first and the three tax routines follow it.
                    ' p_01A_Honorarios is also called in mode "A".
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If


                ' These totals run for every mode once CalcularNomina is set. In mode "A" PERC is
                ' recomputed here, after the deductions and provisions, and c_CHEQ runs last,
                ' after both totals.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' With CalcularNomina False, no day counts, earnings or totals are computed, and
                ' only this routine touches the concepts.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Any exception ends the calculation where it happens. Concepts already written keep
            ' their values, and the error is shown, then passed on to the caller.
            MessageBox.Show("CLS_LORROREN.ProcesarCalculo : " & ex.Message)
            ' A bare Throw passes the same exception on with its original stack trace.
            Throw
        End Try

    End Sub
End Class
