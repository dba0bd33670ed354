' Payroll concept totals for one worker and period are worked out here: net pay is split by
' payment type into card, cheque or cash concepts, and exempt amounts, taxable bases, the
' payroll-tax base and a foreign-currency payment are built. Each method reads and writes entries
' of the shared concept collection by key, so a method that reads a total another method writes
' (EXEN, CHEQ, DEDU, PERC) must run after it. The helpers fill perception and deduction totals
' from captured values or balances and route taxable amounts into PGR1 to PGR3. Every method
' catches its own exception, shows it in a message box and does not rethrow, so a failing step
' ends that method with its earlier writes kept.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports ZALBENO
Imports MINETRA
Imports System.Math
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

#Region "deduc"

    '/////////////  CHEQ   //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Net pay, PERC minus DEDU, goes whole into one payment concept chosen by the worker's
        ' payment type.
        Dim NETO As Double
        ' For example PERC 5000 and DEDU 1200 give 3800, written to TARJ for a card worker, while
        ' CHEQ and TOTA stay 0.
        Try
            With mCONCEPTOS
                NETO = .Item("PERC").Total - .Item("DEDU").Total
                '   ------------------------------------------------------------------------------------------
                .Item("CHEQ").Total = 0
                ' All three payment concepts are cleared first, so a worker whose type matches
                ' none of the three names ends with all of them at zero.
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                '   ------------------------------------------------------------------------------------------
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


    '/////////////  CHEQ   //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The payment split matches c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step added when
        ' there are deductions.
        Dim NETO As Double
        Dim mSGiro As Double
        Try
            With mCONCEPTOS
                NETO = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft step runs only when DEDU is non-zero; with no deductions SGIRO
                ' keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    ' The overdraft record gets the signed net, so CreaSobreGiro sees a negative
                    ' value when deductions exceed perceptions.
                    Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NETO, mPERIODO.Clave.Trim)
                    If NETO < 0 Then
                        ' SGIRO holds the overdraft as a positive amount: PERC 1000 and DEDU 1300
                        ' give NETO -300 and SGIRO 300.
                        mSGiro = NETO * -1
                        .Item("SGIRO").Total = mSGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                '   ------------------------------------------------------------------------------------------
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                '   -------------------------------------Normal-----------------------------------------------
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


    '/////////////  CHEQ1  //////////////
    ' indica el cheque a pagar cuando se manejenmoneda extranjera
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' CHEQ1 subtracts only concepts 51, 59, 65 and REDO from PERC rather than the whole of
        ' DEDU.
        Try
            ' Only card and cheque workers get CHEQ1; for any other type it keeps its previous
            ' value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    '/////////////  TOTA   //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cash net pay is PERC minus DEDU; only an EFECTIVO worker has TOTA written, and other
        ' workers keep its previous value.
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

    '/////////////  EXEN   //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' EXEN is rebuilt from scratch on every call, not added to.
        Dim CONCEPTO As CLS_CONCEPTO
        Dim TOTAL As Double
        Try
            TOTAL = 0
            For Each CONCEPTO In mCONCEPTOS
                ' A perception counts only when its total is non-zero, while concept 49 counts
                ' whatever its type or total.
                If (CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0) Or CONCEPTO.Clave.Trim = "49" Then
                    ' The Exento value of each concept is summed, so the exempt parts must already
                    ' be set before this runs.
                    TOTAL = TOTAL + CONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = TOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '/////////////  EXDE   //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' EXEN is split into a deductible part and a non-deductible part using the subsidy factor,
        ' which is given as a percentage.
        Dim SUBSIDIO As Double = 0
        Dim FACTOR_SUBSIDIO As Double = 0
        Dim EXEN_DEDU As Double = 0
        Dim EXEN_NO_DEDUCIBLE As Double = 0
        Try
            With mCONCEPTOS
                ' With a zero factor nothing is written and EXDED and EXNDE keep their previous
                ' values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    FACTOR_SUBSIDIO = gPARAMS02.FactorSubcidio / 100
                    ' With a factor of 30 and EXEN 1000, EXDED is 300 and EXNDE is 700, so the two
                    ' always add back to EXEN. EXEN is read here, so c_EXEN_EXENTOS_NOMINA_ must
                    ' run first.
                    EXEN_DEDU = .Item("EXEN").Total * FACTOR_SUBSIDIO
                    EXEN_NO_DEDUCIBLE = .Item("EXEN").Total - EXEN_DEDU
                    .Item("EXDED").Total = EXEN_DEDU
                    .Item("EXNDE").Total = EXEN_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    '/////////////  PGR1  //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The work is delegated to MOD_FUNCIONES; only the error handling lives here.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "2% de la nomina"
    '/////////////  2% NOMINA   //////////////
    '/////////////     //////////////////////////////////////////////////////////////////////////
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cONCEPTO As CLS_CONCEPTO
        Dim CLAVE As String
        Try

            ' The three accumulators are zeroed before the loop, since the loop adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each cONCEPTO In mCONCEPTOS
                ' The key is looked up between commas, so it matches only a whole entry of
                ' Conceptos2pSn: 5 counts neither against 51 nor against 15.
                CLAVE = "," & cONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), CLAVE) And cONCEPTO.TipoConcepto.Trim = "P" And cONCEPTO.Total <> 0 And cONCEPTO.Totaliza = True Then
                    ' Only a flagged perception that totalizes and has a non-zero total adds its
                    ' total times the parameter factor to 2%SN and its plain total to B2%N. With a
                    ' factor of 0.02, a 1000 concept adds 20 and 1000.
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (cONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + cONCEPTO.Total
                End If
                ' Here the list is wrapped in commas on both sides, and concepts of any type and
                ' total add to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cONCEPTO.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + cONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "06"
    ''' <summary>
    ''' Day counts are copied from the worker record into DINCAP, DVAC and DAUS, and the payment
    ''' concept for the worker's type is set to zero.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim INCAPACIDAD As Double
        Dim NOMINA As Double
        Dim INCA() As String
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque workers get CHEQ cleared; every other type, including cash and
                ' unrecognised types, gets TOTA cleared.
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
#End Region

#Region "MONEDA EXTRANJERA"

    ''' <summary>
    ''' The foreign-currency payment is built: 01A is converted, half of it gives a fortnight
    ''' amount, and 61 and 50 are derived from it unless they were captured.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mQuincena As Double = 0
        Try
            With mPERIODO
                Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    Dim mTotal50 As Double = .Item("50").Total

                    ' Nothing is done unless 01A has at least one non-zero captured value.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        If .Item("01A").Cap1 <> 0 Then

                            ' Cap1 is treated as a foreign amount and converted: Cap1 100 at an
                            ' exchange rate of 20 gives 01A 2000 and a fortnight of 1000. Cap3 is
                            ' taken as already converted. When only Cap2 is set, 01A is not
                            ' recalculated and the fortnight stays 0.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            mQuincena = .Item("01A").Total / 2

                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            mQuincena = .Item("01A").Total / 2
                        End If

                        ' A captured value for 61 wins, checked in the order Cap1, Cap2, Cap3.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Otherwise 61 is the fortnight less 65A, for example 1000 minus 150
                            ' gives 850.
                            .Item("61").Total = mQuincena - .Item("65A").Total
                            ' Storing the result in Cap1 and marking it captured means the next
                            ' run takes it through the Cap1 branch.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' CHEQ is read here, so it must already hold this run's value. A captured
                        ' Cap1 for 50 is reduced by CHEQ and written back to Cap1.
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
                            ' With no capture, 50 is 61 less CHEQ, for example 850 minus 500 gives
                            ' 350. The result is saved as a captured incidence.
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
#End Region

#Region "Reforma Fiscal"
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cONCEPTO As CLS_CONCEPTO
        Try
            For Each cONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, cONCEPTO.Clave.Trim) <> 0 Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Perceptions whose total is still zero are filled, so totals already computed by formulas are
    ''' not overwritten.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal Operacion As String)

        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then ' traer solo los ponderados y los Normales
                    ' A captured perception takes its first non-zero capture in the order Cap1,
                    ' Cap2, Cap3; an uncaptured one keeps its total of 0.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    ' The exempt part is reset for every perception handled, so later exemption
                    ' steps start from zero.
                    CONCEPTO.Exento = 0

                    ' Only the exact class "NORMAL" makes the whole total taxable; this comparison
                    ' is neither trimmed nor case-insensitive.
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The taxable part, total less exempt, goes to a base chosen by the concept's regulation code:
    ''' 80 to PGR1, 86 to PGR2 and 79 to PGR3. Any other code adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mREGLAMENTO_IMPUESTOS As Integer
        Try
            mREGLAMENTO_IMPUESTOS = mCONCEPTO.Reglamento
            Select Case mREGLAMENTO_IMPUESTOS
                Case 80
                    ' The base is added to, not set, so PGR totals must be cleared before a set of
                    ' calls, and a repeated call counts twice. Total 1000 with 300 exempt adds
                    ' 700.
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every deduction gets a total, either from its captures or from its running balance, and its
    ''' exempt and taxable parts are zeroed.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal AplicaSaldos As Boolean,
                              ByVal Operacion As String)
        Dim CONCEPTO As CLS_CONCEPTO
        Try

            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    'Tengo que checar si esta capturada
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else

                        'Checando saldos 
                        If AplicaSaldos = True Then
                            If CONCEPTO.IsManejaSaldo Then
                                Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If

                    End If

                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The most recent anniversary of the hire date strictly before now is found by trying this
    ''' year first and then last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim UltimoAniversario As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim strUltimoAniversario As String

        ' A 29 February hire date becomes 28 February in a non-leap year, so parsing never fails
        ' on a missing date.
        If mes = 2 And dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                strUltimoAniversario = CStr(dia - 1) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
            Else
                strUltimoAniversario = CStr(dia) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
            End If
        Else
            strUltimoAniversario = CStr(dia) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
        End If

        ' The date is built as day/month/year text and parsed with a fixed format and invariant
        ' culture, so the machine's regional settings do not change the result.
        UltimoAniversario = DateTime.ParseExact(strUltimoAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' This year's date is used only when the whole-day difference to now is positive;
        ' otherwise, including the anniversary day itself, last year's date is returned. A hire
        ' date of 10 May seen on 3 March 2025 gives 10 May 2024.
        If CInt(DateDiff(DateInterval.Day, UltimoAniversario, Date.Now)) > 0 Then
            fnUltimoAniversario = UltimoAniversario
        Else
            If mes = 2 And dia = 29 Then
                ' Last year's leap status is checked separately, since this year's may differ.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    strUltimoAniversario = CStr(dia - 1) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    strUltimoAniversario = CStr(dia) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                strUltimoAniversario = CStr(dia) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
            End If

            fnUltimoAniversario = DateTime.ParseExact(strUltimoAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

    End Function
#End Region

End Class
End Namespace
