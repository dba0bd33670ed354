' Payroll formulas that read and write the running Total of concepts in a collection keyed by
' string codes such as "PERC", "DEDU", "CHEQ" and "EXEN". Each routine takes the worker, the
' period and that collection, and results flow through the shared collection: DEDU has to be
' summed before the net-pay routines subtract it from PERC, EXEN before c_EXEN_DEDUCIBLE_ splits
' it, and CHEQ before the foreign-currency routine reads it. Every routine catches its own
' exceptions and shows them in a message box tagged with a routine name, so a failure leaves
' whatever totals were already written and the run goes on. The helper routines fill perception
' and deduction totals from captured values, and fnUltimoAniversario gives the latest hire-date
' anniversary.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_RUTINAS
Imports System.Globalization

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO


#Region "EPN"


#Region "NUEVAS Formulas &2017"
    ''' <summary>
    ''' Resets DEDU to zero first so that running the formula again does not add to an old sum, then
    ''' adds the Total of every concept whose trimmed type is exactly "D" and that has Totaliza set.
    ''' For example, deductions of 100 and 50 give DEDU = 150.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Concepto As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each Concepto In mCONCEPTOS
                ' The type test here is case-sensitive, unlike fnAplicaSaldoSyDeducciones, which
                ' upper-cases the type before comparing.
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be computed. All three payment slots are
    ''' cleared, and the net goes only into the slot that matches the trimmed, upper-cased payment
    ''' type. For example, PERC 5000, DEDU 1200 and type "cheque " give CHEQ = 3800 with TARJ and
    ''' TOTA at 0. Any other payment type leaves all three at zero, and a negative net is stored as
    ''' it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Diferencia As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Diferencia
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Diferencia
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Diferencia
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when DEDU is nonzero. The
    ''' signed net is passed to CLS_CONCEPTO.CreaSobreGiro with the worker key, the period's current
    ''' sequence and the period key, and SGIRO gets the size of a negative net. For example, PERC
    ''' 1000 and DEDU 1300 give -300, so SGIRO = 300, and the payment slot still gets -300. When
    ''' DEDU is zero, SGIRO is not touched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Diferencia As Double = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Diferencia, mPERIODO.Clave.Trim)

                    If Diferencia < 0 Then
                        Dim DiferenciaPositiva As Double = Diferencia * -1
                        .Item("SGIRO").Total = DiferenciaPositiva
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Diferencia
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Diferencia
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Diferencia
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Only for card or cheque payers: CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and
    ''' REDO, not minus DEDU. For cash or other payers, CHEQ1 is not reset and keeps any earlier
    ''' value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + _
                        .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for cash payers, TOTA becomes PERC minus DEDU. For other payment types TOTA is left as
    ''' it was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds EXEN from scratch in a local sum, so earlier values are replaced. It adds the exempt
    ''' part of every perception with a nonzero Total, and concept 49 is always added whatever its
    ''' type or total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total As Double

            Dim Concepto As CLS_CONCEPTO
            Total = 0

            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) Or Concepto.Clave.Trim = "49" Then
                    Total += Concepto.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = Total
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the global FactorSubcidio, read as a percentage. For example, a factor of 50
    ''' with EXEN 800 gives EXDED 400 and EXNDE 400. When the factor is zero, EXDED and EXNDE are
    ''' not written. EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactorSubsidio As Double = gPARAMS02.FactorSubcidio / 100

                    Dim Exen50 As Double = .Item("EXEN").Total * mFactorSubsidio
                    Dim Exen100 As Double = .Item("EXEN").Total - Exen50

                    .Item("EXDED").Total = Exen50
                    .Item("EXNDE").Total = Exen100
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Delegates to GENERA_PERCEPCION_GRAVADA_, so any exception from it is reported under this
    ''' formula's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The three accumulators are zeroed first because the loop only adds to them. B2%N gathers the
    ''' base of listed, totalizing perceptions with a nonzero total, and 2%SN gathers that base
    ''' times _2PorcientoSobreNomina. Unlike FactorSubcidio, that rate is multiplied as it is, with
    ''' no division by 100.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Concepto As CLS_CONCEPTO
            Dim CLAVE_CONCEPTO As String

            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each Concepto In mCONCEPTOS
                CLAVE_CONCEPTO = Concepto.Clave.Trim + ","
                ' The list has its spaces removed and commas wrapped around it, and InStr returns
                ' a position, which counts as True when nonzero. The comma-wrapped key keeps "1"
                ' from matching inside "10".
                If InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), "," & CLAVE_CONCEPTO) And _
                   Concepto.TipoConcepto.Trim = "P" And _
                   Concepto.Total <> 0 And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += Concepto.Total
                End If
                ' The IETU base adds any concept listed in ConceptosIETU, whatever its type, sign
                ' or Totaliza flag. For example, the list "1, 10" becomes ",1,10,", so key "10"
                ' matches ",10," but key "0" matches nothing.
                If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes CHEQ
    ''' for card or cheque payers and TOTA for every other payment type, including unrecognized
    ''' ones.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                mCONCEPTOS.Item("CHEQ").Total = 0

            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does nothing unless 01A has at least one captured value. The first nonzero of Cap1, Cap2 and
    ''' Cap3 sets the 01A total, and half of that total is taken as cash.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim Efectivo50 As Double = .Item("50").Total

                    Dim Efectivo As Double

                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then
                            ' Cap1 is a foreign-currency amount converted at the global rate,
                            ' while Cap3 is taken as already converted. For example, 100 × 20 =
                            ' 2000 with 1000 in cash. Cap2 is taken as already converted too.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            Efectivo = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            Efectivo = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            Efectivo = .Item("01A").Total / 2
                        End If


                        ' Concept 61 takes its first nonzero captured value. Otherwise it is set
                        ' to the cash half minus 65A, for example 2000 / 2 - 200 = 800. That value
                        ' is written back into Cap1 and flagged as captured with an incidence for
                        ' the worker, so the next run takes the Cap1 branch instead of
                        ' recomputing.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            .Item("61").Total = Efectivo - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' When nothing was captured, concept 50 is set to 61 minus CHEQ, for
                        ' example 800 - 300 = 500, so CHEQ must already be calculated. Like 61,
                        ' the result is stored in Cap1, flagged and recorded as an incidence. A
                        ' Cap2 or Cap3 value is used without being flagged.
                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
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
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills only perceptions, matched as "P" in any case, whose Total is still zero, so totals
    ''' already computed by other formulas stay as they are. A captured concept takes its first
    ''' nonzero value from Cap1, Cap2 and Cap3, or 0 if none is set. Exento is reset and all of the
    ''' total counts as taxable only when ClaseCon is exactly "NORMAL", otherwise Gravado is 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO
                For Each Concepto In mCONCEPTOS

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

            End With

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or
    ''' 79, and ignores every other value. For example, Total 1000 and Exento 300 under 86 add 700
    ''' to PGR2. The targets are only added to and never reset here.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Unlike the perception routine, every deduction is processed whatever its current Total. A
    ''' captured deduction is overwritten with its first nonzero Cap value, or 0. An uncaptured one
    ''' is recalculated from the balances only when AplicaSaldos is set and the concept keeps a
    ''' balance. Otherwise its Total is left as it was. Exempt and taxable parts are always zeroed
    ''' for deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            With mCONCEPTOS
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
                            If AplicaSaldos = True Then
                                If Concepto.IsManejaSaldo = True Then
                                    MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                                End If
                            End If
                        End If


                        Concepto.Exento = 0
                        Concepto.Gravado = 0

                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub


#End Region


#Region "COMUN"
    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has already passed, and otherwise last
    ''' year's. The date is built as a d/M/yyyy string and parsed back.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Codigo As String
        Dim mmfecha As Integer = FechaIngreso.Month
        Dim dddfecha As Integer = FechaIngreso.Day
        If mmfecha = 2 And dddfecha = 29 Then
            ' The date is built with day first, and a Feb 29 hire date drops to day 28 when the
            ' target year is not a leap year, so that the parse succeeds.
            If Date.IsLeapYear(Date.Now.Year) = False Then
                Codigo = dddfecha - 1 & "/" & mmfecha & "/" & Date.Now.Year.ToString
            Else
                Codigo = dddfecha & "/" & mmfecha & "/" & Date.Now.Year.ToString
            End If
        Else
            Codigo = dddfecha & "/" & mmfecha & "/" & Date.Now.Year.ToString
        End If

        ' The string is built day first and parsed as day/month/year whatever the current
        ' culture. A Feb 29 hire date becomes Feb 28 in non-leap
        ' years.
        Dim FechaComparativa As Date = Date.ParseExact(Codigo, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' FechaComparativa is at midnight, so on the anniversary itself Dif is 0 and the previous
        ' year's date is returned. For example, hired 15/3 and run on 15/3 gives last year's 15/3,
        ' while a run on 16/3 gives this year's.
        Dim Dif As Integer = DateDiff(DateInterval.Day, FechaComparativa, Date.Now)
        Dim Fecha As Date
        If Dif > 0 Then
            Fecha = FechaComparativa
            Return Fecha
        Else

            ' Same Feb 29 adjustment, checked against the previous year instead of the current
            ' one.
            If mmfecha = 2 And dddfecha = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' Subtraction binds tighter than &, so "Date.Now.Year - 1" is computed before
                    ' it is joined to the string.
                    Codigo = dddfecha - 1 & "/" & mmfecha & "/" & Date.Now.Year - 1
                Else
                    Codigo = dddfecha & "/" & mmfecha & "/" & Date.Now.Year - 1
                End If
            Else
                Codigo = dddfecha & "/" & mmfecha & "/" & Date.Now.Year - 1
            End If
            Fecha = Date.ParseExact(Codigo, "d/M/yyyy", CultureInfo.InvariantCulture)
            Return Fecha
        End If
    End Function

#End Region


#End Region

End Class
