' Computes the totalling and net-pay concepts of a payroll run, each method reading and writing
' the Total, Cap and Exento fields of entries looked up by key in the concept collection it
' receives. The results depend on call order: DEDU and PERC must be totalled before the payment
' split into TARJ, CHEQ or TOTA, and EXEN before its deductible split. The payment method comes
' from the worker's TipoPago, trimmed and upper-cased. Every method catches its own exceptions and
' shows a message box, so a missing key stops that method partway and leaves earlier assignments
' in place while the run goes on.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.PERIODOS
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS.BASADO_EN_FORMULAS

Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO

#Region "Cálculo de Conceptos de Nómina"
    ''' <summary>
    ''' Sums the Total of every concept whose type is "D" and that has Totaliza set, e.g. two such
    ''' deductions of 300 and 450 give DEDU = 750.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Zeroing first keeps repeated runs from piling onto the previous sum; if DEDU is
            ' itself a totalizing "D" concept, it then adds only its own zero.
            mCONCEPTOS("DEDU").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Puts the net amount PERC − DEDU into the one payment concept that matches TipoPago. For
    ''' example, PERC 10,000 and DEDU 2,500 with TipoPago "tarjeta " give TARJ = 7,500, CHEQ = 0 and
    ''' TOTA = 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mConcepto = .Item("PERC").Total - .Item("DEDU").Total
                ' All three are cleared first, so a worker whose payment method changed keeps no
                ' stale amount, and an unrecognised TipoPago leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mConcepto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mConcepto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mConcepto
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same payment split as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step added before it.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mConcepto = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft step runs only when there are deductions; with DEDU = 0, SGIRO
                ' keeps whatever value it had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mConcepto, mPERIODO.Clave.Trim)
                    ' A negative net is stored as a positive overdraft, e.g. PERC 1,000 and DEDU
                    ' 1,300 give a net of −300 and SGIRO = 300. In that case the payment concept
                    ' below also receives −300.
                    If mConcepto < 0 Then
                        Dim mSobreGiro = mConcepto * -1
                        .Item("SGIRO").Total = mSobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mConcepto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mConcepto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mConcepto
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to card or cheque payment; for any other TipoPago, CHEQ1 keeps its previous
    ''' value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Subtracts just the four named concepts rather than DEDU, e.g. PERC 8,000
                    ' minus 100 + 200 + 0 + 50 gives CHEQ1 = 7,650.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets TOTA to PERC − DEDU for cash-paid workers only; for other workers TOTA is not touched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Builds EXEN from the exempt parts of all earnings that have a non-zero total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXENTO As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Concept "49" is counted whatever its type or total. Because the two tests are
                ' joined by Or, a concept that meets both is still added only once.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXENTO += mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = mEXENTO

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage, e.g. EXEN 1,000 with a factor of 30
    ''' gives EXDED 300 and EXNDE 700. With a factor of 0, both targets keep their previous values.
    ''' c_EXEN_EXENTOS_NOMINA_ must run first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mDEDUCIBLE As Double = CDbl(.Item("EXEN").Total * mFACTOR)
                    Dim mNODEDUCIBLE As Double = CDbl(.Item("EXEN").Total) - CDbl(mDEDUCIBLE)
                    .Item("EXDED").Total = mDEDUCIBLE
                    .Item("EXNDE").Total = mNODEDUCIBLE
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only wraps GENERA_PERCEPCION_GRAVADA_ in the message-box error handling used by the other
    ''' methods.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds three accumulators on each call: the payroll-tax amount 2%SN, its base B2%N, and
    ''' the base BIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In mCONCEPTOS
                    ' The surrounding commas match the key against the comma-separated list in
                    ' Conceptos2pSn.
                    Dim Cadena As String = "," & mCONCEPTO.Clave.Trim & ","
                    ' Spaces are stripped from the parameter list and commas are wrapped around
                    ' it, so ",1,5,12," matches key "12" but not "2". InStr returns a non-zero
                    ' position when found, and combined with And against the True conditions the
                    ' expression stays non-zero. _2PorcientoSobreNomina is applied as a
                    ' multiplier, not divided by 100.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Cadena) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza) Then
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mCONCEPTO.Total
                    End If
                    ' BIETU takes every listed concept regardless of type, zero total or Totaliza.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", Cadena) Then
                        .Item("BIETU").Total += mCONCEPTO.Total
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Records the worker's incapacity and absence days as concept totals and zeroes the net
    ''' payment. CHEQ is zeroed for card or cheque; TOTA is zeroed for every other TipoPago,
    ''' including unrecognised ones.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Converts an amount captured in foreign currency and derives concepts 61 and 50 from half of
    ''' it. Nothing happens unless one of the three 01A captures is non-zero.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Capturado As Double

        Try

            With mPERIODO
                Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                Dim DiasTrabajados As Double = .Item("50").Total

                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 is multiplied by the exchange rate, while Cap3 is taken as already
                        ' converted. For example, Cap1 = 100 at TipoCambio 20 gives 01A = 2,000
                        ' and Capturado = 1,000.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        Capturado = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        Capturado = .Item("01A").Total / 2
                    End If
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' When 61 has no capture, it becomes half of 01A minus 65A, e.g. 1,000 −
                        ' 150 = 850. That value is then written back as a captured Cap1 with an
                        ' incidence stored under the worker's key.
                        .Item("61").Total = Capturado - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If .Item("50").Cap1 <> 0 Then
                        ' A captured Cap1 on concept 50 is reduced by CHEQ, overwritten with the
                        ' result and re-stored as an incidence. Otherwise, with no capture at all,
                        ' 50 becomes 61 − CHEQ, e.g. 850 − 300 = 550.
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

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Fills in earnings not yet calculated. Only "P" concepts whose Total is still 0 are touched,
    ''' so earnings already computed keep their totals.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first non-zero capture, trying Cap1, then Cap2,
                    ' then Cap3. An uncaptured concept keeps Total 0 but still has its Exento and
                    ' Gravado reset below.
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
                    End If
                    mCONCEPTO.Exento = 0
                    ' Only concepts of class "NORMAL" count as fully taxable here; any other class
                    ' gets Gravado 0.
                    mCONCEPTO.Gravado = CDbl(IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0))
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part Total − Exento of one concept to PGR1, PGR2 or PGR3, chosen by its
    ''' Reglamento. For example, Total 1,200 and Exento 200 under Reglamento 86 add 1,000 to PGR2.
    ''' Other Reglamento values add nothing. Because it only accumulates, the caller must reset
    ''' these totals before a run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Processes every "D" concept, including ones that already have a total. A captured deduction
    ''' takes its first non-zero capture; otherwise, when AplicaSaldos is set, a balance-managed
    ''' deduction is passed to fnCALCULaSALDoCONCEPTo with the balances and the operation. Each
    ''' deduction ends with Exento and Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, AplicaSaldos As Boolean, Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso relative to today's date. For a hire
    ''' date of 15 March, today 1 July 2024 gives 15/03/2024, while today 1 February 2024 gives
    ''' 15/03/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date

        Dim mMonth As Integer = CInt(FechaIngreso.Month)
        Dim mDay As Integer = CInt(FechaIngreso.Day)
        Dim mFecha As String
        Dim mFechaIngreso As Date

        ' A 29 February hire date falls back to 28 February in a non-leap year, because building
        ' 29/2 in such a year would fail to convert.
        If mMonth = 2 And mDay = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mFecha = CStr(mDay - 1) & "/" & CStr(mMonth) & "/" & Date.Now.Year.ToString
            Else
                mFecha = CStr(mDay) & "/" & CStr(mMonth) & "/" & Date.Now.Year.ToString
            End If
        Else
            mFecha = CStr(mDay) & "/" & CStr(mMonth) & "/" & Date.Now.Year.ToString
        End If

        ' The text is built day first, so Convert.ToDateTime, which follows the current culture,
        ' reads it as intended only under a day-first date format.
        mFechaIngreso = System.Convert.ToDateTime(mFecha)

        ' A positive day count means this year's anniversary has already passed; otherwise the
        ' same day and month of the previous year is built, with the same leap-year fallback.
        If CInt(DateDiff(DateInterval.Day, mFechaIngreso, Date.Now)) > 0 Then
            fnUltimoAniversario = mFechaIngreso
        Else
            If mMonth = 2 And mDay = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    mFecha = CStr(mDay - 1) & "/" & CStr(mMonth) & "/" & CStr(Date.Now.Year - 1)
                Else
                    mFecha = CStr(mDay) & "/" & CStr(mMonth) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mFecha = CStr(mDay) & "/" & CStr(mMonth) & "/" & CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = System.Convert.ToDateTime(mFecha)
        End If

    End Function

End Class
