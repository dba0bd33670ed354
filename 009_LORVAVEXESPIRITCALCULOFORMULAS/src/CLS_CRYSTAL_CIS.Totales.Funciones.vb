' Derives summary totals over a worker's concept collection for one period. Each c_ function
' receives the worker, the period and the collection, reads concepts by key and writes their
' Total, Cap1 or flag fields. The collection and the gPARAMS02 values are the shared state, so
' order matters: DEDU must be summed before the net-pay functions read it, and EXEN must be summed
' before c_EXEN_DEDUCIBLE_ splits it. The fn helpers fill concept totals from captured amounts
' before those summaries run. Every routine catches its own exceptions, shows the message in a
' dialog and returns without rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ENUMERACIONES
Imports LORVAVEX.DATOS.CLS_DATOS
Imports System.Globalization

Partial Public Class CLS_CRYSTAL_CIS

    Implements I_FORMULARIO


    ''' <summary>
    ''' Resets DEDU and then adds the Total of every concept whose trimmed type is "D" and whose
    ''' Totaliza flag is set. For example, deductions of 120 and 80 with Totaliza give 200, and one
    ''' of 50 without Totaliza is skipped.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Resetting first keeps a second run from adding onto the previous sum.
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes net as PERC minus DEDU, as they stand in the collection, and places it in exactly
    ''' one payment concept chosen by the worker's payment type.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' For example, PERC 1000 and DEDU 250 give a net of 750.
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' All three payment concepts are cleared first, so a payment type that matches
                ' none of the three leaves them all at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The comparison trims and upper-cases the type, so " cheque " still selects CHEQ.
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
    ''' Same distribution as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when there are
    ''' deductions.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' A nonzero DEDU total converts to True. When DEDU is zero, SGIRO keeps whatever
                ' value it already had.
                If .Item("DEDU").Total Then
                    ' The shared CreaSobreGiro receives the net even when it is positive, together
                    ' with the worker key, the period's current sequence and the period key.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim)

                    ' For example, PERC 500 and DEDU 650 give a net of -150, so SGIRO becomes 150,
                    ' while the payment concept below still receives -150.
                    If Neto < 0 Then
                        Dim SOBREGIRO As Double = Neto * -1
                        .Item("SGIRO").Total = SOBREGIRO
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
    ''' Only card or cheque payment updates CHEQ1. For any other type, CHEQ1 keeps its previous
    ''' Total.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' For example, PERC 2000 with 51 = 100, 59 = 50, 65 = 30 and REDO = 20 gives
                    ' CHEQ1 = 1800.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only cash payment writes TOTA, so for other types TOTA keeps any earlier value.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds EXEN from scratch on every call by summing Exento amounts.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Exento As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or here, so the test reads as (type "P" with nonzero
                ' Total) or key "49". Concept 49's Exento is therefore added whatever its type or
                ' Total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    Exento += mCONCEPTO.Exento
                End If
            Next
            ' Plain assignment, not accumulation, so repeat calls give the same result.
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and the remainder (EXNDE). It relies on EXEN
    ''' having been computed beforehand.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE are not touched and keep their earlier
                ' values.
                If gPARAMS02.FactorSubcidio <> 0 Then

                    ' The factor is stored as a percentage. For example, 30 becomes 0.3, so EXEN
                    ' 1000 gives EXDED 300 and EXNDE 700.
                    Dim Factor As Double = gPARAMS02.FactorSubcidio / 100

                    Dim Deducible As Double = .Item("EXEN").Total * Factor
                    Dim Diferencia As Double = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = Diferencia

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to GENERA_PERCEPCION_GRAVADA_ with the same arguments. Any exception it raises is
    ''' reported under this function's name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the 2%SN amount and its base from the listed "P" concepts, plus a BIETU base from
    ''' the IETU list.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            With mCONCEPTOS
                ' All three results are reset so that the loop rebuilds them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0

                For Each mCONCEPTO In mCONCEPTOS

                    Dim mCLAVE As String = mCONCEPTO.Clave.Trim & ","
                    ' The key is looked up between commas, so it matches only a whole entry of
                    ' the comma-separated list: key 1 matches neither 10 nor 21.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mCLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                        ' The rate is multiplied as stored, with no division by 100. A rate of
                        ' 0.02 on a concept total of 1000 adds 20 to 2%SN and 1000 to B2%N.
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mCONCEPTO.Total
                    End If

                    ' The list is wrapped in commas on both sides, so its first and last entries
                    ' match too. Unlike the 2%SN test, no type, nonzero-total or Totaliza
                    ' condition applies.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                        .Item("BIETU").Total += mCONCEPTO.Total
                    End If

                Next

            End With


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque clear CHEQ and TARJ. Any type other than card or cheque clears
                ' TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                    .Item("TARJ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives 01A, 61 and 50 from captured amounts, and only when 01A has any capture. Derived
    ''' values for 61 and 50 are written back as captures.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO

                Dim Anno As Integer = Year(.FechaInicial)
                Dim Mes As Integer = Month(.FechaInicial)
                Dim DiasMes As Integer = Date.DaysInMonth(Anno, Mes)
                Dim Despensa As Double = mCONCEPTOS.Item("50").Total
                Dim Total01 As Double

                With mCONCEPTOS

                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        ' Cap1 takes priority and is converted by TipoCambio; otherwise Cap3 is
                        ' used as is. For example, Cap1 = 100 at a rate of 20 gives 01A = 2000 and
                        ' Total01 = 1000. If only Cap2 is set, 01A is unchanged and Total01 stays
                        ' 0.
                        If .Item("01A").Cap1 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            Total01 = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            Total01 = .Item("01A").Total / 2
                        End If

                        ' A captured 61 is taken from the first nonzero of Cap1, Cap2 and Cap3.
                        ' Otherwise it is derived below.
                        If .Item("61").Cap1 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' With Total01 = 1000 and 65A = 200, 61 becomes 800.
                            .Item("61").Total = Total01 - .Item("65A").Total
                            ' Storing the value in Cap1 with Capturado set makes it look captured.
                            ' fnAplicaPercepciones takes a captured Cap1 as the Total of a
                            ' zero-total "P" concept.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' A captured Cap1 is reduced by the CHEQ total, and the reduced value is
                        ' saved back as the capture.
                        If .Item("50").Cap1 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else

                            ' Continuing the example, 61 = 800 and CHEQ = 300 give 50 = 500,
                            ' recorded as a capture and an incidence for the worker.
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

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For "P" concepts whose Total is still zero, a captured concept takes its Total from the
    ''' first nonzero of Cap1, Cap2 and Cap3. Every such concept then gets Exento 0 and Gravado
    ''' equal to Total when ClaseCon is "NORMAL", or 0 otherwise.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
          ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try


            ' Concepts that already carry a nonzero Total are skipped entirely, so their Exento
            ' and Gravado are left as they were.
            For Each mCONCEPTO In mCONCEPTOS

                'SI EL CONCEPTO ES DE PERCEPCION
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then

                    'DETERMINAR SI ESTA CAPTURADO
                    If mCONCEPTO.Capturado Then
                        'SI ESTA CAPTURADO 
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If

                    End If

                    'LOS DEMAS DATOS
                    mCONCEPTO.Exento = 0

                    'SI EL CONCEPTO ES DE PAGO DE TIPO NORMAL
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If


            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 when its Reglamento
    ''' is 80, 86 or 79. Other values add nothing. The sums are never reset here, so each call
    ''' accumulates.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim REGLAMENTO As Integer = mCONCEPTO.Reglamento
            With mCONCEPTOS
                Select Case REGLAMENTO

                    ' For example, Total 1000 with Exento 400 adds 600.
                    Case Is = 80
                        .Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case Is = 86
                        .Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case Is = 79
                        .Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                End Select

            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For every "D" concept, a captured one takes its Total from the first nonzero of Cap1, Cap2
    ''' and Cap3. An uncaptured one is passed to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is
    ''' True and the concept handles balances.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal AplicaSaldos As Boolean, _
                                     ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try


            For Each mCONCEPTO In mCONCEPTOS

                'SI EL CONCEPTO ES DE DEDUCCION
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    'DETERMINAR SI ESTA CAPTURADO
                    If mCONCEPTO.Capturado Then
                        'SI ESTA CAPTURADO 
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        'SI NO ESTA CAPTURADO 

                        'VERIFICAR QUE EL CONCEPTO TENGA POSIBILIDAD DE UTILIZAR SALDOS
                        If AplicaSaldos = True AndAlso mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If

                    End If

                    'LOS DEMAS DATOS
                    mCONCEPTO.Exento = 0

                    ' Deductions always end with Exento and Gravado at zero, whichever branch was
                    ' taken.
                    mCONCEPTO.Gravado = 0
                End If


            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso: this year's date if it has passed,
    ''' otherwise last year's.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As Date

        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim Fecha As String

        ' A 29 February start becomes 28 February in a non-leap year, so the built date always
        ' exists.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                'SI EL AÑO NO ES BISIESTO
                Fecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                Fecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            Fecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If

        ' The date is built as day/month/year text and parsed with that exact pattern,
        ' whatever the current culture.
        Dim Aniversario As Date = DateTime.ParseExact(Fecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        ' A positive day difference means this year's anniversary has passed. For example, a start
        ' of 15/3 with today 10/3 gives a negative difference, so 15/3 of the previous year is
        ' returned.
        If CInt(DateDiff(DateInterval.Day, Aniversario, Date.Now)) > 0 Then
            Return Aniversario
        Else
            ' The leap-year adjustment is repeated for the previous year, since that year can
            ' differ from the current one.
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    'SI EL AÑO NO ES BISIESTO
                    Fecha = Dia - 1 & "/" & Mes & "/" & (Date.Now.Year - 1)
                Else
                    Fecha = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
                End If
            Else
                Fecha = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
            End If
            Return DateTime.ParseExact(Fecha, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If
    End Function

End Class
