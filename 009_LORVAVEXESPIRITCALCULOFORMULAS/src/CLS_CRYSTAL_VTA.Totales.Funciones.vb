' Payroll total formulas that read and write entries of a concept collection looked up by key,
' such as PERC, DEDU, CHEQ or EXEN. Most c_ functions derive one or more totals from totals that
' other formulas have already filled in, so the order of calls matters: DEDU must be summed before
' the payment functions subtract it, and EXEN must be set before c_EXEN_DEDUCIBLE_ splits it.
' Every routine catches its own exceptions and shows them in a message box without rethrowing, so
' later formulas still run on whatever totals are left. The c_ functions declare no return type
' and assign no result, so each returns Nothing. The fnAplica routines load perception and
' deduction totals from captured values before the formulas run, and fnUltimoAniversario computes
' the most recent anniversary of a date.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every concept of type D that has Totaliza set. For
    ''' example, D concepts of 100 and 50 with Totaliza, plus a D concept of 30 without it, give
    ''' DEDU = 150.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so DEDU must already be computed. All three payment totals are
    ''' zeroed first, and only the one that matches TipoPago (trimmed, case-insensitive) receives
    ''' the net. For example, PERC 1000, DEDU 150 and TipoPago "cheque" give CHEQ = 850 with TARJ
    ''' and TOTA at 0. Any other TipoPago leaves all three at 0.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPercepcion As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mPercepcion
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mPercepcion
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mPercepcion
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does the same as c_CHEQ_NOMINA_ELECTRONICA_ but also records an overdraft.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim mPercepcion As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft step runs only when DEDU is nonzero, and then CreaSobreGiro is
                ' called whatever the sign of the net. SGIRO is the negated net when the net is
                ' negative and 0 otherwise. For example, PERC 500 and DEDU 700 give SGIRO = 200.
                ' The payment total still receives -200. When DEDU is 0, SGIRO keeps its previous
                ' value.
                If .Item("DEDU").Total <> 0 Then
                    Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPercepcion, mPERIODO.Clave.Trim)
                    If mPercepcion < 0 Then
                        Dim mNegativo As Double
                        mNegativo = mPercepcion * -1

                        .Item("SGIRO").Total = mNegativo
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mPercepcion
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mPercepcion
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mPercepcion
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to card or cheque pay. CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and
    ''' REDO. For example, 1000 - (100 + 50 + 0 + 25) = 825. For other pay types, CHEQ1 is not reset
    ''' and keeps its earlier value.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' For cash pay only, TOTA is set to PERC minus DEDU. For other types it is left untouched,
    ''' unlike in the electronic variants, which zero it.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Accumulates into a local variable, so EXEN is fully replaced on each run. A concept
    ''' contributes its Exento when it is type P with a nonzero total. Concept 49 always
    ''' contributes, whatever its type or total.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mExento As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mExento = mExento + mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = mExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage. For example, a factor of 30 and EXEN of
    ''' 1000 give EXDED = 300 and EXNDE = 700. When the factor is 0, both keep their previous
    ''' values. This must run after c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactorSub As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mExentoDeducible As Double = .Item("EXEN").Total * mFactorSub
                    Dim mExentoNodeducible As Double = .Item("EXEN").Total - mExentoDeducible
                    .Item("EXDED").Total = mExentoDeducible
                    .Item("EXNDE").Total = mExentoNodeducible
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only delegates to GENERA_PERCEPCION_GRAVADA_, so any exception it raises is reported under
    ''' this function's name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The three accumulators are reset first, so each run recomputes them from the current concept
    ''' totals. 2%SN adds each qualifying total multiplied by _2PorcientoSobreNomina as stored, and
    ''' B2%N adds the same totals unscaled as the base. Spaces are removed from the configured lists
    ''' and the lists are wrapped in commas. With the list "01, 02", the key "01" matches but the
    ''' key "1" does not.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mConcepto As CLS_CONCEPTO
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0

                .Item("BIETU").Total = 0

                For Each mConcepto In mCONCEPTOS
                    Dim mClaveIT As String = "," & mConcepto.Clave.Trim & ","
                    ' InStr returns a position, and bitwise And with the Boolean tests (True is
                    ' -1) stays nonzero only when every test holds. A key matches only as a whole
                    ' comma-separated entry of Conceptos2pSn.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mClaveIT) And mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0 And mConcepto.Totaliza) Then
                        .Item("2%SN").Total += mConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mConcepto.Total
                    End If
                    ' BIETU takes any concept type whose key is a whole comma-separated entry of
                    ' ConceptosIETU, with no P or Totaliza check.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mConcepto.Clave.Trim & ",") Then
                        .Item("BIETU").Total += mConcepto.Total
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

  
    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS. Card and cheque
    ''' workers get CHEQ zeroed. Every other pay type, including an unrecognised one, gets TOTA
    ''' zeroed.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                Dim mDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    Dim mTotalDeduccion As Double = 0
                    Dim mNetoCategoria As Double

                    mTotalDeduccion = .Item("50").Total

                    ' Runs only when 01A has some captured value. Cap1 has priority and is
                    ' converted by TipoCambio. Otherwise Cap3 is used as is. When only Cap2 is
                    ' set, neither branch assigns, so 01A keeps its total and mNetoCategoria stays
                    ' 0. Half of the 01A total becomes mNetoCategoria.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            mNetoCategoria = .Item("01A").Total / 2
                        Else
                            If .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                mNetoCategoria = .Item("01A").Total / 2
                            End If
                        End If

                        ' A captured 61 takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise
                        ' 61 = mNetoCategoria - 65A. For example, Cap1 100 at a rate of 20 gives
                        ' 01A = 2000, net 1000, and with 65A = 300, 61 = 700.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3

                        Else

                            .Item("61").Total = mNetoCategoria - .Item("65A").Total

                            ' The computed 61 is written back as Cap1 and marked captured, and an
                            ' incidence is inserted, so a later run takes the Cap1 branch and
                            ' keeps this value.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            Call .Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                        End If


                        ' When Cap1 is set, CHEQ is subtracted from Cap1 and the result is stored
                        ' back and persisted, so each run that reaches here lowers Cap1 by CHEQ
                        ' again.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1

                            .Item("50").Capturado = True
                            Call .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With no capture, 50 = 61 - CHEQ. For example, 700 - 200 = 500,
                            ' stored as Cap1, so the next run enters the Cap1 branch.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1

                            .Item("50").Capturado = True
                            Call .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Handles only type P concepts whose total is still 0. Concepts that already have a total are
    ''' skipped entirely. A captured concept takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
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


                    ' For every zero-total perception, captured or not, Exento is reset and
                    ' Gravado is set to the full total only when ClaseCon is "NORMAL". Exemptions
                    ' must therefore be computed after this step.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or
    ''' 79; other values add nothing. For example, Total 1000, Exento 300 and Reglamento 86 add 700
    ''' to PGR2. Because it only accumulates, the caller must reset these totals before use.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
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
    ''' Unlike perceptions, every D concept is processed whatever its current total, so captured
    ''' values overwrite it. Uncaptured deductions are recalculated from balances only when
    ''' AplicaSaldos is set and the concept manages a balance; otherwise their total stays
    ''' unchanged. Exento and Gravado are zeroed for all deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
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
                            Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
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
    ''' Returns the anniversary of FechaIngreso in the current year when DIAS is positive, and
    ''' otherwise in the previous year. A 29 February date becomes 28 February in a non-leap year.
    ''' For example, with a date of 15 March, a run in June returns this year's 15 March and a run
    ''' in January returns last year's.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim Dia As Integer
        Dim Mes As Integer

        Dim Mfec As DateTime
        Dim fecNacimientoString As String


        Mes = Month(FechaIngreso)
        Dia = Microsoft.VisualBasic.DateAndTime.Day(FechaIngreso)
        If Mes = 2 And Dia = 29 Then
            If Not (DateTime.IsLeapYear(DateTime.Now.Year)) Then
                fecNacimientoString = CStr(Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year.ToString
            Else
                fecNacimientoString = CStr(Dia) & "/" & Mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            fecNacimientoString = CStr(Dia) & "/" & Mes & "/" & DateTime.Now.Year.ToString
        End If
        ' The string is built as day/month/year, and ParseExact reads it in that order.
        Mfec = DateTime.ParseExact(fecNacimientoString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim DIAS As Integer
        ' Counts days from this year's anniversary to now. A zero or negative count means the
        ' anniversary has not yet passed, so the previous year is used.
        DIAS = DateDiff(DateInterval.Day, Mfec, DateTime.Now)

        If DIAS > 0 Then
            fnUltimoAniversario = Mfec
        Else
            If Mes = 2 And Dia = 29 Then
                ' The leap-year test is repeated for the previous year, since that year may differ
                ' from the current one.
                If Not (DateTime.IsLeapYear(DateTime.Now.Year - 1)) Then
                    fecNacimientoString = CStr(Dia - 1) & "/" & Mes & "/" & (DateTime.Now.Year - 1)
                Else
                    fecNacimientoString = CStr(Dia) & "/" & Mes & "/" & (DateTime.Now.Year - 1)
                End If
            Else
                fecNacimientoString = CStr(Dia) & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            End If
            Mfec = DateTime.ParseExact(fecNacimientoString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            fnUltimoAniversario = Mfec
        End If

    End Function

End Class
