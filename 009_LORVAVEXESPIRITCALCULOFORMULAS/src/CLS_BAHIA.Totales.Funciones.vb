' Payroll formulas that read and write the totals of concepts, looked up by key in one shared
' concept collection. Each c_ routine takes a worker, a period and that collection and fills some
' totals from others, so call order matters: c_EXEN_DEDUCIBLE_ reads the EXEN total that
' c_EXEN_EXENTOS_NOMINA_ writes, and c_01A_DIVISAS_EXTRANJERAS_ reads CHEQ. The fnAplica routines
' turn captured amounts into totals, taking the first nonzero of Cap1, Cap2 and Cap3. Errors are
' shown in a message box and swallowed, so a failed formula can leave totals half written;
' fnAplicaSaldoSyDeducciones is the one routine here that also rethrows.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_BD
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Net pay is PERC minus DEDU. When DEDU is nonzero, CreaSobreGiro is called with that net,
    ''' whatever its sign, and SGIRO holds the shortfall as a positive amount, or 0 if there is
    ''' none. For example, PERC 1000 and DEDU 1200 give a net of -200 and SGIRO 200. When DEDU is
    ''' zero, SGIRO keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oSueldosPorPagar As Double
                oSueldosPorPagar = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, oSueldosPorPagar, mPERIODO.Clave.Trim)
                    If oSueldosPorPagar < 0 Then
                        Dim oSobreGiro As Double = oSueldosPorPagar * -1
                        .Item("SGIRO").Total = oSobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' The three payment totals are cleared first so that at most one of them carries
                ' the net. A payment type other than the three tested leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The payment type is trimmed and upper-cased, so " cheque" also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = oSueldosPorPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = oSueldosPorPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = oSueldosPorPagar
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CHEQ1 is PERC less the sum of concepts 51, 59, 65 and REDO. For example, 5000 - (300 + 200 +
    ''' 0 + 0.5) = 4499.5. For any other payment type, CHEQ1 keeps whatever it held.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + _
                    .Item("59").Total + _
                    .Item("65").Total + _
                    .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TOTA is set to PERC minus DEDU only for cash payment. For other payment types it is left
    ''' untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The result is assigned, not added, so running this again gives the same EXEN total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oExentosNomina As Double = 0
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' A concept counts if it is a nonzero percepción, or if its key is 49 whatever its
                ' type or total. Either way it counts once, because the whole test runs once per
                ' concept.
                If (oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0) Or oConcepto.Clave.Trim = "49" Then
                    oExentosNomina = oExentosNomina + oConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = oExentosNomina
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FactorSubcidio is read as a percentage. With 40 and EXEN 1000, the factor is 0.4, EXDED gets
    ''' 400 and EXNDE gets 600. When the factor is zero, both keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim oFactorSub As Double = gPARAMS02.FactorSubcidio / 100
                    Dim oExentoDed As Double = .Item("EXEN").Total * oFactorSub
                    Dim oExentoNoDed As Double = .Item("EXEN").Total - oExentoDed
                    .Item("EXDED").Total = oExentoDed
                    .Item("EXNDE").Total = oExentoNoDed
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gravado is summed by Reglamento (80 into PGR1, 86 into PGR2, 79 into PGR3), and other values
    ''' are ignored. The three totals are overwritten, so this replaces anything
    ''' fnREGLAMENTO_IMPUESTOS has added to them.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTotPrimaDominical, _
            oTotDiasFestivosTrabajados, _
            oTotPrimaVacacionales As Double
            oTotPrimaDominical = 0
            oTotDiasFestivosTrabajados = 0
            oTotPrimaVacacionales = 0

            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                Select Case oConcepto.Reglamento
                    Case 80
                        oTotPrimaDominical = oTotPrimaDominical + oConcepto.Gravado
                    Case 86
                        oTotDiasFestivosTrabajados = oTotDiasFestivosTrabajados + oConcepto.Gravado
                    Case 79
                        oTotPrimaVacacionales = oTotPrimaVacacionales + oConcepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = oTotPrimaDominical
            mCONCEPTOS.Item("PGR2").Total = oTotDiasFestivosTrabajados
            mCONCEPTOS.Item("PGR3").Total = oTotPrimaVacacionales

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ValConceptosPorc As String
            ' 2%SN is zeroed before the loop because the loop adds to it.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Both the list and the key are wrapped in commas, so the key must sit between
                ' commas in the list. This stops key 1 from matching inside an entry such as 11.
                ValConceptosPorc = oConcepto.Clave.Trim & ","
                ' InStr returns a position, not a Boolean. The bitwise And with True (-1) keeps
                ' that position nonzero only while every other test holds. Every operand is
                ' evaluated, since And does not short-circuit.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ValConceptosPorc) And _
                    oConcepto.TipoConcepto.Trim = "P" And _
                    oConcepto.Total <> 0 And _
                    oConcepto.Totaliza) Then
                    ' Each total is multiplied by the parameter as stored. With a value of 0.02, a
                    ' total of 1000 adds 20.
                    mCONCEPTOS.Item("2%SN").Total += oConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The day counts are copied from the worker. The pay total is then zeroed: CHEQ for card or
    ''' cheque payment, and TOTA for every other type, blank included.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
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
    ''' This runs only when 01A has a captured amount. Cap1 is converted by TipoCambio, Cap3 is used
    ''' as is, and half of the result feeds 61. When only Cap2 is set, the 01A total is not changed
    ''' and the half stays 0.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim oDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                Dim oDiasAdelantadosIsr As Double = .Item("50").Total
                Dim oConceptoIncapacidad As Double
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        oConceptoIncapacidad = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        oConceptoIncapacidad = .Item("01A").Total / 2
                    End If

                    ' Concept 61 takes the first nonzero capture. Otherwise it gets the half of
                    ' 01A less 65A, stored back as a capture with an incidence, so later runs take
                    ' the Cap1 branch. For example, Cap1 100 at rate 20 gives 2000, half 1000, and
                    ' with 65A 150 concept 61 becomes 850.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = oConceptoIncapacidad - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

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
                        ' CHEQ must already hold its final value here. With 61 at 850 and CHEQ at
                        ' 300, concept 50 becomes 550, and it is saved as Cap1 so later runs reuse
                        ' it.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcPos As Boolean
        Try
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                lcPos = InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only percepciones whose total is still zero are touched, so totals already computed keep
    ''' their Exento and Gravado. A captured one takes its first nonzero Cap. Its whole total is
    ''' then taxable when ClaseCon is NORMAL, with nothing exempt.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "P" And oConcepto.Total = 0 Then
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 <> 0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    End If
                    oConcepto.Exento = 0
                    oConcepto.Gravado = IIf(oConcepto.ClaseCon = "NORMAL", oConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The taxable part, Total less Exento, is added to PGR1, PGR2 or PGR3 by Reglamento. Because
    ''' it uses +=, the totals build up over calls, starting from whatever they held before the
    ''' first call.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Every deducción ends with zero Exento and zero Gravado. A captured one takes its first
    ''' nonzero Cap. An uncaptured one is passed to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is
    ''' set and the concept keeps a balance; otherwise its total is kept.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 <> 0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    ElseIf AplicaSaldos AndAlso oConcepto.IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                    End If
                    oConcepto.Exento = 0
                    oConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
            ' After the message, the error is rethrown so the caller also sees the failure.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it is already past, otherwise last
    ''' year's. For a hire date of 15 March, a run on 10 June returns 15 March of this year, and a
    ''' run on 1 March returns 15 March of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim lcFechaReferencia As Date
        Dim lcFechaEncontrada As Date
        Dim lcDia As Integer
        Dim lcMes As Integer
        Dim lcEncontrada As Boolean
        Dim lcStringDate As String
        lcMes = FechaIngreso.Month
        lcDia = FechaIngreso.Day
        ' A 29 February hire date becomes 28 February in a non-leap year, so the date string can
        ' always be parsed.
        If lcMes = 2 And lcDia = 29 Then
            If Not Date.IsLeapYear(DateTime.Now.Year) Then
                lcStringDate = CStr(lcDia - 1) & "/" & CStr(lcMes) & "/" & DateTime.Now.Year.ToString
            Else
                lcStringDate = CStr(lcDia) & "/" & CStr(lcMes) & "/" & DateTime.Now.Year.ToString
            End If
        Else
            lcStringDate = CStr(lcDia) & "/" & CStr(lcMes) & "/" & DateTime.Now.Year.ToString
        End If
        ' The string is read as day/month/year whatever the current culture.
        lcFechaEncontrada = DateTime.ParseExact(lcStringDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        lcFechaReferencia = lcFechaEncontrada
        ' DateDiff by Day counts midnight boundaries. When the anniversary falls today, the
        ' difference is 0 and the previous year's date is returned.
        Dim oDateDiff As Integer = DateDiff(Microsoft.VisualBasic.DateInterval.Day, lcFechaEncontrada, Date.Now)
        Dim oIsAfterPositive As Boolean = oDateDiff > 0
        If oIsAfterPositive Then
            Return lcFechaReferencia
        End If
        ' Last year gets its own leap-year check, since it may differ from this year's.
        If lcMes = 2 And lcDia = 29 Then
            If Not Date.IsLeapYear(DateTime.Now.Year - 1) Then
                lcStringDate = CStr(lcDia - 1) & "/" & CStr(lcMes) & "/" & CStr(DateTime.Now.Year - 1)
            Else
                lcStringDate = CStr(lcDia) & "/" & CStr(lcMes) & "/" & CStr(DateTime.Now.Year - 1)
            End If
        Else
            lcStringDate = CStr(lcDia) & "/" & CStr(lcMes) & "/" & CStr(DateTime.Now.Year - 1)
        End If
        lcFechaEncontrada = DateTime.ParseExact(lcStringDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        lcFechaReferencia = lcFechaEncontrada
        Return lcFechaReferencia
    End Function

End Class
