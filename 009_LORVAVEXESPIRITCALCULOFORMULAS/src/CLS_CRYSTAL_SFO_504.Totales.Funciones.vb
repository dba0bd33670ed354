' Payroll total formulas for one worker and period, which read and write Total (and sometimes
' Cap1, Capturado and incidencias) on concepts in a shared collection keyed by clave, such as
' PERC, DEDU, CHEQ, TARJ, TOTA and EXEN. The formulas depend on one another through that
' collection: the net-pay functions read DEDU, so c_DEDU_DEDUCCIONES_ must run first;
' c_EXEN_DEDUCIBLE_ reads EXEN written by c_EXEN_EXENTOS_NOMINA_; and c_01A_DIVISAS_EXTRANJERAS_
' reads CHEQ. Each c_ function and protected Sub catches its own exceptions and shows them in a
' MessageBox, so a missing key ends only that step. The Functions are declared without a return
' type and return Nothing; their results exist only as collection values.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.Extenciones

Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO

    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' DEDU is zeroed before summing so that running the formula again does not add onto
            ' the previous total.
            mCONCEPTOS("DEDU").Total = 0
            Dim cnp As CLS_CONCEPTO
            For Each cnp In mCONCEPTOS
                ' Only deduction concepts flagged Totaliza count, e.g. deductions of 100 and 50
                ' with Totaliza plus 30 without give DEDU = 150.
                If cnp.TipoConcepto.Trim = "D" And cnp.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += cnp.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is PERC minus DEDU, e.g. 5000 − 1200 = 3800, and goes to exactly one
                ' payment concept.
                Dim _neto = .Item("PERC").Total - .Item("DEDU").Total

                ' All three payment concepts are cleared first, so only the one that matches
                ' TipoPago holds the net; an unrecognised TipoPago leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' TipoPago is trimmed and upper-cased, so the match ignores case and surrounding
                ' spaces.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = _neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = _neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = _neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim _neto = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft step runs only when DEDU is nonzero; SGIRO receives the absolute
                ' value of a negative net (net −300 gives SGIRO 300) and 0 otherwise, and stays
                ' untouched when DEDU is zero.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, _neto, mPERIODO.Clave.Trim)
                    If _neto < 0 Then
                        Dim _nvo_neto = _neto * (-1)
                        .Item("SGIRO").Total = _nvo_neto
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The net is assigned even when negative, so with a net of −300 a card worker gets
                ' TARJ = −300.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = _neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = _neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = _neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' CHEQ1 is computed only for card or cheque payment and subtracts concepts 51, 59, 65
            ' and REDO from PERC instead of using DEDU; for other payment types its previous value
            ' stays.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    ' Only cash workers get TOTA written here; for anyone else it keeps whatever
                    ' value it already had.
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cnp As CLS_CONCEPTO
            Dim _exento As Double = 0
            For Each cnp In mCONCEPTOS
                ' And binds tighter than Or, so the test is (perception with nonzero Total) Or
                ' clave "49"; concept 49 adds its Exento whatever its type or total.
                If cnp.TipoConcepto.Trim = "P" And cnp.Total <> 0 Or cnp.Clave.Trim = "49" Then
                    _exento += cnp.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = _exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is read as a percentage: with EXEN 1000 and factor 30, EXDED =
                ' 300 and EXNDE = 700; a zero factor leaves both unchanged.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim _factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim _deducible As Double = .Item("EXEN").Total * _factor
                    Dim _no_deducible As Double = .Item("EXEN").Total - _deducible
                    .Item("EXDED").Total = _deducible
                    .Item("EXNDE").Total = _no_deducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable-perception computation lives entirely in MOD_FUNCIONES; this wrapper
            ' only adds the error message.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three concepts are accumulated with += below, so they must start at zero on each
            ' run.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            Dim cnp As CLS_CONCEPTO
            Dim _listaSn As String

            For Each cnp In mCONCEPTOS
                ' The trailing comma means the clave must be followed by a separator in the list,
                ' so clave "1" does not match a list entry "15".
                _listaSn = cnp.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as a match; with a
                ' rate of 0.02, a perception of 2000 adds 40 to 2%SN and 2000 to B2%N.
                If InStr(gPARAMS02.Conceptos2pSn, _listaSn) And cnp.TipoConcepto.Trim = "P" And cnp.Total <> 0 And cnp.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += (cnp.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += cnp.Total
                End If
                ' The IETU base uses the bare clave with no type, total or Totaliza filter, so any
                ' concept whose clave appears anywhere inside ConceptosIETU is added.
                If InStr(gPARAMS02.ConceptosIETU, cnp.Clave.Trim) Then
                    mCONCEPTOS("BIETU").Total += cnp.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The day counts are copied from the worker record into concepts.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' A worker who is not calculated gets the payment concept for their pay type zeroed;
            ' any type other than card or cheque clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim _diasMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim _difCalculo As Double
                Dim _politica = mCONCEPTOS("50").Total

                With mCONCEPTOS
                    ' Each test parses as (CapN = 0) = False, i.e. CapN <> 0, so the block runs
                    ' when any capture of 01A is nonzero.
                    If .Item("01A").Cap1 = 0 = False Or .Item("01A").Cap2 = 0 = False Or .Item("01A").Cap3 = 0 = False Then
                        ' Cap1 is taken as a foreign amount converted at TipoCambio, and Cap3 as
                        ' an amount already in pesos, e.g. Cap1 100 at 20 gives Total 2000 and
                        ' _difCalculo 1000; with only Cap2 set, neither branch writes and
                        ' _difCalculo stays 0.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            _difCalculo = .Item("01A").Total / 2
                        Else
                            If .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                _difCalculo = .Item("01A").Total / 2
                            End If
                        End If

                        ' The first nonzero capture of concept 61 wins; otherwise half of 01A
                        ' minus 65A is used (1000 − 150 = 850), stored back in Cap1 and saved as
                        ' an incidencia so later runs take the Cap1 branch.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            '--> Se agrego porque nunca arroja la 5a quincena 500 porque la diferencia queda en $ pesos
                            .Item("61").Total = _difCalculo - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' CHEQ must already hold its value, because concept 50 is reduced by it:
                        ' Cap1 850 with CHEQ 300 becomes 550, and that reduced amount is written
                        ' back to Cap1 and saved as an incidencia.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        Else
                            If .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            Else
                                If .Item("50").Cap3 <> 0 Then
                                    .Item("50").Total = .Item("50").Cap3
                                Else
                                    ' With no capture of 50, it is derived from concept 61 minus
                                    ' CHEQ and stored as a captured incidencia in the same way.
                                    .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                    .Item("50").Total = .Item("50").Cap1
                                    .Item("50").Capturado = True
                                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cnp As CLS_CONCEPTO
            For Each cnp In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, cnp.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only perceptions whose Total is still zero are touched; captured ones take their first
    ''' nonzero capture, and every such perception gets Exento reset to 0 and Gravado set to Total
    ''' only when ClaseCon is exactly "NORMAL" (case-sensitive, unlike the type test).
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim cnp As CLS_CONCEPTO
            For Each cnp In mCONCEPTOS
                If cnp.TipoConcepto.Trim.ToUpper = "P" And cnp.Total = 0 Then
                    If cnp.Capturado = True Then
                        If cnp.Cap1 <> 0 Then
                            cnp.Total = cnp.Cap1
                        ElseIf cnp.Cap2 <> 0 Then
                            cnp.Total = cnp.Cap2
                        ElseIf cnp.Cap3 <> 0 Then
                            cnp.Total = cnp.Cap3
                        Else
                            cnp.Total = 0
                        End If
                    End If
                    cnp.Exento = 0
                    cnp.Gravado = IIf(cnp.ClaseCon = "NORMAL", cnp.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reglamento 80, 86 and 79 add the taxable part Total − Exento to PGR1, PGR2 and PGR3
    ''' respectively (Total 1000, Exento 400 under 86 adds 600 to PGR2); other values add nothing.
    ''' The targets are not cleared here, so the caller must zero them first.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every deduction is processed whatever its current Total: a captured one takes its first
    ''' nonzero capture or 0, an uncaptured one is recalculated from saldos only when AplicaSaldos
    ''' and IsManejaSaldo are both set, and any other keeps its Total. Exento and Gravado are always
    ''' zeroed for deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim cnp As CLS_CONCEPTO
            For Each cnp In mCONCEPTOS
                If cnp.TipoConcepto.Trim.ToUpper = "D" Then
                    If cnp.Capturado = True Then
                        If cnp.Cap1 <> 0 Then
                            cnp.Total = cnp.Cap1
                        ElseIf cnp.Cap2 <> 0 Then
                            cnp.Total = cnp.Cap2
                        ElseIf cnp.Cap3 <> 0 Then
                            cnp.Total = cnp.Cap3
                        Else
                            cnp.Total = 0
                        End If
                    Else
                        If AplicaSaldos = True Then
                            If cnp.IsManejaSaldo = True Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(cnp, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    cnp.Exento = 0
                    cnp.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today. The date is built
    ''' as a day/month/year string and parsed by Convert.ToDateTime, so the result relies on the
    ''' current culture reading the day first. A 29 February date becomes the 28th in non-leap
    ''' years.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim xMes As Integer = FechaIngreso.Month
        Dim xDia As Integer = FechaIngreso.Day
        Dim xFecha As String
        If xMes = 2 And xDia = 29 Then
            If DateTime.IsLeapYear(Now.Year) = False Then
                xFecha = (xDia - 1) & "/" & xMes & "/" & Now.Year.ToString
            Else
                xFecha = xDia & "/" & xMes & "/" & Now.Year.ToString
            End If
        Else
            xFecha = xDia & "/" & xMes & "/" & Now.Year.ToString
        End If

        Dim dFechaIngreso As Date = Convert.ToDateTime(xFecha)
        ' DateDiff by day counts calendar-day boundaries up to Now, so an anniversary falling
        ' today gives 0 and takes the previous-year branch: a hire day in March returns this
        ' year's date when run in June, but last year's when run on or before that day.
        Dim iDias As Integer = DateDiff(DateInterval.Day, dFechaIngreso, Now)
        If iDias > 0 Then
            Return dFechaIngreso
        Else
            '--> Checo si el anio anterior
            If xMes = 2 And xDia = 29 Then
                If DateTime.IsLeapYear(Now.Year - 1) = False Then
                    xFecha = (xDia - 1) & "/" & xMes & "/" & (Now.Year - 1).ToString
                Else
                    xFecha = xDia & "/" & xMes & "/" & (Now.Year - 1).ToString
                End If
            Else
                xFecha = xDia & "/" & xMes & "/" & (Now.Year - 1).ToString
            End If
            dFechaIngreso = Convert.ToDateTime(xFecha)
            Return dFechaIngreso
        End If
    End Function

End Class
