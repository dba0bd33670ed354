' Computes payroll totals for one worker and period by reading and writing the Total, Exento,
' Gravado and captured Cap1–Cap3 fields of concepts in a shared collection keyed by concept code.
' The routines feed each other only through that collection: DEDU and PERC give the net pay that
' is routed to TARJ, CHEQ or TOTA by the worker's payment type, and EXEN feeds the EXDED/EXNDE
' split. A routine that runs before its inputs are set reads whatever those totals already hold,
' so call order matters. Rates and concept lists come from the global gPARAMS02. The protected
' helpers fill perception and deduction totals from captured values or balances, sort taxable
' amounts by regulation, and a date helper finds the last hire-date anniversary.
Imports MinetraCore.v5._25
Imports MinetraLogic.v5._25
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ProcLorvavex.v5._25
Imports System.Data.SqlClient
Imports System.Math
Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO

 ''' <summary>
 ''' Every routine catches all errors and shows a message. Most then let the calculation go on,
 ''' so a failed step leaves totals partly updated; the foreign currency routine passes the error on.
 ''' </summary>
 Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConc As CLS_CONCEPTO
            ' DEDU is cleared first so repeated runs recompute rather than accumulate; only
            ' concepts of type "D" flagged Totaliza are added, e.g. deductions of 300 and 200 give
            ' DEDU = 500.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each oConc In mCONCEPTOS
                If oConc.TipoConcepto.Trim = "D" And oConc.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += oConc.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim OConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dNetoPagar As Double

            OConceptos = mCONCEPTOS
            ' Net pay is perceptions minus deductions, so PERC and DEDU must already be computed;
            ' e.g. PERC 5000 and DEDU 1200 give 3800.
            dNetoPagar = OConceptos.Item("PERC").Total - OConceptos.Item("DEDU").Total

            ' All three payment totals are zeroed so that only the one matching the payment type
            ' carries the net; a type other than the three listed leaves all of them at zero.
            OConceptos.Item("CHEQ").Total = 0
            OConceptos.Item("TOTA").Total = 0
            OConceptos.Item("TARJ").Total = 0
            ' The payment type is trimmed and upper-cased, so "tarjeta " and "TARJETA" match
            ' alike.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                OConceptos.Item("TARJ").Total = dNetoPagar

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                OConceptos.Item("CHEQ").Total = dNetoPagar

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                OConceptos.Item("TOTA").Total = dNetoPagar
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim OTRABAJADOR As CLS_TRABAJADORc
            Dim OPERIODO As CLS_PERIODO
            Dim OConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dNetoPagar As Double

            OTRABAJADOR = mTRABAJADOR
            OPERIODO = mPERIODO
            OConceptos = mCONCEPTOS
            ' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step added when
            ' deductions exist.
            dNetoPagar = OConceptos.Item("PERC").Total - OConceptos.Item("DEDU").Total
            ' With no deductions SGIRO is not written and keeps its previous value.
            If OConceptos.Item("DEDU").Total <> 0 Then
                ' SI HAY DEDUCCIONES
                CLS_CONCEPTO.CreaSobreGiro(OTRABAJADOR.Clave.Trim, OPERIODO.SecuenciaActual, dNetoPagar, OPERIODO.Clave.Trim)
                ' A negative net becomes a positive overdraft amount, e.g. PERC 1000 and DEDU 1300
                ' give a net of -300 and SGIRO = 300; the negative net is still written to the
                ' payment concept below.
                If dNetoPagar < 0 Then
                    Dim dSobreGiro As Double = dNetoPagar * -1
                    OConceptos.Item("SGIRO").Total = dSobreGiro
                Else
                    OConceptos.Item("SGIRO").Total = 0
                End If


            End If
            OConceptos.Item("CHEQ").Total = 0
            OConceptos.Item("TOTA").Total = 0
            OConceptos.Item("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                OConceptos.Item("TARJ").Total = dNetoPagar

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                OConceptos.Item("CHEQ").Total = dNetoPagar

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                OConceptos.Item("TOTA").Total = dNetoPagar
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim OConceptos As CLS_COLLECTION_CONCEPTOS
            ' Only card and cheque payments get CHEQ1; for any other type CHEQ1 keeps its previous
            ' value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                OConceptos = mCONCEPTOS
                ' CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO, e.g. 5000 − (400 + 100
                ' + 250 + 50) = 4200.
                OConceptos.Item("CHEQ1").Total = OConceptos.Item("PERC").Total - ((OConceptos.Item("51").Total + OConceptos.Item("59").Total + OConceptos.Item("65").Total) + OConceptos.Item("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim OConceptos As CLS_COLLECTION_CONCEPTOS
            ' Only cash payment writes TOTA here; for other types TOTA is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                OConceptos = mCONCEPTOS
                OConceptos.Item("TOTA").Total = OConceptos.Item("PERC").Total - OConceptos.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConc As CLS_CONCEPTO
            ' The exempt sum is built in a local and assigned once, so EXEN is overwritten on
            ' every run.
            Dim Exen As Double = 0
            For Each oConc In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (perception with nonzero total) Or
                ' (key "49"); concept 49 contributes its exempt part whatever its type or total.
                If oConc.TipoConcepto.Trim = "P" And oConc.Total <> 0 _
                   Or oConc.Clave.Trim = "49" Then
                    Exen += oConc.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exen
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim OPARMS As CLS_PARAMS02
            Dim OConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dPorcentajeDeducible As Double
            Dim dMontoDeducible As Double
            Dim dMontoNoDeducible As Double

            OPARMS = gPARAMS02
            OConceptos = mCONCEPTOS
            ' A zero factor skips the split, leaving EXDED and EXNDE with their previous values.
            If OPARMS.FactorSubcidio <> 0 Then
                ' The factor is a percentage; e.g. 40 gives 0.4, so EXEN 1000 splits into EXDED
                ' 400 and EXNDE 600.
                dPorcentajeDeducible = (OPARMS.FactorSubcidio) / 100
                dMontoDeducible = OConceptos.Item("EXEN").Total * dPorcentajeDeducible
                dMontoNoDeducible = OConceptos.Item("EXEN").Total - dMontoDeducible

                OConceptos.Item("EXDED").Total = dMontoDeducible
                OConceptos.Item("EXNDE").Total = dMontoNoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oConc As CLS_CONCEPTO
            Dim ConcAnalizar As String

            ' The three accumulators are reset before the loop since both checks below add with
            ' +=.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each oConc In mCONCEPTOS
                ConcAnalizar = oConc.Clave.Trim & ","
                ' InStr returns a position, so any nonzero result counts as found; spaces are
                ' stripped from the list and a comma is put before both list and key, so the key
                ' must appear in the list preceded and followed by a comma. Matching perceptions
                ' with a nonzero total that are flagged Totaliza add total × rate to 2%SN and the
                ' plain total to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ConcAnalizar) And oConc.TipoConcepto.Trim = "P" And oConc.Total <> 0 And oConc.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += oConc.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += oConc.Total
                End If

                ' Here the key is matched as a whole comma-delimited entry of ConceptosIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & oConc.Clave.Trim & ",") Then
                    ' Unlike the check above, any concept type and a zero total are accepted here.
                    mCONCEPTOS.Item("BIETU").Total += oConc.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Disability and absence day counts are copied from the worker into the DINCAP and
            ' DAUS concepts.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque both clear CHEQ; every other payment type, including unknown ones,
            ' clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasPagos As Double
            Dim mobjPeriodo As CLS_PERIODO
            Dim mobjConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dTotalDolares As Double
            Dim dTotal50 As Double

            mobjPeriodo = mPERIODO
            mobjConceptos = mCONCEPTOS
            ' These locals only alias the parameters, so every write below changes the caller's
            ' collection.
            DiasPagos = System.DateTime.DaysInMonth(Year(mobjPeriodo.FechaInicial), Month(mobjPeriodo.FechaInicial))
            dTotal50 = mobjConceptos.Item("50").Total

            ' Nothing happens unless 01A has some captured value.
            If mobjConceptos.Item("01A").Cap1 <> 0 Or mobjConceptos.Item("01A").Cap2 <> 0 Or mobjConceptos.Item("01A").Cap3 <> 0 Then

                ' Cap1 is taken as a foreign amount converted at TipoCambio, while Cap3 is taken
                ' as final; e.g. Cap1 100 at rate 20 gives 01A = 2000 and dTotalDolares = 1000. If
                ' only Cap2 is set, 01A.Total is not written and dTotalDolares stays 0.
                If mobjConceptos.Item("01A").Cap1 <> 0 Then

                    mobjConceptos.Item("01A").Total = mobjConceptos.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    dTotalDolares = mobjConceptos.Item("01A").Total / 2

                ElseIf mobjConceptos.Item("01A").Cap3 <> 0 Then

                    mobjConceptos.Item("01A").Total = mobjConceptos.Item("01A").Cap3
                    dTotalDolares = mobjConceptos.Item("01A").Total / 2

                End If

                ' A captured 61 value wins in the order Cap1, Cap2, Cap3.
                If mobjConceptos.Item("61").Cap1 <> 0 Then
                    mobjConceptos.Item("61").Total = mobjConceptos.Item("61").Cap1

                ElseIf mobjConceptos.Item("61").Cap2 <> 0 Then
                    mobjConceptos.Item("61").Total = mobjConceptos.Item("61").Cap2

                ElseIf mobjConceptos.Item("61").Cap3 <> 0 Then
                    mobjConceptos.Item("61").Total = mobjConceptos.Item("61").Cap3
                Else
                    ' Without a capture, 61 is half of 01A minus 65A, e.g. 1000 − 150 = 850; the
                    ' result is stored into Cap1, marked Capturado and recorded as an incidence
                    ' for the worker.
                    mobjConceptos.Item("61").Total = dTotalDolares - mobjConceptos.Item("65A").Total
                    mobjConceptos.Item("61").Cap1 = mobjConceptos.Item("61").Total
                    mobjConceptos.Item("61").Capturado = True
                    mobjConceptos.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' A captured Cap1 for 50 is reduced by CHEQ, and the reduced amount is written
                ' back into Cap1, flagged and recorded, so CHEQ must already be computed.
                If mobjConceptos.Item("50").Cap1 <> 0 Then
                    mobjConceptos.Item("50").Cap1 = mobjConceptos.Item("50").Cap1 - mobjConceptos.Item("CHEQ").Total
                    mobjConceptos.Item("50").Total = mobjConceptos.Item("50").Cap1
                    mobjConceptos.Item("50").Capturado = True
                    mobjConceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                ElseIf mobjConceptos.Item("50").Cap2 <> 0 Then
                    mobjConceptos.Item("50").Total = mobjConceptos.Item("50").Cap2

                ElseIf mobjConceptos.Item("50").Cap3 <> 0 Then

                    mobjConceptos.Item("50").Total = mobjConceptos.Item("50").Cap3
                Else
                    ' Without a capture, 50 is 61 minus CHEQ, e.g. 850 − 300 = 550, stored and
                    ' recorded like 61 above.
                    mobjConceptos.Item("50").Cap1 = mobjConceptos.Item("61").Total - mobjConceptos.Item("CHEQ").Total
                    mobjConceptos.Item("50").Total = mobjConceptos.Item("50").Cap1
                    mobjConceptos.Item("50").Capturado = True
                    mobjConceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
            ' After the message the error is rethrown, so the caller sees the failure.
            Throw
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConc As CLS_CONCEPTO
            For Each oConc In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, oConc.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim oConc As CLS_CONCEPTO

            For Each oConc In mCONCEPTOS
                ' Only perceptions whose total is still zero are filled; those with a computed
                ' total are left untouched.
                If oConc.TipoConcepto.Trim.ToUpper = "P" And oConc.Total = 0 Then
                    ' Captured amounts are taken in the order Cap1, Cap2, Cap3; an uncaptured
                    ' concept keeps its total of zero.
                    If oConc.Capturado Then
                        If oConc.Cap1 <> 0 Then
                            oConc.Total = oConc.Cap1

                        ElseIf oConc.Cap2 <> 0 Then
                            oConc.Total = oConc.Cap2

                        ElseIf oConc.Cap3 <> 0 Then
                            oConc.Total = oConc.Cap3
                        Else
                            oConc.Total = 0
                        End If
                    End If
                    ' Exempt is reset, and the whole total is taxable only for class "NORMAL"; any
                    ' other class gets Gravado 0.
                    oConc.Exento = 0
                    oConc.Gravado = IIf(oConc.ClaseCon = "NORMAL", oConc.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part (total minus exempt) is added to PGR1, PGR2 or PGR3 for regulations
            ' 80, 86 and 79; other regulations add nothing, and the targets are not reset here.
            Select Case mCONCEPTO.Reglamento
                Case 80 'PASES VALES, TARJETAS DE DESPENSA
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86 'DESCUENTOS AL IMPUESTO
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim oConc As CLS_CONCEPTO

            For Each oConc In mCONCEPTOS
                ' Every deduction ends with Exento and Gravado set to zero, whichever branch sets
                ' its total.
                If oConc.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured amounts take precedence in the order Cap1, Cap2, Cap3, with zero
                    ' when none is set.
                    If oConc.Capturado Then
                        If oConc.Cap1 <> 0 Then
                            oConc.Total = oConc.Cap1

                        ElseIf oConc.Cap2 <> 0 Then
                            oConc.Total = oConc.Cap2

                        ElseIf oConc.Cap3 <> 0 Then
                            oConc.Total = oConc.Cap3
                        Else
                            oConc.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions are computed from balances only when AplicaSaldos
                        ' is set and the concept keeps a balance; otherwise their total is left
                        ' unchanged.
                        If AplicaSaldos Then
                            If oConc.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oConc, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    oConc.Exento = 0
                    oConc.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(FechaIngreso As DateTime) As DateTime
        '-----------------------------------------------------------------------
        ' fnUltimoAniversario()
        ' Calcula la fecha del ultimo aniversario
        '-----------------------------------------------------------------------

        Dim mes As Integer
        ' The anniversary is first tried in the current year; a 29 February hire date becomes 28
        ' February when that year is not a leap year.
        Dim dia As Integer
        Dim Fechaf As String
        Dim FechaG As DateTime
        Dim FechaResultado As DateTime

        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        If mes = 2 And dia = 29 Then
            If Not DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                ' Built as day/month/year text, e.g. a hire on 15 March gives "15/3/" followed by
                ' the current year.
                Fechaf = (dia - 1).ToString + "/" + mes.ToString + "/" + System.DateTime.Now.Year.ToString
            Else
                Fechaf = Format(dia) + "/" + Format(mes) + "/" + Format$(System.DateTime.Now.Year)
            End If
        Else
            Fechaf = dia.ToString + "/" + mes.ToString + "/" + System.DateTime.Now.Year.ToString
        End If

        ' The text is parsed back into a date for comparison with today.
        FechaG = Convert.ToDateTime(Fechaf)
        ' Only a date strictly before now counts; if this year's anniversary is still ahead, the
        ' previous year's date is used instead, with the same 29 February handling.
        If CInt(DateDiff(DateInterval.Day, FechaG, System.DateTime.Now)) > 0 Then
            FechaResultado = FechaG
        Else
            If mes = 2 And dia = 29 Then
                If Not DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    Fechaf = (dia - 1).ToString + "/" + mes.ToString + "/" + (System.DateTime.Now.Year - 1).ToString
                Else
                    Fechaf = dia.ToString + "/" + mes.ToString + "/" + (System.DateTime.Now.Year - 1).ToString
                End If
            Else
                Fechaf = dia.ToString + "/" + mes.ToString + "/" + (System.DateTime.Now.Year - 1).ToString

            End If
            FechaResultado = Convert.ToDateTime(Fechaf)
        End If

        Return FechaResultado

    End Function

End Class
