' Fills in the amounts of a worker's payroll concepts and groups the taxable parts, all by
' changing CLS_CONCEPTO items in the shared concepts collection in place. The percepción, concepto
' and deducción routines each walk the collection and pick one type code, P, C or D. Captured
' values take priority: the first nonzero of Cap1, Cap2 and Cap3 becomes Total.
' fnREGLAMENTO_IMPUESTOS adds one concept's taxable part into the PGR1 to PGR3 totals, so the
' Total and Exento it reads should already be set. Errors are shown in a message box and not
' rethrown, so a failure leaves the concepts partly updated.
Imports Espirit_INVERT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNOTRO : Implements I_FORMULARIO

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_CONCEPTO

            For Each mCON In mCONCEPTOS
                ' InStr returns the 1-based position of the key in the configured IETU list, and
                ' any nonzero position counts as True, so a key that only appears inside a longer
                ' key also matches.
                If InStr(gPARAMS02.ConceptosIETU, mCON.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Public Function c_SOBRESUELDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCPROCESO As CLS_COLLECTION_CONCEPTOS
        Dim mTableEXTRA As DataTable
        Dim mIMPORTE As Double = 0
        Dim mSUELDOyDESCANSO As Double = 0
        Try
            mTableEXTRA = Nothing
            TRABAJADOR = mTRABAJADOR
            CONCPROCESO = mCONCEPTOS
            ' Fetches the worker's remaining overtime ("T") for the company and worker keys. Only
            ' the REMANENTE column of the first row is read.
            mTableEXTRA = CLS_CALCULO.AfectaRemanenteExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, 0, "T")

            If Not (mTableEXTRA Is Nothing) Then
                If mTableEXTRA.Rows.Count > 0 Then
                    ' A DBNull remainder leaves mIMPORTE at 0, which makes SOBRE zero.
                    If Not IsDBNull(mTableEXTRA.Rows(0)("REMANENTE")) Then mIMPORTE = mTableEXTRA.Rows(0)("REMANENTE")
                    ' Paid days are the DVIG, SEPD and DVAC totals minus DAUS. Each key is looked
                    ' up directly, so a missing concept ends up in the Catch.
                    mSUELDOyDESCANSO = CONCPROCESO("DVIG").Total + CONCPROCESO("SEPD").Total + CONCPROCESO("DVAC").Total - CONCPROCESO("DAUS").Total
                    ' The remainder is spread over a seven-day week and multiplied by paid days. A
                    ' remainder of 140 with DVIG 7, SEPD 1, DVAC 0 and DAUS 1 gives 140 / 7 * 7 =
                    ' 140.
                    CONCPROCESO("SOBRE").Cap1 = (mIMPORTE / 7) * mSUELDOyDESCANSO
                    CONCPROCESO("SOBRE").Total = CONCPROCESO("SOBRE").Cap1
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_SOBRESUELDO() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCON As CLS_CONCEPTO
        Try
            For Each mCON In mCONCEPTOS
                ' Only perceptions that have no Total yet are touched, so amounts already computed
                ' elsewhere are kept.
                If mCON.TipoConcepto.Trim.ToUpper = "P" And mCON.Total = 0 Then

                    ' With Cap1 0 and Cap2 250, Total becomes 250. An uncaptured perception keeps
                    ' Total 0.
                    If mCON.Capturado = True Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    End If

                    mCON.Exento = 0
                    ' Only NORMAL concepts are taxable, and nothing is marked exempt here. Exempt
                    ' splits have to come from other logic.
                    mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0)

                End If
            Next
            Exit Sub
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCON As CLS_CONCEPTO
        Try
            For Each mCON In mCONCEPTOS
                ' Type C concepts are filled only when captured and still at zero. They never
                ' count as taxable or exempt.
                If mCON.TipoConcepto.Trim.ToUpper = "C" And mCON.Total = 0 And mCON.Capturado = True Then

                    If mCON.Capturado = True Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    End If

                    mCON.Exento = 0
                    mCON.Gravado = 0

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " & ex.Message)
        End Try
    End Sub

    '**************************************************************************************************************
    'Agrupando los conceptos de impuesto de Nomina y de Gratificaciones
    '**************************************************************************************************************
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The Reglamento code routes the concept's taxable part into one of three
            ' accumulators. Any other code adds nothing.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' The addition accumulates, so calling this twice for the same concept counts
                    ' it twice. A concept with Total 1000 and Exento 300 adds 700.
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message.ToString)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCON As CLS_CONCEPTO
        Try
            For Each mCON In mCONCEPTOS
                ' Deductions are filled whatever their current Total is, so a captured value
                ' always overwrites an earlier amount.
                If mCON.TipoConcepto.Trim.ToUpper = "D" Then

                    If mCON.Capturado = True Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction is computed from the worker's saldos only when
                        ' the caller asks for it and the concept handles a balance. Otherwise it
                        ' keeps its existing Total.
                        If AplicaSaldos Then
                            If mCON.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    mCON.Exento = 0
                    ' Deductions carry no taxable or exempt amount.
                    mCON.Gravado = 0
                End If
            Next

            Exit Sub
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that lies strictly before the current
    ''' day, using this year or the year before.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim strFECHA As String
        Dim Dia, Mes As Integer
        Dim fechaactual As Date

        Dia = FechaIngreso.Day
        Mes = FechaIngreso.Month

        ' A February 29 hire date is moved to February 28 in a non-leap year, because the date
        ' string could not be parsed otherwise.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                strFECHA = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            Else
                strFECHA = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            End If
        Else
            strFECHA = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
        End If

        ' The string is built as day/month/year, so it is parsed with that exact format.
        fechaactual = Date.ParseExact(strFECHA, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff in days counts day boundaries, so an anniversary that falls today gives 0 and
        ' the previous year's date is returned instead.
        If CInt(DateDiff(DateInterval.Day, fechaactual, Date.Now)) > 0 Then
            Return fechaactual
        Else
            ' The same leap-year adjustment is checked against the previous year.
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    strFECHA = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    strFECHA = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                strFECHA = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            End If

            Return Date.ParseExact(strFECHA, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
