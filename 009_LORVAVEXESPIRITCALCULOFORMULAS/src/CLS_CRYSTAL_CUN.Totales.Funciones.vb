' Payroll formulas that read and overwrite named concept totals in the concept collection, such as
' PERC, DEDU, CHEQ, TARJ, TOTA, EXEN and the PGR buckets. Each c_ function takes a worker, a
' period and the collection and returns no value. Some depend on order: the net pay functions read
' the DEDU total that c_DEDU_DEDUCCIONES_ sums, and c_EXEN_DEDUCIBLE_ splits the EXEN total that
' c_EXEN_EXENTOS_NOMINA_ writes. The protected helpers fill perception and deduction totals from
' captured values and add taxable amounts to the PGR buckets. fnUltimoAniversario finds the latest
' hire anniversary. Every method except fnUltimoAniversario catches its errors and shows them in a
' message box, so the totals written before a failure stay as they are.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports MinetraLogic
Imports Minetra_Classes

Partial Public Class CLS_CRYSTAL_CUN : Implements I_FORMULARIO


    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction concept (type "D") flagged Totaliza,
    ''' so calling it again does not double count.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim = "D" And C.Totaliza Then mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + C.Total
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU. All three payment slots are cleared first, and only the slot
    ''' that matches the worker's payment type (trimmed, case-insensitive) gets the net. An
    ''' unrecognised type leaves all three at zero. Example: PERC 1000, DEDU 250, type " cheque "
    ''' gives CHEQ 750, TARJ 0, TOTA 0.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TOTALL As Double
            With mCONCEPTOS
                TOTALL = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTALL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTALL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTALL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, but it also records an overdraft when there are
    ''' deductions. The net still goes to the payment slot even when it is negative.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TOTALL As Double
            With mCONCEPTOS
                TOTALL = .Item("PERC").Total - .Item("DEDU").Total
                ' When DEDU is zero, no overdraft is created and SGIRO keeps its previous value.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, TOTALL, mPERIODO.Clave.Trim)
                    ' SGIRO holds the shortfall as a positive amount. Example: PERC 500, DEDU 700
                    ' gives net -200, SGIRO 200, and the payment slot also gets -200.
                    If TOTALL < 0 Then
                        Dim SUMAROO As Double = TOTALL * -1
                        .Item("SGIRO").Total = SUMAROO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTALL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTALL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTALL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to card or cheque payment. For other types CHEQ1 is not reset and keeps any
    ''' earlier value.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS
                    ' Subtracts only concepts 51, 59, 65 and REDO from PERC, not the full DEDU
                    ' total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes TOTA only for cash payment. Otherwise TOTA is left untouched.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Overwrites EXEN with the exempt amounts of perceptions that have a nonzero total. Concept
    ''' "49" is always included, whatever its type or total.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_CONCEPTO
            Dim eEXEN As Double = 0
            For Each C In mCONCEPTOS
                If (C.TipoConcepto.Trim = "P" And C.Total <> 0) Or C.Clave.Trim = "49" Then eEXEN = eEXEN + C.Exento
            Next
            mCONCEPTOS("EXEN").Total = eEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' FactorSubcidio is a percentage. Example: factor 30 and EXEN 1000 give EXDED 300 and EXNDE
    ''' 700. With a factor of zero, both targets keep their previous values.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim vFactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim vEXDED As Double = .Item("EXEN").Total * vFactor
                    Dim vEXNDE As Double = .Item("EXEN").Total - vEXDED
                    .Item("EXDED").Total = vEXDED
                    .Item("EXNDE").Total = vEXNDE
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Clears the three accumulators before the loop, so each call recomputes them from the current
    ''' concept totals.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_CONCEPTO
            Dim cnp As String
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each C In mCONCEPTOS
                ' The key must be a whole entry of the list, spaces ignored.
                cnp = C.Clave.Trim + ","
                ' The key is matched against the list with commas added at both ends. Example:
                ' list "1, 12,3" becomes ",1,12,3,", so key "12" finds ",12," but key "2" finds
                ' nothing. Only nonzero, totalising perceptions count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & cnp) And (C.TipoConcepto.Trim = "P") And (C.Total <> 0) And C.Totaliza Then
                    ' The rate is used as a direct multiplier and is not divided by 100. B2%N
                    ' keeps the matching base.
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (C.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + C.Total
                End If
                ' IETU membership does not check type, total or Totaliza, so any listed concept
                ' adds its total, including deductions.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cnp) Then
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + C.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the incapacity and absence days into their concepts and zeroes the pay slot. Card and
    ''' cheque zero CHEQ; any other payment type zeroes TOTA, and TARJ is not touched.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasMes As Double
            With mPERIODO
                DiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                Dim CC50 As Double = .Item("50").Total



                Dim t1 As Double
                ' Runs only when concept 01A has some captured value. If only Cap2 is set, the 01A
                ' total is left unchanged and t1 stays zero.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 is converted with the exchange rate, while Cap3 is taken as is.
                        ' Half of the result becomes the base for concept 61.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        t1 = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        t1 = .Item("01A").Total / 2
                    End If

                    ' Concept 61 takes its first nonzero captured value. Otherwise it is set to
                    ' half of 01A minus 65A and saved back as a captured incidence. Example: Cap1
                    ' 100 and TipoCambio 20 give 01A 2000 and t1 1000; with 65A at 150, 61 becomes
                    ' 850.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = t1 - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = 1
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    ' Concept 50 reads CHEQ as it stands on entry. A captured Cap1 is reduced by
                    ' CHEQ and saved. With no capture, 50 becomes 61 minus CHEQ, so in the example
                    ' above a CHEQ of 300 gives 550.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = 1
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = 1
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_CONCEPTO
            For Each C In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, C.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only perceptions whose total is still zero are touched. A captured one takes the first
    ''' nonzero of Cap1, Cap2 and Cap3. Perceptions that already have a total keep their total,
    ''' exempt and taxable values.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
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
                    C.Exento = 0
                    ' The whole total is taxable only for the "NORMAL" class. Any other class gets
                    ' a taxable value of zero.
                    C.Gravado = IIf(C.ClaseCon = "NORMAL", C.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part (total minus exempt) to the PGR bucket chosen by the concept's
    ''' Reglamento: 80, 86 or 79. Other values add nothing. The buckets are never reset here, so
    ''' they keep accumulating across calls.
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
    ''' Unlike perceptions, every deduction is processed whatever its current total, so a captured
    ''' value always replaces the total, and all three captures at zero force it to zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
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
                        ' A deduction that is not captured is recalculated from balances only when
                        ' the caller allows it and the concept keeps a balance. Otherwise its
                        ' total stays as it was.
                        If AplicaSaldos Then
                            If C.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(C, mSALDOS, Operacion)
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
    ''' The variable names are swapped: Dia holds the month and Mes holds the day. The test below
    ''' therefore picks hire dates of February 29.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Dia As Integer = FechaIngreso.Month
        Dim Mes As Integer = FechaIngreso.Day
        Dim cFecha As String
        If Dia = 2 And Mes = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                ' In a non-leap year the anniversary of February 29 falls on the 28th. The text is
                ' built day/month/year and parsed with the current culture's date settings.
                cFecha = (Mes - 1).ToString + "/" + Dia.ToString + "/" + Date.Now.Year.ToString
            Else
                cFecha = Mes.ToString + "/" + Dia.ToString + "/" + Date.Now.Year.ToString
            End If
        Else
            cFecha = Mes.ToString + "/" + Dia.ToString + "/" + Date.Now.Year.ToString
        End If

        Dim dFechaA As DateTime = Convert.ToDateTime(cFecha)
        Dim dDif As Integer = DateDiff(DateInterval.Day, dFechaA, Date.Now)
        ' Returns this year's anniversary only if it is at least a day in the past. If it falls
        ' today or later, the previous year's date is built the same way, with the same leap-year
        ' check for that year.
        If dDif > 0 Then
            Return dFechaA
        Else
            If Dia = 2 And Mes = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    cFecha = (Mes - 1).ToString + "/" + Dia.ToString + "/" + (Date.Now.Year - 1).ToString
                Else
                    cFecha = Mes.ToString + "/" + Dia.ToString + "/" + (Date.Now.Year - 1).ToString
                End If
            Else
                cFecha = Mes.ToString + "/" + Dia.ToString + "/" + (Date.Now.Year - 1).ToString
            End If

            dFechaA = Convert.ToDateTime(cFecha)
            Return dFechaA
        End If
    End Function

End Class
