' Calculates one worker's payroll, or a bonus-only run, by calling a fixed sequence of concept
' steps that all read and write the same concept collection, keyed by concept code, in place. Each
' step works through the concepts' Total, Cap1 to Cap3, Capturado, Exento and Gravado, and through
' the global parameters in gPARAMS02, so the order of calls is what carries values from one step
' to the next. Day counts come first, then perceptions, then the perception totals and taxable
' base, then captured and balance-managed deductions, income tax, the remaining deductions,
' provisions, and finally the totals and net pay. Helpers here cover workers who are not
' calculated, foreign-currency captures, taxable sums by regulation code, settling deductions, and
' the last hiring anniversary. Most helpers show an error in a message box and carry on, while the
' two entry points show it and rethrow.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Globalization
Imports LORVAVEX.ESPIRIT.MOD_CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CALCULO_NOMINA_FUNCION
Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Used by both entry points when the worker's CalcularNomina is not True: instead of
    ''' calculating, it copies the worker's incapacity, vacation and absence day counts into DINCAP,
    ''' DVAC and DAUS and zeroes one net-pay concept. As a Function with no declared type under
    ''' Option Strict Off it returns Nothing, and the callers ignore the result.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Capturar los dias de la REMUNERACIONES
            'D. PREVISUALES
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The payment type is compared trimmed and upper-cased, so " tarjeta " matches. Card
            ' or cheque payers get CHEQ zeroed, every other type gets TOTA zeroed instead, and the
            ' other concept of the pair is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller goes on, and any concept assigned
            ' before the failing line keeps its new value.
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when concept 01A has a capture in some slot. It turns that capture into 01A's
    ''' total, halves it, and derives concepts 61 and 50 from the half unless they were captured
    ''' themselves. Example: Cap1 = 100 and TipoCambio = 17.5 give 01A = 1750 and half = 875; with
    ''' 65A = 75, 61 = 800; with CHEQ = 300, 50 = 500.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim mDine As Double
                Dim mConcepEspecial As Double
                Dim mDiasMes As Integer

                mDiasMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                mConcepEspecial = mCONCEPTOS("50").Total

                With mCONCEPTOS
                    'PERCEPCIONES
                    'Capturada
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        ' Cap1 is multiplied by the global exchange rate, while Cap3 is taken as
                        ' it stands. When only Cap2 is set, neither branch runs: 01A's total is
                        ' left as it was and the half stays 0, so a derived 61 comes out as minus
                        ' 65A's total.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            mDine = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            mDine = .Item("01A").Total / 2
                        End If

                        ' A capture on 61 in any slot wins, checked in the order Cap1, Cap2, Cap3;
                        ' 61 is derived from the half only when all three are zero.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' The derived value is written back into Cap1 and flagged Capturado,
                            ' with an incidence recorded for the worker key. On a later call Cap1
                            ' is therefore non-zero, and the first branch returns it instead of
                            ' recomputing.
                            .Item("61").Total = mDine - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' Only the Cap1 path and the derived path mark 50 as captured and record
                        ' an incidence; a value taken from Cap2 or Cap3 sets the total alone.
                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 already holds the value net of CHEQ and is taken as is.
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Relies on 61 having been settled just above and on CHEQ's current
                            ' total. As with 61, the result is stored as a capture with an
                            ' incidence, so a repeat call keeps it.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                Dim mConcepto As CLS_CONCEPTO

                For Each mConcepto In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) <> 0 Then
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for Reglamento 80,
    ''' 86 or 79; any other code adds nothing. Because it accumulates onto the PGR totals' existing
    ''' values, passing the same concept twice counts it twice. Example: Total 1200 and Exento 200
    ''' with code 80 add 1000 to PGR1.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento

                Case Is = 80
                    'PRIMAGRAVADAS
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case Is = 86
                    'PRIMAGRAVADAS
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case Is = 79
                    'PRIMAGRAVADAS
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Settles the totals of deduction concepts, those whose TipoConcepto is "D" after trimming and
    ''' upper-casing, before the tax steps run. A captured concept takes its first non-zero capture
    ''' in the order Cap1, Cap2, Cap3, or 0 when all three are zero. A non-captured concept goes to
    ''' fnCALCULaSALDoCONCEPTo, with the balances and the operation code, only when AplicaSaldos is
    ''' set and the concept keeps a balance; otherwise its total is left unchanged.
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
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' The capture takes precedence, so a captured concept that also keeps a
                    ' balance never has its balance applied here.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If


                    ElseIf AplicaSaldos AndAlso mCONCEPTO.IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If

                    ' Every deduction concept leaves with Exento and Gravado at zero, whichever
                    ' branch ran, so none of them carries an exempt or taxable part into the later
                    ' steps.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#Region "Funciones Varias"

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso on or before today: this year's date if
    ''' it has been reached, otherwise last year's. A 29 February hire date maps to 28 February in a
    ''' non-leap year. Example: with that hire date and a run in January of the year after a leap
    ''' year, this year's 28 February is still ahead, so the previous year is tried, and being a
    ''' leap year it yields 29 February.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As System.DateTime

        ' Going by the code, mDiaIngreso holds the month and mMesIngreso the day. The strings are
        ' built day first so that they match the d/M/yyyy pattern used to parse them.
        Dim mDiaIngreso As Integer = FechaIngreso.Month
        Dim mMesIngreso As Integer = FechaIngreso.Day
        Dim mCadena As String
        Dim mFecha1 As Date
        ' Month 2 with day 29 is the leap-day hire date, which needs a real date in years without
        ' 29 February.
        If (mDiaIngreso = 2 And mMesIngreso = 29) Then
            If Not System.DateTime.IsLeapYear(Date.Now.Year) Then
                mCadena = CStr(mMesIngreso - 1) & "/" & CStr(mDiaIngreso) & "/" & Date.Now.Year.ToString
            Else
                mCadena = CStr(mMesIngreso) & "/" & CStr(mDiaIngreso) & "/" & Date.Now.Year.ToString
            End If
        Else
            mCadena = CStr(mMesIngreso) & "/" & CStr(mDiaIngreso) & "/" & Date.Now.Year.ToString
        End If
        ' The string is parsed as day/month/year whatever the current culture.
        mFecha1 = DateTime.ParseExact(mCadena, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' DateDiff counts day boundaries, so a run on the anniversary date itself gives 0 and
        ' counts as this year's anniversary; only a date after today falls through to the
        ' previous year.
        If CInt(DateDiff(DateInterval.Day, mFecha1, Date.Now)) >= 0 Then
            fnUltimoAniversario = mFecha1
        Else
            If (mDiaIngreso = 2 And mMesIngreso = 29) Then
                If Not System.DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    ' Arithmetic binds tighter than &, so the year is decremented before it is
                    ' concatenated into the string.
                    mCadena = CStr(mMesIngreso - 1) & "/" & CStr(mDiaIngreso) & "/" & Date.Now.Year - 1
                Else
                    mCadena = CStr(mMesIngreso) & "/" & CStr(mDiaIngreso) & "/" & Date.Now.Year - 1
                End If
            Else
                mCadena = CStr(mMesIngreso) & "/" & CStr(mDiaIngreso) & "/" & Date.Now.Year - 1
            End If
            fnUltimoAniversario = DateTime.ParseExact(mCadena, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If

    End Function

#End Region
    ''' <summary>
    ''' Entry point for a regular payroll run of one worker. Every step updates the shared concept
    ''' collection in place, so moving a call changes which values the later steps see.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' Only an explicit True runs the calculation; any other value takes the short path in
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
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
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '01. SUELDO
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The seventh-day steps run only when the period category, once trimmed, is
                ' exactly "SEMANAL", compared case-sensitively. c_SEPD_SeptimoDia runs before
                ' p_01_Sueldo and p_02_SeptimoDia, and both are gated the same way.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                If mPERIODO.Categoria.Trim = "SEMANAL" Then p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The perception total, the exempt amount and the taxable base are built here,
                ' ahead of deductions and tax. c_PERC_PERCEPCIONES_ runs again near the end,
                ' before the deduction total and net pay.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Settles captured and balance-managed deductions, with balances applied and
                ' operation "N", before any tax step reads the concepts.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' With table "99" the tax method comes from the global ISPTProyectaPeriodo
                ' setting, and a value other than 1, 2 or 3 runs no d_51 step at all. Any other
                ' table uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select

                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' Runs after whichever base tax step was chosen, in every calculated regular run.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_77_HrsNoLaboradas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The provision concepts are computed only after all deductions have been settled.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_, while the bonus run uses
                ' c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception that escapes a step stops the remaining steps for this worker, leaving
            ' its concepts partly calculated, and is passed on to the caller after it is shown.
            MessageBox.Show("ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Bonus-only run for one worker. It calculates concept 30, rebuilds the perception totals and
    ''' taxable base, taxes the result, applies the annual adjustment and the pension deduction, and
    ''' then recomputes the totals and net pay. Unlike the regular run, the tax method is chosen
    ''' from concept 30's Reglamento and not from the period's tax table.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo


        Try

            If mTRABAJADOR.CalcularNomina = True Then

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Reglamento 80 uses the same ISPTProyectaPeriodo switch as the regular run, and
                ' 86 uses d_51x_REGLAMENTO_86_ alone. Any other code runs no tax step before the
                ' annual adjustment. These are the codes that fnREGLAMENTO_IMPUESTOS sends to PGR1
                ' and PGR2.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time, after the tax and pension steps, ahead
                ' of the deduction total and net pay.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            ' As in the regular run, the error is shown and then rethrown to the caller, whereas
            ' the helpers in this class with a handler only show it.
            Throw
        End Try

    End Sub

End Class
