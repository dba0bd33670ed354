' Works out the summary concepts of one worker's payroll run by reading and overwriting the Total
' of entries looked up by key in the concept collection; the c_ functions return no value and
' leave their results in that collection. Several of them read what others write: deductions feed
' the net pay, exempt amounts feed their split, and the foreign-currency routine reads the cheque
' total. That ties the result to the order the caller runs them in. The fn procedures fill Totals
' for perception and deduction concepts from captured amounts or balances and reset their exempt
' and taxable parts. Every routine catches its own exception, shows it in a message box and lets
' the run continue with whatever values were already set.
Imports MINETRA_NOMINA
Imports MINETRA_APPCONTEXT

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Resets DEDU and adds the Total of every concept whose type is exactly "D" (compared
    ''' case-sensitively after trimming) and whose Totaliza flag is set.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cCONCEPTO As CLS_CONCEPTO

            With mCONCEPTOS("DEDU")
                .Total = 0

                ' DEDU is itself in the collection; it is counted only if its own type is "D" with
                ' Totaliza set.
                For Each cCONCEPTO In mCONCEPTOS
                    If cCONCEPTO.TipoConcepto.Trim = "D" And cCONCEPTO.Totaliza Then
                        mCONCEPTOS("DEDU").Total += cCONCEPTO.Total
                    End If
                Next

            End With

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so DEDU has to be summed before this call. All three payment
    ''' concepts are zeroed and the net goes to exactly one of them; an unrecognised payment type
    ''' leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTOTAL As Double
                mTOTAL = .item("PERC").Total - .item("DEDU").Total

                .item("CHEQ").Total = 0
                .item("TOTA").Total = 0
                .item("TARJ").Total = 0
                ' The payment type is trimmed and upper-cased, so "tarjeta " and "TARJETA" both
                ' match.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .item("TARJ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .item("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .item("TOTA").Total = mTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like the previous routine but also records an overdraft when deductions exist.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTOTAL As Double
                mTOTAL = .item("PERC").Total - .item("DEDU").Total
                ' With DEDU at zero, CreaSobreGiro is not called and SGIRO keeps its previous
                ' value. Example: PERC 1000 and DEDU 1200 give a net of -200; CreaSobreGiro
                ' receives -200 and SGIRO becomes 200.
                If .item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTOTAL, mPERIODO.Clave.Trim)
                    If mTOTAL < 0 Then
                        Dim vSGIRO As Double = mTOTAL * -1
                        .item("SGIRO").Total = vSGIRO
                    Else
                        .item("SGIRO").Total = 0
                    End If
                End If

                ' A negative net is still routed to the payment concept unchanged, so TARJ, CHEQ
                ' or TOTA can end up at -200.
                .item("CHEQ").Total = 0
                .item("TOTA").Total = 0
                .item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .item("TARJ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .item("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .item("TOTA").Total = mTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For card or cheque payment only. CHEQ1 is PERC minus the Totals of concepts 51, 59, 65 and
    ''' REDO, not minus DEDU; for other payment types CHEQ1 keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .item("CHEQ1").Total = .item("PERC").Total - (.item("51").Total + .item("59").Total + .item("65").Total + .item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For cash payment only; TOTA is not touched for other payment types.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .item("TOTA").Total = .item("PERC").Total - .item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the Exento of the selected concepts into EXEN, overwriting its previous value.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim mEXENTOS As Double = 0

            For Each cCONCEPTO In mCONCEPTOS
                ' VB gives And higher precedence than Or, so this reads (perception with non-zero
                ' Total) Or key "49": concept 49 counts whatever its type or Total.
                If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.Total <> 0 Or cCONCEPTO.Clave.Trim = "49" Then mEXENTOS += cCONCEPTO.Exento
            Next

            mCONCEPTOS("EXEN").Total = mEXENTOS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage. Example: a factor of 30 gives 0.3, so
    ''' EXEN 500 becomes EXDED 150 and EXNDE 350. A factor of zero leaves both concepts untouched.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mTOT As Double
                    Dim mDED As Double
                    Dim mNODED As Double

                    mTOT = gPARAMS02.FactorSubcidio / 100

                    mDED = .item("EXEN").Total * mTOT
                    mNODED = (.item("EXEN").Total - mDED)

                    .item("EXDED").Total = mDED
                    .item("EXNDE").Total = mNODED

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only delegates to GENERA_PERCEPCION_GRAVADA_ with the same arguments and reports any
    ''' exception under its own name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds three accumulators from zero: 2%SN, its base B2%N, and BIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim cPERC As String

            With mCONCEPTOS
                .item("2%SN").Total = 0
                .item("B2%N").Total = 0
                .item("BIETU").Total = 0

                For Each cCONCEPTO In mCONCEPTOS
                    ' The surrounding commas stop key 1 from matching the list entries 15 and 21,
                    ' because ",1," is inside neither ",15," nor ",21,".
                    cPERC = "," & cCONCEPTO.Clave.Trim & ","
                    ' The list has spaces removed and a leading comma added. InStr returns a
                    ' position, and any non-zero position counts as True. _2PorcientoSobreNomina
                    ' is applied directly as a multiplier, without the /100 that FactorSubcidio
                    ' gets.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), cPERC) And _
                       cCONCEPTO.TipoConcepto.Trim = "P" And _
                       cCONCEPTO.Total <> 0 And _
                       cCONCEPTO.Totaliza Then

                        .item("2%SN").Total += (cCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                        .item("B2%N").Total += cCONCEPTO.Total
                    End If

                    ' Campo para IETU exclusivo con la suma de todos los conceptos elegidos para considerar IETU sin calculos de 2% y demas
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cCONCEPTO.Clave.Trim & ",") Then
                        ' BIETU uses its own list wrapped in commas on both sides. It adds the
                        ' concept's Total whatever its type, sign or Totaliza flag.
                        .item("BIETU").Total += (cCONCEPTO.Total)
                    End If

                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS. For card or
    ''' cheque payment it zeroes CHEQ, not TARJ; for any other type it zeroes TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                .item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .item("CHEQ").Total = 0
                Else
                    .item("TOTA").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs only when 01A has at least one captured amount. Cap1 is converted by TipoCambio; Cap3
    ''' is taken as is.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                Dim vDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                Dim mNacionales As Double = .item("50").Total
                Dim mTotalDeduciones As Double

                If .item("01A").Cap1 <> 0 Or .item("01A").Cap2 <> 0 Or .item("01A").Cap3 <> 0 Then

                    ' When only Cap2 is set, 01A.Total stays unchanged and the half amount stays
                    ' 0, so a derived 61 comes out as -65A.Total.
                    If .item("01A").Cap1 <> 0 Then

                        .item("01A").Total = .item("01A").Cap1 * gPARAMS02.TipoCambio
                        ' Half of 01A's Total becomes the amount from which concept 61 is derived.
                        mTotalDeduciones = (.item("01A").Total / 2)
                    ElseIf .item("01A").Cap3 <> 0 Then
                        .item("01A").Total = .item("01A").Cap3
                        mTotalDeduciones = (.item("01A").Total / 2)
                    End If

                    ' A captured 61 amount wins, checked in the order Cap1, Cap2, Cap3.
                    If .item("61").Cap1 <> 0 Then
                        .item("61").Total = .item("61").Cap1
                    ElseIf .item("61").Cap2 <> 0 Then
                        .item("61").Total = .item("61").Cap2
                    ElseIf .item("61").Cap3 <> 0 Then
                        .item("61").Total = .item("61").Cap3
                    Else

                        ' With nothing captured, 61 is derived and stored as a capture with an
                        ' incidence for the worker. Example: Cap1 100 at TipoCambio 20 gives 01A
                        ' 2000, half 1000; with 65A at 150, 61 becomes 850.
                        .item("61").Total = (mTotalDeduciones - .item("65A").Total)
                        .item("61").Cap1 = .item("61").Total
                        .item("61").Capturado = True
                        .item("61").InsertIncidencia(mTRABAJADOR.Clave)

                    End If

                    ' A captured Cap1 is reduced by CHEQ.Total and written back into Cap1, so the
                    ' result depends on CHEQ having been computed first.
                    If .item("50").Cap1 <> 0 Then
                        .item("50").Cap1 = (.item("50").Cap1 - .item("CHEQ").Total)
                        .item("50").Total = .item("50").Cap1
                        .item("50").Capturado = True
                        .item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    ElseIf .item("50").Cap2 <> 0 Then
                        .item("50").Total = .item("50").Cap2
                    ElseIf .item("50").Cap3 <> 0 Then
                        .item("50").Total = .item("50").Cap3
                    Else

                        ' With no capture, 50 is 61 minus CHEQ. Following the example, CHEQ 300
                        ' gives 850 - 300 = 550, stored as Cap1 with an incidence.
                        .item("50").Cap1 = (.item("61").Total - .item("CHEQ").Total)
                        .item("50").Total = .item("50").Cap1
                        .item("50").Capturado = True
                        .item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim cCONCEPTO As CLS_CONCEPTO
            For Each cCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, cCONCEPTO.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only perceptions whose Total is still zero are processed; concepts that already have a Total
    ''' are skipped entirely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal Operacion As String)


        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And cCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first non-zero amount in the order Cap1, Cap2,
                    ' Cap3. A concept that is not captured keeps Total 0.
                    If cCONCEPTO.Capturado Then
                        If cCONCEPTO.Cap1 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap1
                        ElseIf cCONCEPTO.Cap2 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap2
                        ElseIf cCONCEPTO.Cap3 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap3
                        Else
                            cCONCEPTO.Total = 0
                        End If
                    End If

                    ' Exemptions are cleared here and the whole Total is treated as taxable for
                    ' NORMAL concepts; any other class gets Gravado 0.
                    cCONCEPTO.Exento = 0
                    cCONCEPTO.Gravado = IIf(cCONCEPTO.ClaseCon = "NORMAL", cCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 according to Reglamento 80,
    ''' 86 or 79; other values add nothing. Because it accumulates, calling it twice for one concept
    ''' counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every deduction ("D" after trimming and upper-casing) whatever its current Total.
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
            Dim cCONCEPTO As CLS_CONCEPTO
            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction takes its first non-zero amount in the order Cap1,
                    ' Cap2, Cap3, and balances are not consulted.
                    If cCONCEPTO.Capturado Then
                        If cCONCEPTO.Cap1 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap1
                        ElseIf cCONCEPTO.Cap2 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap2
                        ElseIf cCONCEPTO.Cap3 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap3
                        Else
                            cCONCEPTO.Total = 0
                        End If
                        '15/05/09: Modificado para unir calculos de Saldo manual con saldos
                    ElseIf AplicaSaldos Then
                        ' Without a capture, and only when AplicaSaldos is set and the concept
                        ' keeps a balance, the Total comes from fnCALCULaSALDoCONCEPTo. Otherwise
                        ' the Total is left as it was.
                        If cCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(cCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions carry no exempt or taxable part.
                    cCONCEPTO.Exento = 0
                    cCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that is not after today, built as a
    ''' day/month/year string and parsed with Convert.ToDateTime.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day

        Dim mFechaValida As Boolean

        Dim FECHASTR As String
        Dim FECHADATE As Date

        ' A 29 February hire date falls back to the 28th in years without 29 February, so the
        ' parsed string is always a real day.
        If mMes = 2 And mDia = 29 Then
            mFechaValida = Date.IsLeapYear(Date.Now.Year)
            If mFechaValida Then
                FECHASTR = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
            Else
                FECHASTR = (mDia - 1) & "/" & mMes & "/" & Date.Now.Year.ToString
            End If
        Else
            FECHASTR = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If

        ' FECHADATE is at midnight, so on the anniversary day itself DateDiff gives 0 and this
        ' year's date is returned.
        FECHADATE = Convert.ToDateTime(FECHASTR)

        ' This year's anniversary counts from its own day on. Before it, the same day and
        ' month of the previous year is returned.
        If DateDiff(DateInterval.Day, FECHADATE, Date.Now) >= 0 Then
            Return FECHADATE
        Else

            ' The previous year gets the same leap-year check, so a 29 February hire seen before
            ' this year's anniversary may return 28 February of last year.
            If mMes = 2 And mDia = 29 Then
                mFechaValida = Date.IsLeapYear(Date.Now.Year - 1)
                If mFechaValida Then
                    FECHASTR = mDia & "/" & mMes & "/" & (Date.Now.Year - 1).ToString
                Else
                    FECHASTR = (mDia - 1) & "/" & mMes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                FECHASTR = mDia & "/" & mMes & "/" & (Date.Now.Year - 1).ToString
            End If

            FECHADATE = Convert.ToDateTime(FECHASTR)

            Return FECHADATE
        End If

    End Function

End Class
