' Computes payroll totals into one shared concept collection: each formula reads and overwrites
' the Total of concepts looked up by key (such as "PERC", "DEDU", "CHEQ", "TOTA", "TARJ") in
' mCONCEPTOS, so results depend on call order; for example, "DEDU" must be summed before any
' net-pay split subtracts it from "PERC". The formulas never assign a return value, and they catch
' every exception and show it in a message box, so a missing key stops that formula without
' stopping the caller. The general routines fill perception and deduction totals from captured
' values, add taxable amounts into bases chosen by a regulation number, and find the last work
' anniversary. Global parameters come from gPARAMS02.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports DALC.ConnectionBase
Imports EncuadreNomina = LORVAVEX.ESPIRIT.Calculo.Utilerias.EncuadreNomina

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

#Region "FUNCIONES DE FORMULARIOS DE CONFIGURACION DE CONCEPTOS"

    ''' <summary>
    ''' Rebuilds "DEDU" as the sum of every concept whose trimmed TipoConcepto is exactly "D" and
    ''' whose Totaliza flag is set; the reset to zero first keeps repeated runs from accumulating.
    ''' Example: deductions of 100 and 50 plus one of 30 with Totaliza off give DEDU = 150. The
    ''' comparison is case-sensitive here, unlike fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim = "D" And C.Totaliza Then
                    mCONCEPTOS("DEDU").Total += C.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU. All three payout concepts are cleared, and the net goes into
    ''' exactly one of them, chosen by the trimmed, upper-cased TipoPago: TARJETA to TARJ, CHEQUE to
    ''' CHEQ, EFECTIVO to TOTA. Any other pay type leaves all three at zero. Example: PERC 5000,
    ''' DEDU 1200, CHEQUE gives CHEQ = 3800. A negative net is stored as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim NETO As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, but it also records an overdraw when there are
    ''' deductions. CreaSobreGiro receives the worker key, the period's current sequence, the signed
    ''' net and the period key. SGIRO holds the shortfall as a positive amount, or zero when the net
    ''' is not negative.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim NETO As Double = .Item("PERC").Total - .Item("DEDU").Total

                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NETO, mPERIODO.Clave.Trim)
                    ' Example: PERC 1000 and DEDU 1300 give NETO = -300, so SGIRO = 300. The
                    ' payout concept below still receives -300. When DEDU is zero, SGIRO keeps
                    ' whatever value it had.
                    If NETO < 0 Then
                        Dim Importe As Double = NETO * (-1)
                        .Item("SGIRO").Total = Importe
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for card or check workers: CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO.
    ''' Example: PERC 8000 with 500, 200, 300 and 0 gives CHEQ1 = 7000. For cash workers, CHEQ1 is
    ''' left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU, only for EFECTIVO workers. Unlike the electronic-payroll
    ''' formulas, it clears nothing, so TARJ and CHEQ keep their values.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
                
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds EXEN as the sum of Exento over the selected concepts, overwriting the earlier value
    ''' instead of adding to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C As CLS_CONCEPTO
            Dim Total As Double = 0
            For Each C In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (perception with a nonzero Total) or
                ' key "49". Concept 49 is therefore always counted, whatever its type or Total.
                If C.TipoConcepto.Trim = "P" And C.Total <> 0 Or C.Clave.Trim = "49" Then
                    Total += C.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible share, EXEN times FactorSubcidio/100, and the remainder.
    ''' Example: EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700. When the factor is zero,
    ''' both targets keep their earlier values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXENTO_DED As Double = .Item("EXEN").Total * FACTOR
                    Dim EXENTO_NDED As Double = .Item("EXEN").Total - EXENTO_DED

                    .Item("EXDED").Total = EXENTO_DED
                    .Item("EXNDE").Total = EXENTO_NDED
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the taxable-perception calculation to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_ and
    ''' only adds the message-box error handling around it.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets three accumulators and fills them in one pass over all concepts. "2%SN" and "B2%N"
    ''' use the comma-separated list in Conceptos2pSn, and "BIETU" uses ConceptosIETU; spaces are
    ''' removed from both lists before matching.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim C As CLS_CONCEPTO
                Dim CC As String
                mCONCEPTOS("2%SN").Total = 0
                mCONCEPTOS("B2%N").Total = 0
                mCONCEPTOS("BIETU").Total = 0
                For Each C In mCONCEPTOS
                    CC = C.Clave.Trim & ","
                    ' InStr returns the match position, or 0 when there is none; combined by
                    ' bitwise And with the True (-1) comparisons, a nonzero position stays
                    ' nonzero. A comma is put before the list and after the key, so key 5 does not
                    ' match 51. Example: Total 10000 with a stored rate of 0.02 adds 200 to 2%SN
                    ' and 10000 to B2%N.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CC) And C.TipoConcepto.Trim = "P" And C.Total <> 0 And C.Totaliza Then
                        mCONCEPTOS("2%SN").Total += (C.Total * gPARAMS02._2PorcientoSobreNomina)
                        mCONCEPTOS("B2%N").Total += C.Total
                    End If
                    ' Here commas wrap both the list and the key, and type, Total and Totaliza are
                    ' not checked, so any listed concept adds its Total to BIETU.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & C.Clave.Trim & ",") Then
                        mCONCEPTOS("BIETU").Total += C.Total
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes the
    ''' payout concept: card and check workers share CHEQ here, and every other pay type, including
    ''' unknown ones, clears TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when concept 01A has any captured amount. The order matters, because 61 depends on
    ''' 01A and 65A, and 50 depends on 61 and CHEQ, so CHEQ must already hold its final value.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DEC_MES As Double = .Item("50").Total
                    Dim DEC_QNA As Double
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        ' Cap1 is converted with the TipoCambio exchange rate, while Cap3 is used
                        ' as it is. Example: Cap1 1000 at rate 20 gives 01A = 20000 and DEC_QNA =
                        ' 10000. With only Cap2 set, 01A is not recalculated and DEC_QNA stays 0.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            DEC_QNA = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            DEC_QNA = .Item("01A").Total / 2
                        End If

                        ' A captured 61 value wins in Cap1, Cap2, Cap3 order. Otherwise 61 is
                        ' derived as half of 01A minus 65A (10000 - 2000 = 8000 in the example),
                        ' written back as a captured Cap1, and saved as an incidence for the
                        ' worker.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            .Item("61").Total = DEC_QNA - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' With Cap1 captured, CHEQ is subtracted from Cap1 itself and the result
                        ' is saved back as the incidence. Without any capture, 50 is derived as 61
                        ' minus CHEQ (8000 - 3000 = 5000 in the example) and saved the same way.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim P As CLS_CONCEPTO
            For Each P In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, P.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FUNCIONES GENERALES"

    ''' <summary>
    ''' For every perception (type "P", case-insensitive) whose Total is still zero, a captured
    ''' concept takes the first nonzero of Cap1, Cap2, Cap3. Example: Cap1 0 and Cap2 500 give Total
    ''' 500. Perceptions that already have a nonzero Total are skipped entirely and keep their
    ''' exempt/taxable split.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal Operacion As String)
        Try

            Dim C As CLS_CONCEPTO
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim.ToUpper = "P" And C.Total = 0 Then
                    If C.Capturado Then
                        If C.Cap1 <> 0 Then
                            C.Total = C.Cap1
                        ElseIf C.Cap2 <> 0 Then
                            C.Total = C.Cap2
                        ElseIf C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    End If
                    ' Exento is reset and the whole Total counts as taxable only for ClaseCon
                    ' "NORMAL"; any other class gets Gravado 0.
                    C.Exento = 0
                    C.Gravado = IIf(C.ClaseCon = "NORMAL", C.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 for
    ''' Reglamento 80, 86 or 79; other values add nothing. Example: Total 1000, Exento 300,
    ''' Reglamento 86 add 700 to PGR2. The bases only accumulate, because nothing here resets them.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 86
                        .Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 79
                        .Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every deduction (type "D", case-insensitive), whatever its current Total, so a
    ''' captured Cap value always overrides an earlier Total. A captured concept with all three Cap
    ''' values at zero ends at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal AplicaSaldos As Boolean, _
                                            ByVal Operacion As String)
        Try
            Dim C As CLS_CONCEPTO
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim.ToUpper = "D" Then
                    If C.Capturado Then
                        If C.Cap1 <> 0 Then
                            C.Total = C.Cap1
                        ElseIf C.Cap2 <> 0 Then
                            C.Total = C.Cap2
                        ElseIf C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions are recalculated from balances only when the
                        ' caller asks for it (AplicaSaldos) and the concept handles a balance. The
                        ' Operacion string is passed on to fnCALCULaSALDoCONCEPTo unchanged.
                        If AplicaSaldos = True Then
                            If C.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(C, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    C.Exento = 0
                    C.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that lies strictly before today. It
    ''' first builds this year's date from the hire day and month, moving a 29 February hire to the
    ''' 28th when the current year is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FIE As Date
        Dim FAC As Date
        Dim Ingreso As String

        Dim MES As Integer = FechaIngreso.Month
        Dim DIA As Integer = FechaIngreso.Day
        If MES = 2 And DIA = 29 Then
            If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                Ingreso = CStr(DIA - 1) & "/" & CStr(MES) & "/" & System.DateTime.Now.Year.ToString
            Else
                Ingreso = CStr(DIA) & "/" & CStr(MES) & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            Ingreso = CStr(DIA) & "/" & CStr(MES) & "/" & System.DateTime.Now.Year.ToString
        End If

        ' The string is built as day/month/year and parsed with that exact format, whatever the
        ' current culture.
        FIE = DateTime.ParseExact(Ingreso, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' FIE is at midnight, so the day difference is positive only from the day after this
        ' year's anniversary onward. Example: for a hire on 10 March, a run in June returns this
        ' year's 10 March, while a run in February, or on 10 March itself, falls to last year's
        ' date.
        If CInt(DateDiff(DateInterval.Day, FIE, System.DateTime.Now)) > 0 Then
            FAC = FIE
        Else
            ' The previous year's date is built the same way, again moving 29 February to the 28th
            ' when that year is not a leap year.
            If MES = 2 And DIA = 29 Then
                If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    Ingreso = CStr(DIA - 1) & "/" & CStr(MES) & "/" & CStr(System.DateTime.Now.Year - 1)
                Else
                    Ingreso = CStr(DIA) & "/" & CStr(MES) & "/" & CStr(System.DateTime.Now.Year - 1)
                End If
            Else
                Ingreso = CStr(DIA) & "/" & CStr(MES) & "/" & CStr(System.DateTime.Now.Year - 1)
            End If

            FAC = DateTime.ParseExact(Ingreso, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return FAC
    End Function

#End Region

End Class
