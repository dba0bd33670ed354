' Computes one worker's closing payroll totals by reading and overwriting entries of a concept
' collection keyed by short codes such as PERC, DEDU, TOTA, EXEN and REMA. Each method takes the
' worker, the period and the collection, and writes its results back into the Total or Cap3 of
' named concepts instead of returning them, so the methods depend on one another's output. Exempt
' sums feed the deductible split, TOTA and CHEQ feed REMA, and REMA and REMA.Cap3 feed the support
' concepts. Methods with _R_ in their name fill a parallel set of keys ending in R, often with a
' different rule. Settings such as FactorSubcidio, the concept lists and the operating mode come
' from the shared gPARAMS02 object, and any exception is shown in a message box and swallowed.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_METODOS_CALCULO
Imports ESPIRIT_INVERT

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO
    ''' <summary>
    ''' For card or cheque payees, CHEQ1 becomes PERC minus concepts 51, 59, 65 and REDO; for
    ''' example, PERC 10000 with 800, 200, 0 and 100 gives 8900. Other payment types leave CHEQ1
    ''' untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The payment type is trimmed and upper-cased first, so " tarjeta " also matches; a
            ' null TipoPago throws on Trim and ends in the catch below.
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
    ''' Applies only to cash payees: TOTA becomes net pay, PERC minus DEDU, so 10000 - 2300 = 7700.
    ''' c_REMA_REMANENTE_ later subtracts this TOTA from the captured amount.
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
    ''' Overwrites EXEN with the sum of Exento over every perception whose Total is non-zero, plus
    ''' concept 49 whatever its type or total. With nothing qualifying, EXEN is set to 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim EXEN As Double = 0
            For Each CONCEPTO In mCONCEPTOS
                ' The Or lets key 49 count unconditionally, while a perception with Total 0 is
                ' skipped even if its Exento is non-zero.
                If (CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0) Or CONCEPTO.Clave.Trim = "49" Then
                    EXEN += CONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = EXEN
        Catch ex As Exception
            ' EXEN is only written after the loop, so a failure inside the loop leaves its
            ' previous value in place.
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike c_EXEN_EXENTOS_NOMINA_, no filter is applied: the Exento of every concept, of any
    ''' type or total, goes into EXENR.
    ''' </summary>
    Public Function c_EXEN_R_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim EXEN As Double = 0
            For Each CONCEPTO In mCONCEPTOS
                EXEN += CONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXENR").Total = EXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_R_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the percentage FactorSubcidio. With factor 60 and EXEN 1000, EXDED gets 600
    ''' and EXNDE gets 400. It reads EXEN, so c_EXEN_EXENTOS_NOMINA_ has to run first in the same
    ''' pass.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A zero factor skips the split entirely, so EXDED and EXNDE keep whatever they
                ' already held instead of being zeroed.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FACC As Double = gPARAMS02.FactorSubcidio / 100
                    Dim deduc As Double = .Item("EXEN").Total * FACC
                    Dim nodeduc As Double = .Item("EXEN").Total - deduc
                    .Item("EXDED").Total = deduc
                    .Item("EXNDE").Total = nodeduc
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Performs the same percentage split on EXENR and writes EXDEDR and EXNDER, so
    ''' c_EXEN_R_EXENTOS_NOMINA_ has to fill EXENR first.
    ''' </summary>
    Public Function c_EXEN_R_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FACC As Double = gPARAMS02.FactorSubcidio / 100
                    Dim deduc As Double = .Item("EXENR").Total * FACC
                    Dim nodeduc As Double = .Item("EXENR").Total - deduc
                    .Item("EXDEDR").Total = deduc
                    .Item("EXNDER").Total = nodeduc
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_R_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Groups the taxed amount Gravado by the concept's Reglamento value: 80 goes into PGR1, 86
    ''' into PGR2 and 79 into PGR3, and any other value is ignored. All three keys are overwritten
    ''' on each call, so a group with no concepts becomes 0.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim PGR1 As Double = 0
            Dim PGR2 As Double = 0
            Dim PGR3 As Double = 0
            For Each CONCEPTO In mCONCEPTOS
                Select Case CONCEPTO.Reglamento
                    Case 80 : PGR1 += CONCEPTO.Gravado
                    Case 86 : PGR2 += CONCEPTO.Gravado
                    Case 79 : PGR3 += CONCEPTO.Gravado
                End Select
            Next
            ' The three writes happen one after another, so if a later one throws, the earlier
            ' ones have already taken effect.
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Performs the same grouping as c_PGR1_PERCEPCION_GRAVADA_ and writes it to PGR1R, PGR2R and
    ''' PGR3R.
    ''' </summary>
    Public Function c_PGR1_R_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim PGR1R As Double = 0
            Dim PGR2R As Double = 0 '86
            Dim PGR3R As Double = 0
            For Each CONCEPTO In mCONCEPTOS
                Select Case CONCEPTO.Reglamento
                    Case 80 : PGR1R += CONCEPTO.Gravado
                    Case 86 : PGR2R += CONCEPTO.Gravado
                    Case 79 : PGR3R += CONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1R").Total = PGR1R
            mCONCEPTOS.Item("PGR2R").Total = PGR2R
            mCONCEPTOS.Item("PGR3R").Total = PGR3R
        Catch ex As Exception
            MessageBox.Show("c_PGR1_R_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the payroll-tax amount and base, plus the IETU base, from comma-separated concept
    ''' lists in the settings. The three result keys are zeroed first so that a repeated call does
    ''' not add onto old values.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CADENA As String
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                CADENA = CONCEPTO.Clave.Trim & ","
                ' Spaces are stripped from the list, a comma is put in front, and the key is
                ' searched as ",key,", so key 5 cannot match inside 15. InStr returns a position,
                ' which VB combines bitwise with the Boolean tests (True is -1), so any found
                ' position keeps the condition true. Only perceptions with a non-zero Total and
                ' Totaliza set count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CADENA) And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    ' For example, a Total of 5000 with a _2PorcientoSobreNomina multiplier of
                    ' 0.03 adds 150 to 2%SN and 5000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += CONCEPTO.Total
                End If
                'IETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPTO.Clave.Trim & ",") > 0 Then
                    ' This test is independent of the payroll-tax one: any concept listed in
                    ' ConceptosIETU adds its Total, whatever its type or sign. The list gets
                    ' commas on both ends, so with "15,20" both ",15," and ",20," are found while
                    ' ",5," is not.
                    mCONCEPTOS.Item("BIETU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same list matching for the R keys but only requires type P, ignoring Total and
    ''' Totaliza. It does not zero 2%SNR, B2%NR or BIETUR first, so each call adds onto their
    ''' current values.
    ''' </summary>
    Public Function c_DOS_R_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CADENA As String
            For Each CONCEPTO In mCONCEPTOS
                CADENA = CONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CADENA) And CONCEPTO.TipoConcepto.Trim = "P" Then
                    mCONCEPTOS.Item("2%SNR").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%NR").Total += CONCEPTO.Total
                End If
                'IETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPTO.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETUR").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_R_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when the operating mode's first letter is A. REMA is reset to 0 and, when a
    ''' positive amount was captured in Cap1, becomes Cap1 minus what TOTA, CHEQ and TARJ already
    ''' pay, for example 10000 - (0 + 6000 + 0) = 4000. In other modes REMA keeps its previous
    ''' value.
    ''' </summary>
    Public Function c_REMA_REMANENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    .Item("REMA").Total = 0
                    If .Item("REMA").Cap1 > 0 Then
                        .Item("REMA").Total = .Item("REMA").Cap1 - (.Item("TOTA").Total + .Item("CHEQ").Total + .Item("TARJ").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_REMA_REMANENTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Starts the support chain by storing in REMA.Cap3 the amount still to distribute. The study,
    ''' breakfast and retirement supports then draw that amount down, so this method must run after
    ''' c_REMA_REMANENTE_ and before them.
    ''' </summary>
    Public Function c_AEAD_APOYO_ACT_DEPORTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Tope As Double = 15000.0R
                ' The ceiling of 15000 is halved to 7500 when the period category starts with S.
                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" Then
                    Tope = Tope / 2
                End If
                .Item("REMA").Cap3 = .Item("REMA").Total - (.Item("TOTA").Total + .Item("CHEQ").Total) ' TOTAL NECESARIO PARA CALCULAR APOYOS
                'NOTA: EN NOMINAS QUE NO TIENEN(EFECTIVO, CHEQUE O TARJETA), TOTAL SE TIENE QUE SACAR CON TODOS LOS CONCEPTOS, POR EJEMBLO LA 1_QQ

                If .Item("AEAD").Capturado Then
                    ' A captured value is used as is and does not reduce Cap3.
                    .Item("AEAD").Total = .Item("AEAD").Cap1
                Else
                    ' The ceiling test uses REMA.Total. Above the ceiling, AEAD is 0 and Cap3
                    ' stays whole for the next supports; otherwise AEAD takes all of Cap3 and
                    ' leaves it at 0. For example, REMA 5000, TOTA 1000 and CHEQ 500 give Cap3
                    ' 3500, AEAD 3500 and a final Cap3 of 0.
                    If .Item("REMA").Total > 0 And .Item("REMA").Total > Tope Then
                        .Item("AEAD").Total = 0
                    Else
                        .Item("AEAD").Total = .Item("REMA").Cap3
                        .Item("REMA").Cap3 -= .Item("AEAD").Total
                    End If
                    ' Clamping comes after Cap3 was reduced, so a negative Cap3 is zeroed by
                    ' subtracting itself while AEAD still ends at 0.
                    If .Item("AEAD").Total < 0 Then .Item("AEAD").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEAD_APOYO_ACT_DEPORTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' With a ceiling of 0, a positive REMA sets AEADR to 0; otherwise AEADR takes REMA.Total,
    ''' which is then zero or negative, so REMA -50 gives -50. A captured Cap1 overrides both cases.
    ''' </summary>
    Public Function c_AEAD_R_APOYO_ACT_DEPORTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Tope As Double = 0
                If .Item("AEADR").Capturado Then
                    .Item("AEADR").Total = .Item("AEADR").Cap1
                ElseIf .Item("REMA").Total > 0 And .Item("REMA").Total > Tope Then
                    .Item("AEADR").Total = Tope
                Else : .Item("AEADR").Total = .Item("REMA").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEAD_R_APOYO_ACT_DEPORTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The ceiling is 18750, or 9375 for categories starting with S. AEBE takes the ceiling when
    ''' Cap3 exceeds it and all of Cap3 otherwise, and Cap3 is reduced by that amount. For example,
    ''' Cap3 20000 in an S category gives AEBE 9375 and leaves 10625 for the breakfast support.
    ''' </summary>
    Public Function c_AEBE_APOYO_BECAS_ESTUDIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Tope As Double = 18750.0R
                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" Then
                    Tope = Tope / 2
                End If
                If .Item("AEBE").Capturado Then
                    .Item("AEBE").Total = .Item("AEBE").Cap1
                Else
                    If .Item("REMA").Cap3 > 0 And .Item("REMA").Cap3 > Tope Then
                        .Item("AEBE").Total = Tope
                    Else
                        .Item("AEBE").Total = .Item("REMA").Cap3
                    End If
                    .Item("REMA").Cap3 -= .Item("AEBE").Total
                    ' As in the sports support, a negative Cap3 is first subtracted from itself,
                    ' leaving Cap3 at 0, and only then is AEBE clamped to 0.
                    If .Item("AEBE").Total < 0 Then .Item("AEBE").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEBE_APOYO_BECAS_ESTUDIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured and REMA is positive, AEBER is REMA times 0.3774, so 4000 gives 1509.6. A
    ''' zero or negative REMA leaves AEBER unchanged instead of zeroing it.
    ''' </summary>
    Public Function c_AEBE_R_APOYO_BECAS_ESTUDIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AEBER").Capturado Then
                    .Item("AEBER").Total = .Item("AEBER").Cap1
                ElseIf .Item("REMA").Total > 0 Then
                    .Item("AEBER").Total = .Item("REMA").Total * 0.3774
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEBE_R_APOYO_BECAS_ESTUDIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same draw-down as the study support with a ceiling of 10000, or 5000 for S
    ''' categories. Continuing the example, Cap3 10625 gives AEDE 5000 and leaves 5625 for
    ''' c_AERE_APOYO_RETIRO_.
    ''' </summary>
    Public Function c_AEDE_APOYO_DESAYUNO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Tope As Double = 10000.0R
                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" Then
                    Tope = Tope / 2
                End If
                If .Item("AEDE").Capturado Then
                    .Item("AEDE").Total = .Item("AEDE").Cap1
                Else
                    If .Item("REMA").Cap3 > 0 And .Item("REMA").Cap3 > Tope Then
                        .Item("AEDE").Total = Tope
                    Else
                        .Item("AEDE").Total = .Item("REMA").Cap3
                    End If
                    .Item("REMA").Cap3 -= .Item("AEDE").Total
                    If .Item("AEDE").Total < 0 Then .Item("AEDE").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEDE_APOYO_DESAYUNO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, AEDER is 0.0565 times a positive REMA, so 4000 gives 226; otherwise it is
    ''' left unchanged.
    ''' </summary>
    Public Function c_AEDE_R_APOYO_DESAYUNO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AEDER").Capturado Then
                    .Item("AEDER").Total = .Item("AEDER").Cap1
                ElseIf .Item("REMA").Total > 0 Then
                    .Item("AEDER").Total = .Item("REMA").Total * 0.0565
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEDE_R_APOYO_DESAYUNO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Final step of the draw-down: with no ceiling, AERE takes whatever Cap3 still holds (5625 in
    ''' the running example) and leaves Cap3 at 0. A negative Cap3 is copied into AERE as is.
    ''' </summary>
    Public Function c_AERE_APOYO_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AERE").Capturado Then
                    .Item("AERE").Total = .Item("AERE").Cap1
                Else
                    .Item("AERE").Total = .Item("REMA").Cap3
                    .Item("REMA").Cap3 -= .Item("AERE").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AERE_APOYO_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, AERER is 0.1887 times a positive REMA, so 4000 gives 754.8; when REMA is
    ''' 0 or below, AERER keeps its earlier value.
    ''' </summary>
    Public Function c_AERE_R_APOYO_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AERER").Capturado Then
                    .Item("AERER").Total = .Item("AERER").Cap1
                ElseIf .Item("REMA").Total > 0 Then
                    .Item("AERER").Total = .Item("REMA").Total * 0.1887
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AERE_R_APOYO_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' AGMD does not draw from Cap3. It takes Cap1 when captured and otherwise 0.1887 times a
    ''' positive REMA.Total, leaving Cap3 as it was.
    ''' </summary>
    Public Function c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AGMD").Capturado Then
                    .Item("AGMD").Total = .Item("AGMD").Cap1
                ElseIf .Item("REMA").Total > 0 Then
                    .Item("AGMD").Total = .Item("REMA").Total * 0.1887
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' AGMDR follows the same rule: Cap1 when captured, otherwise 0.1887 times a positive REMA, and
    ''' no change when REMA is 0 or below.
    ''' </summary>
    Public Function c_AGMD_R_APOYO_GASTOS_MEDICOS_DENTALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AGMDR").Capturado Then
                    .Item("AGMDR").Total = .Item("AGMDR").Cap1
                ElseIf .Item("REMA").Total > 0 Then
                    .Item("AGMDR").Total = .Item("REMA").Total * 0.1887
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGMD_R_APOYO_GASTOS_MEDICOS_DENTALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' It then zeroes the payment channel the worker uses: CHEQ for card or cheque payees, and TOTA
    ''' for every other type, including cash.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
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
    ''' Does the same as c_NO_CALCULADO_INCAPACITADO for the keys DINCAPR, DVACR, DAUSR, CHEQR and
    ''' TOTAR.
    ''' </summary>
    Public Function c_NO_R_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAPR").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVACR").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUSR").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQR").Total = 0
            Else
                mCONCEPTOS.Item("TOTAR").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_R_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
End Class
