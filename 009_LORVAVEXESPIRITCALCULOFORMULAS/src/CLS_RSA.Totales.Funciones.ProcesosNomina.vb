' Runs payroll calculation for one worker at a time on a shared concept collection looked up by
' string keys such as "01A", "50", "61" and "PGR1", where each step reads and overwrites fields
' such as Total, Cap1 to Cap3, Exento and Capturado. The four I_FORMULARIO entry points each run a
' fixed sequence of steps for one kind of run: regular payroll, aguinaldo, fondo de ahorro and
' PTU. The helpers here handle a foreign currency concept, tax regulation buckets, deduction
' totals with balances, and the last hire anniversary. Helpers show errors and carry on, while
' entry points show them and rethrow.
Imports System.Windows.Forms
Imports System.Globalization
Imports MinetraCore.MODELO_REPORTES
Imports MinetraLogic.ReaderExcel
Imports MinetraLogic.CMD_reportes
Imports MinetraCore
Imports MinetraCore.CMD.ExecuteCommand
Imports LORVAVEX.DATOS.ORM


Partial Public Class CLS_RSA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Derives concept 01A from the first nonzero capture, then fills concepts 61 and 50 from it
    ''' unless they carry their own capture. Concept 61 is set before 50 because 50's fallback reads
    ''' 61.Total. The whole block runs only when 01A has at least one capture, so DIVISAS_USD is
    ''' always assigned by one of the three branches before it is read.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                Dim ldiasMes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim ND As Double = mCONCEPTOS.Item("50").Total

                If mCONCEPTOS.Item("01A").Cap1 <> 0 Or mCONCEPTOS.Item("01A").Cap2 <> 0 Or mCONCEPTOS.Item("01A").Cap3 <> 0 Then

                    Dim DIVISAS_USD As Double
                    ' Cap1 is multiplied by gPARAMS02.TipoCambio, while Cap2 and Cap3 are taken as is.
                    ' Example: Cap1 100 at TipoCambio 20 gives Total 2000 and DIVISAS_USD 1000.
                    If mCONCEPTOS.Item("01A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                        ' DIVISAS_USD is half of the 01A total, whichever capture produced it, and
                        ' it feeds only the fallback for concept 61.
                        DIVISAS_USD = mCONCEPTOS.Item("01A").Total / 2
                    ElseIf mCONCEPTOS.Item("01A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap2
                        DIVISAS_USD = mCONCEPTOS.Item("01A").Total / 2
                    ElseIf mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                        DIVISAS_USD = mCONCEPTOS.Item("01A").Total / 2
                    End If

                    ' Capture precedence is Cap1, then Cap2, then Cap3. Only when all three are
                    ' zero is 61 derived, marked as captured and recorded as an incidence for the
                    ' worker key.
                    If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                    ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                    ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                    Else

                        ' Example: DIVISAS_USD 1000 and 65A.Total 150 give 61.Total 850. Writing
                        ' it back to Cap1 means a later call takes the Cap1 branch and keeps 850.
                        mCONCEPTOS.Item("61").Total = DIVISAS_USD - mCONCEPTOS.Item("65A").Total
                        mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                        mCONCEPTOS.Item("61").Capturado = True
                        ''Insertando incidencia
                        mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' When Cap1 is already set, CHEQ.Total is subtracted from Cap1 itself and the
                    ' result is stored back. A second call on the same collection therefore
                    ' subtracts CHEQ again. Cap2 and Cap3 are used unchanged.
                    If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                        mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                        mCONCEPTOS.Item("50").Capturado = True
                        ''Insertando incidencia
                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS.Item("50").Cap2 <> 0 Then
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                    ElseIf mCONCEPTOS.Item("50").Cap3 <> 0 Then
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                    Else
                        ' Fallback: 61.Total minus CHEQ.Total. For example, 850 minus a CHEQ of
                        ' 300 gives 550, which is stored in Cap1 and Total and recorded as an
                        ' incidence.
                        mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total - mCONCEPTOS.Item("CHEQ").Total
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                        mCONCEPTOS.Item("50").Capturado = True
                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With

        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller continues with whatever
            ' concepts were already updated.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConcepto As CLS_CONCEPTO
            Dim lEsIETU As Boolean

            For Each lConcepto In mCONCEPTOS
                ' InStr tests the trimmed concept key as a substring of the ConceptosIETU
                ' parameter text, so a match does not require the key to be a separate list entry.
                If InStr(gPARAMS02.ConceptosIETU, lConcepto.Clave.Trim) <> 0 Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to one of three accumulator
    ''' concepts chosen by the concept's Reglamento value: 80 to PGR1, 86 to PGR2 and 79 to PGR3.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''REGLAMENTO_IMPUESTOS: 80, 86, 79
            Dim lREGLAMENTO_IMPUESTOS As Integer

            lREGLAMENTO_IMPUESTOS = mCONCEPTO.Reglamento
            ' Any other Reglamento value leaves all three accumulators unchanged.
            Select Case lREGLAMENTO_IMPUESTOS
                Case 80
                    With mCONCEPTOS.Item("PGR1")
                        ' The accumulator is only ever added to here, so calling this twice for
                        ' the same concept counts it twice. Example: Total 1000, Exento 300 and
                        ' Reglamento 86 add 700 to PGR2.
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 86
                    With mCONCEPTOS.Item("PGR2")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 79
                    With mCONCEPTOS.Item("PGR3")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the totals of deduction concepts before tax is computed. A captured deduction takes its
    ''' captured amount. An uncaptured one that keeps a balance is computed from mSALDOS using
    ''' Operacion. Any other uncaptured deduction keeps its current Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each lCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The type test is trimmed and case-insensitive, so " d" and "D" both select the
                ' concept. Concepts of any other type are not touched at all.
                If lCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If lCONCEPTO.Capturado Then
                        ' Capture precedence is Cap1, then Cap2, then Cap3. A concept flagged as
                        ' captured whose three captures are all zero ends with Total 0.
                        If lCONCEPTO.Cap1 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap1
                        ElseIf lCONCEPTO.Cap2 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap2
                        ElseIf lCONCEPTO.Cap3 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap3
                        Else
                            lCONCEPTO.Total = 0.0
                        End If
                    Else
                        ' AndAlso skips the balance call entirely when AplicaSaldos is False, and
                        ' then the concept's Total is left as it was.
                        If AplicaSaldos AndAlso lCONCEPTO.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(lCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Every deduction concept, captured or not, leaves this loop with no exempt or
                    ' taxed split.
                    lCONCEPTO.Exento = 0.0
                    lCONCEPTO.Gravado = 0.0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent hire anniversary strictly before the current moment, using only the
    ''' day and month of FechaIngreso and the year from DateTime.Now. The result therefore depends
    ''' on the system clock.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim lDia As Integer = FechaIngreso.Day
        Dim lMes As Integer = FechaIngreso.Month
        Dim lFecha As String
        Dim lFechaGlobal As Date


        ' A 29 February hire maps to 28 February in years that are not leap years, so the string
        ' always names a real date before parsing.
        If lMes = 2 And lDia = 29 Then
            If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                lFecha = (lDia - 1) & "/" & lMes & "/" & System.DateTime.Now.Year.ToString
            Else
                lFecha = lDia & "/" & lMes & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            lFecha = lDia & "/" & lMes & "/" & System.DateTime.Now.Year.ToString
        End If
        ' The string is built day first and parsed with that exact day/month/year pattern,
        ' independent of the current culture.
        lFechaGlobal = Date.ParseExact(lFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' DateDiff counts whole days from the candidate anniversary to now. Example: hired on day
        ' 15 of month 3 and run on day 10 of month 6, the difference is positive and this year's
        ' date is returned. An anniversary falling today gives 0 and goes to the previous year
        ' instead.
        If CInt(DateDiff(DateInterval.Day, lFechaGlobal, System.DateTime.Now)) > 0 Then
            Return lFechaGlobal
        Else
            ' Builds the same day and month in the previous year, again mapping 29 February to 28
            ' February when that year is not a leap year.
            If lMes = 2 And lDia = 29 Then
                If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    lFecha = (lDia - 1) & "/" & lMes & "/" & (System.DateTime.Now.Year - 1)
                Else
                    lFecha = lDia & "/" & lMes & "/" & (System.DateTime.Now.Year - 1)
                End If
            Else
                lFecha = lDia & "/" & lMes & "/" & (System.DateTime.Now.Year - 1)
            End If
            lFechaGlobal = Date.ParseExact(lFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
            Return lFechaGlobal
        End If

    End Function
    ''' <summary>
    ''' Regular payroll run for one worker. The c_ day-count steps run first, then the p_ perception
    ''' steps, then perception, exempt and taxed totals, deduction totals, tax, the remaining d_
    ''' deductions, provisions and the final totals. Steps share data only through mCONCEPTOS,
    ''' mSALDOS, mANUALES and mHORAsEXTRAS, so moving a step changes what the later steps read.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' A worker not flagged for calculation skips every step below and goes only through
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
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
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The septimo dia day count runs only for payroll type key "1" after trimming.
                ' p_02_SeptimoDia below is still called for every worker.
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '01 SUELDO_DIAS_TRABAJADOS_
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02 SEPTIMO DIA
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02A FALTAS INJUSTIFICADAS

                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '02E Permiso Solidario
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02F Permiso Sin Sueldo
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '02G Retardos
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '02H Suspendido - LEY
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '02I Permiso Con Sueldo
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '02P Permiso Paternidad
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '03 COMISIONES
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '04 CUARTOS_EXTRAS
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '05 dias Pendientes
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '06 DESTAJOS
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '07 NIVELACION_PUESTO
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '08  Descuento De Despensa
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '10 HORAS EXTRAS
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                '10 A HORAS DOBLES
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '12 ANTICIPO_SUELDO
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '13 GRATIFICACIONES
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '14 RETROACTIVO
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '15 TURNOS_DOBLES
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '16 COMPENSACIONES
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '16B pago por mes


                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '17 FESTIVO TRABAJADO
                p_17_FESTIVOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '18 DESCANSO_TRABAJADO
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '19  PRIMA_DOMINICAL
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '20 VACACIONES
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '21 PRIMA_VACACIONAL
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '21A P_VACACION_EJER_ANT
                p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '22 PREMIO_X_PRODUCTIVIDAD

                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '23 COMPENSACION_F
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '24 FONDO_FIJO
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '27 AYUDA_RENTA
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '28 INTERESES

                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '29 OTRAS_PERCEPCIONES

                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '30 AGUINALDO
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                '31 PTU_PAGO
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '2.2.4.13 REQ_847
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' These totals run before deductions and tax, and c_PERC_PERCEPCIONES_ runs again
                ' near the end, after every later step has run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' AplicaSaldos True and Operacion "N" let uncaptured balance-keeping deductions be
                ' computed from mSALDOS. Their Exento and Gravado are cleared before the tax step
                ' that follows.
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' Tax table key "99" picks a method from gPARAMS02.ISPTProyectaPeriodo. An
                ' ISPTProyectaPeriodo value other than the three listed runs no d_51 tax step at
                ' all. Any other table key uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case enISPTx.Normal 'Caso Normal ISPT x Periodo
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case enISPTx.Proyectado 'Caso Proyectado ISPT x Periodo
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case enISPTx.ProyectadoSubsidioMensual
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select

                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Runs after whichever tax branch was taken, for every calculated worker.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
                d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Provisions are computed after all deductions. Perceptions, deductions and CHEQ
                ' are then totalled last, so they reflect every step above.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ''Trabajador NO calculado ;; con ingreso muerto
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' MessageBox.Show blocks until dismissed. An exception reaching here skips the
            ' remaining steps for this worker and is rethrown after the message, so the caller
            ' sees the failure.
            MessageBox.Show("CLS_RSA.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Aguinaldo run: only concept 30 is recalculated, followed by its tax through
    ''' d_51D_AjusteAnualIspt instead of the period tax steps, alimony and the closing totals.
    ''' Perceptions are totalled before the tax steps and again after alimony.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina Then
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
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ''Trabajador NO calculado ;; con ingreso muerto 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RSA.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Fondo de ahorro run: pays back the worker and company contributions, then recomputes
    ''' perception, exempt, taxed, deduction and CHEQ totals. No tax or c_DOS_POR_CIENTO_SN_ step
    ''' runs here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' Unlike the other three runs, this one has no branch for workers not flagged for
            ' calculation, so their concepts are left untouched.
            If mTRABAJADOR.CalcularNomina Then
                ''2.2.4.13 REQ_847
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' PTU run: computes the PTU payment, its exempt part and its tax through
    ''' d_51x_REGLAMENTO_86_PTU_, then the closing totals. c_PGR1_PERCEPCION_GRAVADA_ is not called
    ''' in this run.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The exempt amount is set before the PTU tax step, which comes next, and before
                ' perceptions are totalled.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ''Trabajador NO calculado ;; con ingreso muerto 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try


    End Sub


End Class
