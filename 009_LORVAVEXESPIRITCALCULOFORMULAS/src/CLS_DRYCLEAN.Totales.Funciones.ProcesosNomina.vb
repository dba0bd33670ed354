' Runs one worker's payroll over a collection of concepts looked up by key. Each formula reads and
' writes the Cap1–Cap3 captures, Total, Exento and Gravado of concepts in that shared collection,
' so the order of calls decides what each step sees. ProcesarCalculoNomina fixes that order: day
' counts first, then perceptions, then perception totals, and then, only when perceptions are
' positive, deductions, tax, provisions and net pay. The other routines here handle a wage
' captured in foreign currency, add the taxed part of some concepts into PGR1–PGR3, settle
' captured or balance-driven deductions, and find the latest anniversary of a hire date. Most
' routines show an error in a message box and return, while ProcesarCalculoNomina shows the error
' and also rethrows it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRYCLEAN : Implements I_FORMULARIO

    ''' <summary>
    ''' Handles a wage captured in foreign currency on concept 01A. Cap1 holds the foreign
    ''' amount and is converted at gPARAMS02.TipoCambio. Cap2 and Cap3 are taken as local amounts. Half
    ''' of the result then sets concepts 61 and 50 when they have no captured value.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TotalMes
        Try
            With mPERIODO
                TotalMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With
            ' Concepts 01A, 61, 65A, 50 and CHEQ are all read by key from the same collection, so
            ' the totals of 65A and CHEQ are whatever earlier formulas left in them when this
            ' runs.
            With mCONCEPTOS
                TotalMes = .Item("50").Total
                ' Nothing is written unless at least one capture on 01A is non-zero. With all
                ' three at zero, 01A, 61 and 50 keep the totals they already had.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    Dim DiasDivisaMes As Double

                    ' Only the first non-zero capture counts, checked in the order Cap1, Cap2,
                    ' Cap3. For example, Cap1 = 1000 at TipoCambio 20 gives Total 20000 and
                    ' DiasDivisaMes 10000. Cap1 = 0 with Cap2 = 20000 gives the same figures
                    ' without conversion.
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        DiasDivisaMes = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        DiasDivisaMes = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        DiasDivisaMes = .Item("01A").Total / 2
                    End If

                    ' 61 must be settled before 50 because the fallback for 50 reads 61's Total. A
                    ' capture on 61 is used as it stands. Otherwise 61 gets half of 01A less 65A's
                    ' Total; continuing the example, 10000 - 500 = 9500.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = DiasDivisaMes - .Item("65A").Total
                        ' The computed amount is written back into Cap1 and flagged Capturado, so
                        ' from here on 61 looks like a captured value. InsertIncidencia is then
                        ' called with the worker's key.
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' With a capture in Cap1, CHEQ's current Total is subtracted from that capture
                    ' and the result goes into both Cap1 and Total. Captures in Cap2 or Cap3 are
                    ' used unchanged.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With no capture on 50, it takes 61's Total less CHEQ's Total, stored as
                        ' a capture in the same way as 61. Continuing the example with CHEQ at
                        ' 3000: 9500 - 3000 = 6500.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is only shown. Concepts written before the failure keep their new values,
            ' and the caller continues.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim objConceptoCalculo As CLS_CONCEPTO
            For Each objConceptoCalculo In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, objConceptoCalculo.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the taxed part of one concept, Total minus Exento, into the accumulator PGR1, PGR2 or
    ''' PGR3, chosen by the concept's Reglamento value of 80, 86 or 79. Any other value leaves all
    ''' three unchanged. For example, Total 1000 with Exento 300 adds 700. Because the amount is
    ''' added with +=, passing the same concept twice in one calculation counts its amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 'DEVIDO AL REGLAMENTO INTERIOR DEL IMSS DE SESIONES DEL MES DE ENERO 15 DICIEMBRE DE 2007 PUNTO 34-3 SE AFECTA LA G y O
                    With mCONCEPTOS.Item("PGR1")
                        .Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 86 'UN ANEXO O REGLAMENTO AL ESTATUTO TRABAJO DE LOS BENEFICIOS OTORGADOS AL PERSONAL AFILIADO AL SME COMO CAJA DE AHORRO
                    With mCONCEPTOS.Item("PGR2")
                        .Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With

                Case 79 'F.O.N.A.C.O.T
                    With mCONCEPTOS.Item("PGR3")
                        .Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select
        Catch ex As Exception
            ' The failure is shown and not rethrown, so the accumulator may be left without this
            ' concept's share.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Settles every deduction-type concept, meaning TipoConcepto "D" compared trimmed and
    ''' upper-cased. A captured deduction takes its first non-zero capture, or 0 when all three are
    ''' zero. An uncaptured deduction goes to fnCALCULaSALDoCONCEPTo with Operacion only when
    ''' AplicaSaldos is set and the concept keeps a balance; otherwise its Total is left as it was.
    ''' Concepts of other types are not touched.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        ElseIf AplicaSaldos Then
                            If .IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                        ' Exento and Gravado are reset to zero for every deduction, whichever
                        ' branch it took, including the captured ones.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            ' Shown and swallowed; deductions handled before the failing one keep their new
            ' totals.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso when the day count from it to now is
    ''' positive, and last year's otherwise. For example, with a hire date of 10 March, on 20 May it
    ''' returns this year's 10 March, and on 5 January it returns last year's. Only the day and
    ''' month of the hire date are used.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim NuevaFecha As String
        Dim FechaEvaluacion As String
        Dim Fecha As Date
        Dim FechaAniversario As Date
        Dim Mes As Integer
        Dim Dia As Integer

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        ' A hire date of 29 February becomes 28 February when the current year is not a leap year,
        ' because 29 February does not exist in that year and the pattern below could not parse
        ' it.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                NuevaFecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                NuevaFecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            NuevaFecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If

        FechaEvaluacion = NuevaFecha

        ' The string is built day/month/year and parsed with that exact pattern, whatever
        ' the current culture.
        Fecha = Date.ParseExact(FechaEvaluacion, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff counts days from this year's anniversary to now. A count above zero means the
        ' date has already passed, so it is the answer.
        If CInt(DateDiff(DateInterval.Day, Fecha, Date.Now)) > 0 Then
            FechaAniversario = Fecha
        Else
            ' Otherwise the same string is built for the previous year, again turning 29 February
            ' into 28 February when that year is not a leap year.
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' Subtraction binds tighter than &, so Date.Now.Year - 1, like Dia - 1, is
                    ' worked out as a number before it is concatenated.
                    NuevaFecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year - 1
                Else
                    NuevaFecha = Dia & "/" & Mes & "/" & Date.Now.Year - 1
                End If
            Else
                NuevaFecha = Dia & "/" & Mes & "/" & Date.Now.Year - 1
            End If

            FechaEvaluacion = NuevaFecha
            FechaAniversario = Date.ParseExact(FechaEvaluacion, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return FechaAniversario

    End Function

    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' When CalcularNomina converts to False, none of the formulas below run and only
            ' c_NO_CALCULADO_INCAPACITADO is called for the worker.
            If CBool(mTRABAJADOR.CalcularNomina) Then
                ' The day counters come first, so their totals are already in mCONCEPTOS before
                ' any perception formula is called.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The seventh-day payment runs only when concept 02 is marked IsVigente. None of
                ' the other perception calls here is guarded that way.
                If mCONCEPTOS.Item("02").IsVigente Then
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
                p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The "N" passed here is the same letter later given as Operacion to
                ' fnAplicaSaldoSyDeducciones.
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Perception, exempt and taxed totals are gathered only after every perception
                ' formula has written its Total. The PERC total then decides whether anything
                ' further runs.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' When PERC is zero or below, no deduction, tax, provision or net-pay step runs,
                ' and those concepts keep the values they held before this call.
                If mCONCEPTOS.Item("PERC").Total > 0 Then
                    ' Deductions are settled from captures or balances before any deduction
                    ' formula runs, with AplicaSaldos True and Operacion "N", so the d_ formulas
                    ' below start from those totals.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Tax table "99" (compared trimmed) selects one of five withholding methods by
                    ' gPARAMS02.ISPTProyectaPeriodo. A value outside 1 to 5 matches no Case, so no
                    ' base tax method runs on that branch. Any other table uses
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 4
                                d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 5
                                d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The adjustments to 51 are called only after the base withholding above, and
                    ' before the remaining deductions.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                    d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Provisions run after all deductions. PERC is then totalled a second time
                    ' together with DEDU, immediately before CHEQ and the two-percent step, which
                    ' come last.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Any exception stops the rest of the chain after the message, and is passed on to the
            ' caller, so the worker is not saved half computed.
            MessageBox.Show("CLS_DRYCLEAN.ProcesarCalculo : " & ex.Message)
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

End Class
