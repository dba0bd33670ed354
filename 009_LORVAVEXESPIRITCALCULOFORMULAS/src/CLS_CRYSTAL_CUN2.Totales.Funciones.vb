' Computes a worker's payroll totals inside a collection of concepts looked up by key: the
' deduction sum, net pay routed by payment type (card, cheque or cash), the exempt and deductible
' split, the 2% payroll base, and the foreign-currency bonus chain 01A → 61 → 50. Protected
' helpers apply captured amounts to perceptions and deductions and add taxable amounts to PGR1,
' PGR2 and PGR3. A final helper finds the worker's last anniversary date. The routines share the
' concept collection and the global gPARAMS02, and they read each other's results. DEDU must be
' filled before the payout routines, EXEN before its split, and CHEQ before
' c_01A_DIVISAS_EXTRANJERAS_. Each routine catches its own exceptions and shows them in a message
' box, so a failure can leave totals half updated.
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN2 : Implements I_FORMULARIO

#Region "ESTA VERSION COMPATIBLE CON CLASES BASADAS EN COLECCIONES PARA TODOS LOS DATOS"

#Region "nuevas y los cambios en formulas"

    ''' <summary>
    ''' Sums into DEDU the Total of every concept whose trimmed type is "D" and that has Totaliza
    ''' set. DEDU is zeroed first, so a repeated call rebuilds the sum rather than doubling it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each f As CLS_CONCEPTO In mCONCEPTOS
                If f.TipoConcepto.Trim = "D" And f.Totaliza Then
                    mCONCEPTOS("DEDU").Total += f.Total
                End If
            Next
        Catch ex As Exception
            ' An exception, such as a key that is not in the collection, is shown and swallowed,
            ' so DEDU may keep a partial sum.
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be computed before this runs. TARJ, CHEQ and TOTA
    ''' are all zeroed, and only the one matching the trimmed, uppercased payment type gets the net.
    ''' Example: PERC 8000, DEDU 1500 and type "Cheque" give CHEQ 6500, TARJ 0 and TOTA 0. Any other
    ''' payment type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is read before the zeroing below. It goes negative when deductions
                ' exceed perceptions and is passed on unchanged.
                Dim wTotal As Double = (.Item("PERC").Total - .Item("DEDU").Total)

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = wTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = wTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = wTotal
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same payout routing as c_CHEQ_NOMINA_ELECTRONICA_, preceded by an overdraft step whenever
    ''' DEDU is not zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim wTotal As Double = (.Item("PERC").Total - .Item("DEDU").Total)

                'INSERTAR SOBREGIRO
                If .Item("DEDU").Total <> 0 Then
                    ' Gets the signed net, so a negative amount reaches CreaSobreGiro unchanged,
                    ' and the call happens before SGIRO is set.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, wTotal, mPERIODO.Clave.Trim)
                    ' SGIRO stores the overdraft as a positive amount. Example: PERC 1000 and DEDU
                    ' 1200 give a net of -200 and SGIRO 200. A net of zero or more sets SGIRO to
                    ' 0. When DEDU is zero, SGIRO keeps its earlier value.
                    If wTotal < 0 Then
                        Dim wTo As Double = wTotal * -1 'comisiones vienen negativas
                        .Item("SGIRO").Total = wTo
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = wTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = wTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = wTotal
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment, CHEQ1 becomes PERC less the sum of concepts 51, 59, 65 and
    ''' REDO. Example: PERC 10000 with 51=500, 59=200, 65=300 and REDO=0 gives CHEQ1 9000. For other
    ''' payment types CHEQ1 is left as it was.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Only for cash payment does TOTA receive PERC minus DEDU. For other types TOTA is not zeroed,
    ''' and CHEQ and TARJ are never touched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Adds up Exento across the collection and stores the sum in EXEN, replacing any earlier value
    ''' rather than adding to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lExento1 As Double = 0
            Dim oConcepto As CLS_CONCEPTO

            For Each oConcepto In mCONCEPTOS
                With oConcepto
                    ' A perception counts only when its Total is non-zero, but concept 49 counts
                    ' whatever its type or Total. VB's And/Or do not short-circuit, so type, Total
                    ' and key are all read for every concept.
                    If (.TipoConcepto.Trim = "P" And Not .Total = 0) Or .Clave.Trim = "49" Then
                        lExento1 += .Exento
                    End If
                End With
            Next

            With mCONCEPTOS
                .Item("EXEN").Total = lExento1
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN using FactorSubcidio as a percentage: EXDED gets that share and EXNDE the rest.
    ''' Example: EXEN 1000 and factor 30 give EXDED 300 and EXNDE 700. With a factor of zero, both
    ''' targets keep their earlier values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then


                    Dim gFacte As Double = gPARAMS02.FactorSubcidio / 100

                    Dim gEXNDE As Double = .Item("EXEN").Total * gFacte
                    Dim gExEN As Double = .Item("EXEN").Total - gEXNDE

                    .Item("EXDED").Total = gEXNDE
                    .Item("EXNDE").Total = gExEN

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The delegate's exceptions are caught here and reported under this function's name.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        Finally
        End Try
    End Function

    ' Se incluye al acuerdo para los 2 porciento 07/01/2009
    ''' <summary>
    ''' Suma los dos porciento que son conceptos de percepción y que no se pueden identificar por el totaliza
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The three accumulators are reset before the loop so each call rebuilds them from
            ' scratch.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma lets the key be searched for inside the comma-separated list
                ' Conceptos2pSn. InStr returns a position, and any non-zero position counts as
                ' true.
                Dim lClave2 As String = oConcepto.Clave.Trim & ","

                With [oConcepto]
                    ' A concept feeds the 2% only if it is listed, typed "P", non-zero and marked
                    ' Totaliza. B2%N gathers the plain Totals and 2%SN the Totals times
                    ' _2PorcientoSobreNomina. Example: with a factor of 0.02, Totals 5000 and 3000
                    ' give B2%N 8000 and 2%SN 160.
                    If InStr(gPARAMS02.Conceptos2pSn, lClave2) And .TipoConcepto.Trim = "P" And Not .Total = 0 And .Totaliza Then
                        mCONCEPTOS("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
                        mCONCEPTOS("B2%N").Total += .Total
                    End If
                End With

                With [oConcepto]
                    ' This search uses the bare key without a comma and checks neither type nor
                    ' Total, so any concept whose key occurs in ConceptosIETU adds its Total to
                    ' BIETU.
                    If InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim) Then

                        mCONCEPTOS("BIETU").Total += .Total

                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes
            ' CHEQ for card or cheque payment and TOTA for every other type, unknown ones
            ' included.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        Finally
        End Try

    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try



            With mPERIODO
                With mCONCEPTOS
                    ' The day count comes from the month of the period's start date.
                    Dim lDiasMes As Byte = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim lSueldoNormalNomina As Double = mCONCEPTOS.Item("50").Total

                    Dim lAguinaldoCap1 As Double
                    Dim lAguinaldoCalc As Double

                    ' When 01A has nothing captured, nothing is changed.
                    If mCONCEPTOS.Item("01A").Cap1 = 0 And mCONCEPTOS.Item("01A").Cap2 = 0 And mCONCEPTOS.Item("01A").Cap3 = 0 Then
                        Exit Function
                    End If

                    ' Only the first non-zero capture is used, checked in the order Cap1, Cap2,
                    ' Cap3. Whichever is used, half of 01A is kept as the default for 61.
                    If mCONCEPTOS.Item("01A").Cap1 <> 0 Then
                        ' Cap1 is converted with the exchange rate while Cap2 and Cap3 are taken as they are.
                        ' For example, Cap1 500 at a rate of 20 gives 10000, and half of that,
                        ' 5000, is kept for 61.
                        .Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                        lAguinaldoCap1 = .Item("01A").Total / 2
                    ElseIf mCONCEPTOS.Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = mCONCEPTOS.Item("01A").Cap2
                        lAguinaldoCap1 = .Item("01A").Total / 2
                    ElseIf mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                        lAguinaldoCap1 = .Item("01A").Total / 2
                    End If

                    'Agregado 20101130
                    'Se tiene que observar para si se captura la mitad del aguinaldo
                    If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                        ' A captured 61 overrides the derived half, checked in the order Cap1,
                        ' Cap2, Cap3, and is not registered again as an incidence.
                        .Item("61").Total = mCONCEPTOS.Item("61").Cap1
                    ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                        .Item("61").Total = mCONCEPTOS.Item("61").Cap2
                    ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                        .Item("61").Total = mCONCEPTOS.Item("61").Cap3
                    Else
                        ' With nothing captured, 61 is half of 01A less 65A. Example: 01A 10000
                        ' and 65A 1500 give 61 3500. The result is written back to Cap1, flagged
                        ' Capturado and registered under the worker's key, so it is then treated
                        ' like a captured value.
                        .Item("61").Total = lAguinaldoCap1 - .Item("65A").Total
                        mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                        mCONCEPTOS.Item("61").Capturado = True
                        mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                    End If


                    If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                        ' Cap1 already holds the amount net of CHEQ, so it is used as it is and
                        ' recorded as an incidence.
                        .Item("50").Total = mCONCEPTOS.Item("50").Cap1
                        mCONCEPTOS.Item("50").Capturado = True
                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    ElseIf mCONCEPTOS.Item("50").Cap2 <> 0 Then
                        ' Cap2 or Cap3 only set the Total; the concept is not flagged or
                        ' registered as an incidence.
                        .Item("50").Total = mCONCEPTOS.Item("50").Cap2
                    ElseIf mCONCEPTOS.Item("50").Cap3 <> 0 Then
                        .Item("50").Total = mCONCEPTOS.Item("50").Cap3
                    Else
                        ' An uncaptured 50 becomes 61 minus CHEQ. Example: 61 at 3500 and CHEQ at
                        ' 1200 give 2300. That value is stored in Cap1 and registered the same way
                        ' as a Cap1 capture.
                        mCONCEPTOS.Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = mCONCEPTOS.Item("50").Cap1
                        mCONCEPTOS.Item("50").Capturado = True
                        mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        Finally
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConcepto As CLS_CONCEPTO
            ' Matches each key against ConceptosIETU the same way BIETU is matched above, but the
            ' matching branch changes no total.
            For Each oConcepto In mCONCEPTOS
                With oConcepto
                    If InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim) Then

                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        Finally
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Handles only perception concepts whose Total is still zero, so totals set earlier are kept.
    ''' A concept marked Capturado takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if none.
    ''' Exento is then reset, and Gravado equals the Total for class NORMAL and 0 for any other
    ''' class. The balance, annual, overtime and operation parameters are not read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                           ByVal Operacion As String)

        Try


            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

                'Percepciones
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    'solo los que no se hayan procesado en la captura de incidencias
                    'por ejemplo los que se procesan null, progresiva, ,etc....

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

                    mCONCEPTO.Exento = 0
                    ' IIf evaluates both arguments before choosing, and the class name must match
                    ' "NORMAL" exactly, with no trimming or case folding.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        Finally

        End Try
    End Sub
    '07/02/2011 SE FUSIONAN LOS 3 REGLAMENTOS(FUSION SALARIO G1G2G3)PARA HACERLOS UNO SOLO

    '09/02/2011 Por acuerdo se juntan los 2 reglamentos en uno solo
    'a NUEVO REGLAMENTE COMO ESPIRIT
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '        ESTE ES EL ORIGINAL EN ESPIRIT
        Try

            'Acumula las percepciones para impuestos.
            'Dependiendo su reglamento

            Select Case mCONCEPTO.Reglamento
                ' Adds the taxable part, Total minus Exento, to PGR1 for reglamento 80, PGR2 for
                ' 86 and PGR3 for 79; any other reglamento adds nothing. Example: Total 2000 and
                ' Exento 500 under 86 add 1500 to PGR2. It only accumulates, so each call for the
                ' same concept adds its amount again.
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' For each deduction concept, a captured one takes the first non-zero of Cap1, Cap2 and Cap3,
    ''' or 0, even when its Total is already set. An uncaptured one goes to fnCALCULaSALDoCONCEPTo
    ''' only when AplicaSaldos is true and it manages a balance; otherwise its Total stays
    ''' unchanged. Every deduction ends with Exento and Gravado at zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            '!Calcula saldo y deducciones
            For Each mCONCEPTO In mCONCEPTOS

                'Descuentos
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
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If

                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Builds this year's anniversary of FechaIngreso and returns it if it is already past;
    ''' otherwise it returns the same day one year earlier. A 29 February hire date becomes 28
    ''' February in a non-leap year. Example: if it is March of a non-leap year, the result is 28
    ''' February of the current year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        'Calcula - retorna la fecha del último Aniversario
        Dim Mm As Integer, Dd As Integer
        Dim AniversarioActual As String
        Dim wUltimoAniversario As Date

        Mm = Month(FechaIngreso)
        Dd = Day(FechaIngreso)

        If Mm = 2 And Dd = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' The text is built day/month/year, so Convert.ToDateTime parses it using the
                ' current culture's date order.
                AniversarioActual = CStr(Dd - 1) & "/" & CStr(Mm) & "/" & Date.Now.Year.ToString
            Else
                AniversarioActual = CStr(Dd) & "/" & CStr(Mm) & "/" & Date.Now.Year.ToString
            End If
        Else
            AniversarioActual = CStr(Dd) & "/" & CStr(Mm) & "/" & Date.Now.Year.ToString
        End If

        wUltimoAniversario = Convert.ToDateTime(AniversarioActual)

        ' DateDiff by day counts day boundaries crossed, so an anniversary that falls today gives
        ' 0, and the previous year's date is returned instead.
        If DateDiff(DateInterval.Day, wUltimoAniversario, Date.Now) > 0 Then '11/08/2005
            fnUltimoAniversario = wUltimoAniversario
        Else

            ' The previous year's leap status is checked separately, since it can differ from the
            ' current year's.
            If Mm = 2 And Dd = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    AniversarioActual = CStr(Dd - 1) & "/" & CStr(Mm) & "/" & CStr(Date.Now.Year - 1)
                Else
                    AniversarioActual = CStr(Dd) & "/" & CStr(Mm) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                AniversarioActual = CStr(Dd) & "/" & CStr(Mm) & "/" & CStr(Date.Now.Year - 1)
            End If

            wUltimoAniversario = Convert.ToDateTime(AniversarioActual)
            fnUltimoAniversario = wUltimoAniversario

        End If

    End Function

#End Region


End Class
