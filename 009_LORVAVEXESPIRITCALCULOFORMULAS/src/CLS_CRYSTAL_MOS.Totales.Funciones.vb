' Computes the summary concepts of a payroll run on the shared concept collection: deductions
' total, net pay split by payment type, overdraft, exempt and deductible amounts, payroll-tax and
' IETU bases, and foreign-currency payments. Every formula reads totals that earlier formulas left
' in the same collection, so call order matters: DEDU must be summed before net pay is split, and
' EXEN before its deductible share. The supporting routines load captured amounts into perception
' and deduction concepts and route taxable amounts into the PGR buckets. Each formula catches its
' own errors and shows a message box, so a failure leaves only the totals written before it.
Imports LORVAVEX.ESPIRIT
Imports System.Globalization

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO


    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Resets DEDU and then sums every deduction marked Totaliza, so calling it twice does
            ' not double the total.
            Dim Concepto As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto In mCONCEPTOS
                ' Compares the trimmed type exactly, so a lowercase "d" is not counted here.
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is perceptions minus deductions, placed in the bucket for the worker's payment type
    ''' after all three buckets are cleared.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Disponible As Double

                ' Reads PERC and DEDU as they are now, so both must already be computed for this
                ' worker.
                Disponible = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0


                ' The payment type is trimmed and upper-cased, so "tarjeta " matches; any other
                ' type leaves all three buckets at zero.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Disponible

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Disponible

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Disponible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as the version above, plus an overdraft record whenever there are any deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Disponible As Double

                Disponible = .Item("PERC").Total - .Item("DEDU").Total

                ' With no deductions no overdraft is created, and SGIRO keeps whatever value it
                ' already had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Disponible, mPERIODO.Clave.Trim)
                    ' Example: PERC 1000 and DEDU 1200 give Disponible -200, so SGIRO becomes 200
                    ' while the payment bucket below still receives -200.
                    If Disponible < 0 Then
                        Dim Sobregiro As Double
                        Sobregiro = Disponible * -1
                        .Item("SGIRO").Total = Sobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Disponible

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Disponible

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Disponible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payers, CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO; for any
    ''' other type CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payers get TOTA here; for other types TOTA is not touched, not cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim Exentos As Double

            Exentos = 0
            ' Adds the exempt part of each perception with a nonzero total, plus concept 49's
            ' exempt part whatever its type or total.
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) Or Concepto.Clave.Trim = "49" Then
                    Exentos += Concepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim Aux As Double
                ' A zero factor skips the split and leaves EXDED and EXNDE unchanged.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' FactorSubcidio is a percentage: with 40 and EXEN 500, EXDED is 200 and EXNDE
                    ' is 300, so the two always add up to EXEN.
                    Aux = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = (.Item("EXEN").Total * Aux)
                    Dim NODeducible As Double = (.Item("EXEN").Total - Deducible)
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NODeducible
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim ClaveConcepto As String
            ' All three accumulators are reset first because the loop only adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each Concepto In mCONCEPTOS
                ' A trailing comma is appended to the key and a leading comma to the list, so key
                ' 1 matches an entry 1 but not an entry 10; spaces in the configured list are
                ' removed first.
                ClaveConcepto = Concepto.Clave.Trim + ","
                ' The InStr position is combined with And, so any nonzero position counts as found
                ' provided the other three conditions hold.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ClaveConcepto) And _
                    Concepto.TipoConcepto.Trim = "P" And _
                    Concepto.Total <> 0 And _
                    Concepto.Totaliza) Then
                    ' The configured rate is multiplied directly, with no division by 100, so it
                    ' must be stored as a fraction.
                    mCONCEPTOS.Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += Concepto.Total
                End If
                ' The IETU base matches the whole key within the comma-separated list and
                ' ignores type, Totaliza and zero totals.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's disability and absence days into their concepts and zeroes the payout:
    ''' CHEQ for card or cheque payers, TOTA for everyone else.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim DiasPeriodo As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                Dim SALA As Double = mCONCEPTOS.Item("50").Total
                Dim VTOT As Double
                With mCONCEPTOS
                    ' Runs only when concept 01A has some captured amount; otherwise 61 and 50 are
                    ' left as they are.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        ' Cap1 is a foreign amount converted at the exchange rate; Cap3 is already
                        ' local. With only Cap2 set, 01A keeps its total and VTOT stays zero.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            VTOT = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            VTOT = .Item("01A").Total / 2
                        End If
                        ' For 61 a captured value wins in the order Cap1, Cap2, Cap3; otherwise it
                        ' is half of 01A minus 65A.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Example: Cap1 100 at exchange rate 20 gives 01A 2000, VTOT 1000, and
                            ' with 65A at 300 concept 61 becomes 700.
                            .Item("61").Total = VTOT - .Item("65A").Total
                            ' The derived amount is saved as a capture and recorded as an
                            ' incident, so later runs find Cap1 set and reuse it.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' CHEQ must already hold this run's value. A captured Cap1 is itself
                        ' reduced by CHEQ and rewritten, so each call lowers the stored capture
                        ' again.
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
                            ' Continuing the example, with CHEQ 200 concept 50 becomes 700 - 200 =
                            ' 500 and is recorded as a capture.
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
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) <> 0 Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#Region " FUNCIONES DE APOYO "
    ''' <summary>
    ''' For each perception whose total is still zero, takes the first nonzero captured amount in
    ''' the order Cap1, Cap2, Cap3. Exempt is then reset and the whole total counts as taxable only
    ''' for class NORMAL.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS
                ' Perceptions that already have a total are skipped entirely, so their exempt and
                ' taxable parts are not reset.
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part (total minus exempt) to PGR1, PGR2 or PGR3 according to the concept's
    ''' tax rule number; any other rule adds nothing. The buckets only accumulate, so they must be
    ''' reset before the first concept of a run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 'PERCEPCIONES GRAVADAS
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every deduction is recomputed: captured ones take the first nonzero of Cap1, Cap2, Cap3, or
    ''' zero. Uncaptured balance-tracked ones go through fnCALCULaSALDoCONCEPTo only when
    ''' AplicaSaldos is set.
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
            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are cleared for
                    ' every deduction.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that is strictly before now, trying the
    ''' current year first and then the previous one.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Dia As Integer
        Dim Mes As Integer
        Dim Aniv As String
        Dim DiasTranscurridos As Integer
        Dim AniversarioCorto As Date
        Dim AniversarioLargo As Date
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        'Codigo para generar el ultimo o penultimo aniversario de la fecha de ingreso
        If Mes = 2 And Dia = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                Aniv = Dia - 1 & "/" & Mes & "/" & DateTime.Now.Year.ToString()
            Else
                Aniv = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString()

            End If
        Else
            Aniv = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString()

        End If

        ' The text is day/month/year and is parsed in that order whatever the current culture.
        AniversarioLargo = DateTime.ParseExact(Aniv, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' The anniversary is at midnight and Now carries the time of day, so an anniversary
        ' falling today gives a count of zero and falls through to the previous year.
        DiasTranscurridos = DateDiff(DateInterval.Day, AniversarioLargo, DateTime.Now)

        If DiasTranscurridos > 0 Then
            AniversarioCorto = AniversarioLargo
        Else
            ' Example: with a hire day in March and today in January, this year's March date is
            ' still ahead, so last year's March date is returned.
            If Mes = 2 And Dia = 29 Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    Aniv = Dia - 1 & "/" & Mes & "/" & (DateTime.Now.Year - 1)

                Else
                    Aniv = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1)

                End If
            Else
                Aniv = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1)

            End If
            AniversarioCorto = DateTime.ParseExact(Aniv, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If

        Return AniversarioCorto
    End Function


End Class
