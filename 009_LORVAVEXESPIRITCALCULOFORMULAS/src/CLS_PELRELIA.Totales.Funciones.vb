' Payroll totalling steps for one worker and period. Each step reads and writes the Total and
' capture fields of concepts held in a keyed concept collection. Summary steps build DEDU, compute
' the net as PERC minus DEDU, and route that net into at most one of TARJ, CHEQ or TOTA according
' to the worker's TipoPago, so PERC and DEDU must be filled before the payment steps run, and EXEN
' must be filled before its deductible split. Other steps accumulate exempt, payroll-tax and IETU
' bases, fill percepciones and deducciones from captured amounts, and add taxable parts to PGR1
' through PGR3; a separate function finds the last hire-date anniversary. Every method that takes
' the collection catches any exception, shows it in a message box with a label, and leaves
' whatever totals were already written.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds DEDU by zeroing it and then adding the Total of each concept whose trimmed
    ''' TipoConcepto is exactly "D" (case-sensitive) and whose Totaliza is True. For example,
    ''' deductions of 300 and 200 plus a non-totalizing 50 give 500.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim I As CLS_CONCEPTO
            'Calculando las deducciones
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each I In mCONCEPTOS
                If I.TipoConcepto.Trim = "D" And I.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += I.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the net as PERC minus DEDU and writes it to TARJ, CHEQ or TOTA depending on
    ''' TipoPago, which is compared trimmed and upper-cased. All three are zeroed first, so a rerun
    ''' after TipoPago changes leaves no stale amount, and an unrecognised TipoPago leaves all three
    ''' at 0. For example, PERC 8000 and DEDU 1500 put 6500 in CHEQ for "cheque ".
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NetoAPagar As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NetoAPagar
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same routing as c_CHEQ_NOMINA_ELECTRONICA_. First, though, when DEDU is nonzero it
    ''' passes the possibly negative net to CLS_CONCEPTO.CreaSobreGiro, together with the worker
    ''' key, the period's current sequence and the period key.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NetoAPagar As Double = .Item("PERC").Total - .Item("DEDU").Total

                'AUTOMATIZAR CREACION DE SOBREGIRO
                If .Item("DEDU").Total <> 0 Then
                    Dim xClaveTrabajador As String = mTRABAJADOR.Clave.Trim
                    Dim xNumeroNomina As Integer = mPERIODO.SecuenciaActual
                    Dim xClavePeriodo As String = mPERIODO.Clave.Trim

                    CLS_CONCEPTO.CreaSobreGiro(xClaveTrabajador, xNumeroNomina, NetoAPagar, xClavePeriodo)

                    ' SGIRO holds the shortfall as a positive amount. With PERC 1000 and DEDU 1200
                    ' the net is -200, so SGIRO becomes 200 while the payment concept still
                    ' receives -200. When DEDU is 0 this whole block is skipped and SGIRO keeps
                    ' its previous value.
                    If NetoAPagar < 0 Then
                        Dim NetoNegativoAux As Double = NetoAPagar * -1
                        .Item("SGIRO").Total = NetoNegativoAux
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NetoAPagar
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs for card and cheque workers only: CHEQ1 becomes PERC less the sum of concepts 51, 59,
    ''' 65 and REDO. For example, 10000 - (1000 + 500 + 200 + 300) = 8000. Other payment types leave
    ''' CHEQ1 as it was.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = _
                           .Item("PERC").Total - _
                           (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes PERC minus DEDU to TOTA for cash workers only. For every other TipoPago, TOTA is not
    ''' touched, unlike c_CHEQ_NOMINA_ELECTRONICA_, which zeroes it.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - _
                        .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums each matching concept's Exento field, not its Total, into EXEN. The accumulator starts
    ''' at 0, so EXEN is rebuilt on every call.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Exento As Double = 0
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (type "P" and nonzero Total) or key
                ' "49". Concept 49 therefore contributes its Exento whatever its type or Total.
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 _
                    Or Concepto.Clave.Trim = "49" Then
                    Exento += Concepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part and the remainder, treating FactorSubcidio as a
    ''' percentage, so EXEN must already be computed by c_EXEN_EXENTOS_NOMINA_. For example, a
    ''' factor of 60 with EXEN 1000 gives EXDED 600 and EXNDE 400. When the factor is 0, both
    ''' targets keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gParams02.FactorSubcidio <> 0 Then
                    Dim PorCiento As Double = gParams02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * PorCiento
                    Dim NoDeducible As Double = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NoDeducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to GENERA_PERCEPCION_GRAVADA_; this wrapper only adds its
    ''' own error label.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds three accumulators in one pass: 2%SN and its base B2%N from the concepts listed in
    ''' Conceptos2pSn, and BIETU from the concepts listed in ConceptosIETU. The "" &amp; prefix
    ''' turns a Nothing list into an empty string before Replace.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim ConceptoTemp As String
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each Concepto In mCONCEPTOS
                ' A comma goes before the list (spaces removed) and on both sides of the key, so
                ' the key matches only a whole comma-terminated entry of Conceptos2pSn.
                ConceptoTemp = "," & Concepto.Clave.Trim & ","
                ' InStr returns a position, and this And combines it bitwise with Booleans;
                ' because True is -1, any nonzero position keeps the condition true. For example,
                ' a qualifying percepción of 5000 with a _2PorcientoSobreNomina of 0.02 adds 100
                ' to 2%SN and 5000 to B2%N.
                If InStr("," & Replace("" & gParams02.Conceptos2pSn, " ", ""), ConceptoTemp) And _
                    Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 And Concepto.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += Concepto.Total * gParams02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += Concepto.Total
                End If

                ' This test matches the key only as a whole comma-separated entry of
                ' ConceptosIETU. It counts any concept type, whether or not it totalizes.
                If InStr("," & Replace("" & gParams02.ConceptosIETU, " ", "") & ",", "," & Concepto.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total += Concepto.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS. It then zeroes
    ''' CHEQ for card or cheque workers, and TOTA for every other TipoPago, including unrecognised
    ''' ones.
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

    ''' <summary>
    ''' When concept 01A has any captured amount, this derives 01A's Total and then fills 61 and 50
    ''' from it, unless those concepts carry their own captured values. Cap1, Cap2 and Cap3 take
    ''' precedence in that order.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                Dim Sueldo As Double
                Dim Cheques As Double = 0
                Dim Aplica369 As Boolean = .Item("50").Total
                Dim HonorariosSueldos As Double


                'VERIFICAR SI EXISTE EL CONCEPTO 01A
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    'SE DIVIDEN EN DOS EQUITATIVAMENTE
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 is converted with gParams02.TipoCambio, while Cap3 is taken as is;
                        ' in both cases half of the Total feeds 61. For example, Cap1 1000 at a
                        ' rate of 20 gives a Total of 20000 and a HonorariosSueldos of 10000. If
                        ' only Cap2 is set, neither branch runs and HonorariosSueldos stays 0.
                        .Item("01A").Total = .Item("01A").Cap1 * gParams02.TipoCambio
                        HonorariosSueldos = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        HonorariosSueldos = .Item("01A").Total / 2
                    End If
                    'Verificar si Existe la Percepcion
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' With nothing captured for 61, its Total becomes half of 01A less 65A.
                        ' That value is stored as a captured Cap1 and recorded as an incidence for
                        ' the worker, so later passes read it through the Cap1 branch.
                        .Item("61").Total = HonorariosSueldos - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    'Verificar Sin son de $ 369.00 Max
                    If .Item("50").Cap1 <> 0 Then
                        ' A captured Cap1 for 50 is reduced by CHEQ's current Total and written
                        ' back, so this depends on CHEQ already holding its value for this pass.
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' Without captured values, 50 becomes 61's Total less CHEQ, for example
                        ' 9500 - 2000 = 7500, and is saved as a captured incidence in the same way
                        ' as 61.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim ConceptoTemp As String
            Dim EsUnConceptoIETU As Boolean

            For Each Concepto In mCONCEPTOS
                ' InStr gives the 1-based position of the key within ConceptosIETU, or 0 when it
                ' is absent; converting that to Boolean makes any nonzero position True.
                EsUnConceptoIETU = InStr(gParams02.ConceptosIETU, Concepto.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    '06/01/2016
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            ' Fills each percepción whose Total is still 0: a captured one takes its first nonzero
            ' value among Cap1, Cap2 and Cap3, or 0 if all are zero. Concepts with a nonzero Total
            ' are skipped entirely, so calculated amounts are not overwritten here.
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado = True Then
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
                    ' Exento is cleared, and the whole Total counts as Gravado only when ClaseCon
                    ' equals "NORMAL" exactly, with no trimming or case folding; any other class
                    ' gets Gravado 0. For example, a captured Cap2 of 750 in a NORMAL concept
                    ' gives Total 750, Exento 0 and Gravado 750.
                    Concepto.Exento = 0
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for Reglamento 80,
            ' 86 or 79; any other code adds nothing. For example, Total 3000 with Exento 1000
            ' under 86 adds 2000 to PGR2. Because this only accumulates, those totals keep growing
            ' with each call, since nothing here zeroes them.
            With mCONCEPTO
                Select Case .Reglamento
                    Case Is = 80 'LISR 16-A TRABAJADO
                        mCONCEPTOS.Item("PGR1").Total += (.Total - .Exento)
                    Case Is = 86 'LISR 17 FRACCION VIII VACACIONES
                        mCONCEPTOS.Item("PGR2").Total += (.Total - .Exento)
                    Case Is = 79 'LISR 17 FRACCION XII PRIMA VACACIONAL
                        mCONCEPTOS.Item("PGR3").Total += (.Total - .Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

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
            ' Fills each deducción. A captured one takes its first nonzero Cap in the same order
            ' as percepciones, but without requiring its Total to be 0 first, so a capture
            ' replaces any amount already present.
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado = True Then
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
                        'Actualizar Prestamos y Saldos de Prestamos
                        If AplicaSaldos = True AndAlso _
                           Concepto.IsManejaSaldo Then
                            ' Only uncaptured deductions that keep a balance are passed to
                            ' fnCALCULaSALDoCONCEPTo, together with the balance collection and
                            ' Operacion, and only when AplicaSaldos is True. When AplicaSaldos is
                            ' False, their Total stays as found.
                            fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions count as neither exempt nor taxable, so both fields are reset to
                    ' 0 for every "D" concept, captured or not.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that falls strictly before today. The date is
    ''' built as text and parsed by Convert.ToDateTime, so the result depends on the current
    ''' culture's date order.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        ' Dia receives the month and Mes the day, so each text built below reads day, then month,
        ' then year.
        Dim Dia As Integer = FechaIngreso.Month
        Dim Mes As Integer = FechaIngreso.Day
        Dim xFecha As String
        ' Dia 2 with Mes 29 is the 29 February case; in a non-leap year the day becomes 28, so the
        ' text reads day 28, month 2.
        If Dia = 2 And Mes = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                xFecha = (Mes - 1) & "/" & Dia & "/" & Date.Now.Year.ToString
            Else
                xFecha = Mes & "/" & Dia & "/" & Date.Now.Year.ToString
            End If
        Else
            xFecha = Mes & "/" & Dia & "/" & Date.Now.Year.ToString
        End If

        Dim CumpleAnios As DateTime = Convert.ToDateTime(xFecha)
        Dim fecha As Integer = DateDiff(DateInterval.Day, CumpleAnios, Date.Now)

        ' DateDiff counts whole days from this year's anniversary to now, and only a positive
        ' count returns it. On the anniversary itself (a count of 0), or before it, the previous
        ' year's anniversary is built instead, with the same 28 February substitution checked
        ' against that year.
        If fecha > 0 Then
            Return CumpleAnios
        Else
            If Dia = 2 And Mes = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    ' Arithmetic binds tighter than &, so Date.Now.Year - 1 is computed before
                    ' concatenation.
                    xFecha = (Mes - 1) & "/" & Dia & "/" & Date.Now.Year - 1
                Else
                    xFecha = Mes & "/" & Dia & "/" & Date.Now.Year - 1
                End If
            Else
                xFecha = Mes & "/" & Dia & "/" & Date.Now.Year - 1
            End If
            CumpleAnios = Convert.ToDateTime(xFecha)
            Return CumpleAnios
        End If
    End Function

End Class
