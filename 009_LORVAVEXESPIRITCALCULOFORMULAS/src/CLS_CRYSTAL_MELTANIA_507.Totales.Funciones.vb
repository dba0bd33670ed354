' Computes payroll totals for one worker by reading and writing the Total, capture and exempt
' fields of concepts looked up by string key in the shared concepts collection. The c_ functions
' each fill one or more result concepts, such as DEDU, CHEQ, TARJ, TOTA, EXEN, 2%SN and 50.
' Several of them read totals written earlier, so DEDU and PERC must be filled before the net-pay
' splits run, and EXEN before its deductible split. The fnAplica subs turn captured values into
' totals for perceptions and deductions, and fnREGLAMENTO_IMPUESTOS adds taxable amounts into PGR1
' to PGR3. Every routine catches its own exceptions, shows them in a message box and carries on,
' and no c_ function returns a value.
Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

    ''' <summary>
    ''' Resets DEDU, then adds the Total of every concept whose trimmed type is exactly "D"
    ''' (case-sensitive) and whose Totaliza is True; for example, deductions of 100 and 50 give a
    ''' DEDU of 150.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Zeroing first means running the calculation again does not add onto the previous
            ' sum.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim = "D" And vCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts net pay, PERC minus DEDU, into exactly one of TARJ, CHEQ or TOTA according to the
    ''' trimmed, upper-cased payment type, and zeroes the other two. For example, PERC 1000, DEDU
    ''' 150 and type "cheque " give CHEQ 850. An unrecognised type leaves all three at zero, and a
    ''' negative net is stored as it is.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as the previous function, but also records an overdraft when there are
    ''' deductions. With PERC 500 and DEDU 700, Neto is -200: SGIRO becomes 200 and the payment
    ''' concept still receives -200.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' When DEDU is zero, CreaSobreGiro is not called and SGIRO keeps whatever value it
                ' already had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim)
                    If Neto < 0 Then
                        Dim mPA As Double = Neto * -1
                        .Item("SGIRO").Total = mPA
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payers only, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO rather than
    ''' minus DEDU. For example, 1000 - (100 + 0 + 50 + 20) = 830. For cash payers CHEQ1 is left
    ''' unchanged.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only cash payers get TOTA set to PERC minus DEDU; for other payment types TOTA is left as it
    ''' is.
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
    ''' EXEN is overwritten with the sum of Exento over perceptions with a non-zero total, plus
    ''' concept 49 whatever its type or total. Concept 49 is added only once, because both tests sit
    ''' in one condition.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXENTOS As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXENTOS = mEXENTOS + mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, a percentage. For example, EXEN 1000 with factor 30 gives
    ''' EXDED 300 and EXNDE 700. With a factor of 0, both keep their previous values.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    Dim FACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXEDED As Double = .Item("EXEN").Total * FACTOR
                    Dim EXNDE As Double = .Item("EXEN").Total - EXEDED
                    .Item("EXDED").Total = EXEDED
                    .Item("EXNDE").Total = EXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only wraps GENERA_PERCEPCION_GRAVADA_, so that its exceptions are shown in a message box
    ''' instead of propagating.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the payroll-tax amount and its base from listed perceptions, and the BIETU base from
    ''' listed concepts.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCLAVE As String

            ' All three accumulators start from zero, so repeated runs do not double-count.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Spaces are removed from the parameter lists before matching, so a list such as
                ' "01, 02" is matched the same as "01,02".
                mCLAVE = mCONCEPTO.Clave.Trim & ","
                ' The commas around the key mean it matches only a whole entry of
                ' Conceptos2pSn. Only totalling perceptions with a non-zero total count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mCLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' 2%SN grows by each total times the rate parameter, while B2%N keeps the
                    ' untaxed base. For example, if the parameter held 0.02, a perception of 1000
                    ' would add 20 and 1000 respectively.
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + mCONCEPTO.Total
                End If
                ' No type or Totaliza check applies here: any concept whose key is listed in
                ' ConceptosIETU adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, then zeroes CHEQ for
    ''' card or cheque payers and TOTA for every other type. TARJ is not reset here.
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

    ''' <summary>
    ''' Acts only when 01A has a non-zero capture. Cap1 is converted by TipoCambio, while Cap3 is
    ''' taken as already converted. If only Cap2 is set, the 01A total is left unchanged and Ingr
    ''' stays 0. Example: Cap1 1000 at a rate of 20 gives 01A 20000 and Ingr 10000; with 65A 500,
    ''' concept 61 is 9500; with CHEQ 3000, concept 50 is 6500.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim diascal As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim vTOTA As Double = (.Item("50").Total)

                    Dim Ingr As Double

                    If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then

                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio  'Esto hace la convercion a Pesos del sueldo capturado.
                            ' Ingr is half of the converted amount and is the default source for
                            ' concept 61.
                            Ingr = .Item("01A").Total / 2
                        Else
                            If .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                Ingr = .Item("01A").Total / 2
                            End If
                        End If

                        'GUARDA EL MONTO TOTAL QUE ES EL PAGO NETO
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        Else
                            If .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            Else
                                If .Item("61").Cap3 <> 0 Then
                                    .Item("61").Total = .Item("61").Cap3
                                Else
                                    ' With no capture at all, 61 becomes Ingr minus 65A. It is
                                    ' then flagged as captured in Cap1, so fnAplicaPercepciones
                                    ' reads it back as a capture on a later pass.
                                    .Item("61").Total = Ingr - .Item("65A").Total
                                    .Item("61").Cap1 = .Item("61").Total
                                    .Item("61").Capturado = True
                                    .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                                End If
                            End If
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 itself is reduced by CHEQ, so each further run subtracts CHEQ
                            ' from the already reduced value again.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        Else
                            If .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            Else
                                If .Item("50").Cap3 <> 0 Then
                                    .Item("50").Total = .Item("50").Cap3
                                Else
                                    ' Without a capture, 50 is the amount of 61 left after CHEQ,
                                    ' and it is stored as a capture the same way as 61.
                                    .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                    .Item("50").Total = .Item("50").Cap1
                                    .Item("50").Capturado = True
                                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                End If
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each MCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, MCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next MCONCEPTO
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each perception whose total is still zero, a captured concept takes the first non-zero
    ''' of Cap1, Cap2 and Cap3, or 0 if all are zero. Exento is then cleared, and Gravado is set to
    ''' the total only when ClaseCon is "NORMAL". Perceptions that already have a non-zero total are
    ''' skipped entirely. For example, a captured NORMAL concept with only Cap2 300 gets Total 300
    ''' and Gravado 300.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    'Registramos manualmente Capturados para P
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, of one concept to PGR1, PGR2 or PGR3 when
    ''' Reglamento is 80, 86 or 79; any other value adds nothing. Nothing here zeroes those totals,
    ''' so they keep adding to whatever they already hold.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 86
                        .Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 79
                        .Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. Captured ones
    ''' take the first non-zero capture value, or 0. The others go to fnCALCULaSALDoCONCEPTo only
    ''' when AplicaSaldos is set and the concept handles a balance. Exento and Gravado end up at
    ''' zero for every deduction.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    'Registramos manualmente Capturados para D
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        'Si hay aplica saldos
                        If AplicaSaldos Then If mCONCEPTO.IsManejaSaldo Then Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that lies strictly before today.
    ''' Example: hired on 15/03, checked on 10/06, this year's 15/03 is returned; checked on 01/02,
    ''' last year's 15/03 is returned.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim STRFECHA As String
        Dim FECHAFINAL As Date
        Dim f As Date

        Dim mMES As Integer = FechaIngreso.Month
        Dim mDIA As Integer = FechaIngreso.Day
        Dim mMes2 As Integer = mMES

        ' A 29 February hire date becomes 28 February in a non-leap year, so the day/month/year
        ' string can be parsed.
        If mMES = 2 And mDIA = 29 And Not Date.IsLeapYear(Date.Now.Year) Then
            STRFECHA = CStr(mDIA - 1) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
        Else
            STRFECHA = mDIA & "/" & mMES & "/" & Date.Now.Year.ToString
        End If

        FECHAFINAL = Convert.ToDateTime(STRFECHA)

        ' Only a positive whole-day difference counts, so on the anniversary day itself the
        ' function falls through and returns last year's date.
        If CInt(DateDiff(DateInterval.Day, FECHAFINAL, Date.Now)) > 0 Then
            f = FECHAFINAL
            fnUltimoAniversario = CDate(f)
            Exit Function
        End If

        ' The same leap-year adjustment is applied for the previous year, which is returned
        ' whenever this year's date is today or still ahead.
        If mMes2 = 2 And mDIA = 29 And Not Date.IsLeapYear(CInt(Date.Now.Year - 1)) Then
            STRFECHA = CStr(mDIA - 1) & "/" & CStr(mMES) & "/" & CStr(Date.Now.Year - 1)
        Else
            STRFECHA = mDIA & "/" & mMES & "/" & CStr(Date.Now.Year - 1)
        End If

        FECHAFINAL = Convert.ToDateTime(STRFECHA)
        fnUltimoAniversario = CDate(FECHAFINAL)

    End Function

End Class
