' Payroll formula routines that read and write the Total of entries in a per-worker concept
' collection, where entries are looked up by string key. Several routines feed one another through
' those shared totals: DEDU is summed from deduction concepts, and then PERC minus DEDU gives a
' net that is routed to TARJ, CHEQ or TOTA according to the worker's payment type. Likewise, EXEN
' must be filled before it is split into EXDED and EXNDE. Helper routines fill perception and
' deduction totals from captured amounts, with Cap1 tried first, then Cap2, then Cap3. Other
' helpers add taxable amounts into PGR1 to PGR3 and work out the last hiring anniversary. Every
' routine catches its own exceptions and shows them in a message box, so a missing key stops only
' the rest of that routine.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' DEDU is reset first so that running this routine again rebuilds the sum instead of
            ' adding to the previous one.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The type is trimmed but compared case-sensitively, so only an exact "D" counts,
                ' and only concepts flagged Totaliza are added.
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' NET is taken before the payout totals are cleared; it relies on DEDU having
                ' already been summed. For example, PERC 5000 and DEDU 1200 give NET 3800.
                Dim NET As Double = (.Item("PERC").Total - .Item("DEDU").Total)
                ' All three payout entries are zeroed so that at most one carries the net. A
                ' payment type other than the three recognised ones leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The type is trimmed and upper-cased, so "cheque " and "CHEQUE" both select CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NET
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                ' This routine applies the same payout split as c_CHEQ_NOMINA_ELECTRONICA_, but
                ' first registers an overdraft record when there are deductions.
                Dim NET As Double = (.Item("PERC").Total - .Item("DEDU").Total)

                ' Only when DEDU is nonzero are CreaSobreGiro called and SGIRO written; with no
                ' deductions, SGIRO keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    ' The worker key, the period's current sequence, the signed net and the period
                    ' key are passed on, even when the net is positive.
                    Call CLS_CONCEPTO.CreaSobreGiro(Trabajador.Clave.Trim, Periodo.SecuenciaActual, NET, Periodo.Clave.Trim)
                    If NET < 0 Then
                        ' SGIRO holds the size of a negative net; for example, a NET of -250
                        ' stores 250. The payout entry below still receives the negative NET
                        ' itself.
                        Dim s_giro As Double = NET * -1
                        .Item("SGIRO").Total = s_giro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NET
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' CHEQ1 is written only for card or cheque payment; for any other type it keeps its
            ' previous value and is not zeroed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' This net subtracts only concepts 51, 59, 65 and REDO rather than DEDU. For
                    ' example, PERC 4000 minus 100+200+50+0 gives 3650.
                    .Item("CHEQ1").Total = .Item("PERC").Total _
                    - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' TOTA changes only for cash payment; for other types this routine leaves it
            ' untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Exento As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Exempt amounts come from perceptions with a nonzero total. Concept 49 is also
                ' included whatever its type or total.
                If ((mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0)) Or _
                    (mCONCEPTO.Clave.Trim = "49") Then
                    Exento += mCONCEPTO.Exento
                End If
            Next
            ' EXEN is overwritten rather than added to, so repeated runs give the same result.
            mCONCEPTOS("EXEN").Total = Exento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. When it is zero, EXDED and EXNDE are left as
                ' they were. For example, a factor of 30 on an EXEN of 1000 gives EXDED 300 and
                ' EXNDE 700.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim fSubsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim deduciblevalor As Double = .Item("EXEN").Total * fSubsidio
                    Dim Nodeducible As Double = .Item("EXEN").Total - deduciblevalor
                    .Item("EXDED").Total = deduciblevalor
                    .Item("EXNDE").Total = Nodeducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The whole calculation is delegated to GENERA_PERCEPCION_GRAVADA_; this wrapper only
            ' adds an error message that names the routine.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Concepto As String
            ' All three accumulators are reset before the loop because each one is built up with
            ' += below.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0

            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The key gets a trailing comma and is searched for with a leading comma in the
                ' space-stripped parameter list, so key "1" does not match inside "11,".
                Concepto = mCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as true. The concept
                ' must also be a totalizing perception with a nonzero total.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Concepto) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza) Then
                    ' The rate is multiplied in directly, so it is used as a fraction: a rate of
                    ' 0.02 on a total of 2000 adds 40, while B2%N receives the full 2000.
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += (mCONCEPTO.Total)
                End If

                ' The IETU base matches whole comma-separated keys and takes concepts of any type,
                ' whether or not they totalize.
                If (InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",")) Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' The day counts are copied from the worker record into concepts so that they show
            ' alongside the amounts.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' For card or cheque payment only CHEQ is cleared. Any other payment type, including
            ' an unrecognised one, clears TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO
                Dim diasMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
            End With

            With mCONCEPTOS
                Dim diasIncap As Double = .Item("50").Total
                Dim ImporteQuince As Double

                ' When none of the three captures for 01A is set, the routine ends without
                ' touching 01A, 61 or 50.
                If .Item("01A").Cap1 = 0 And .Item("01A").Cap2 = 0 And .Item("01A").Cap3 = 0 Then
                    Exit Function
                End If

                ' Cap1 is treated as a foreign-currency amount and converted with TipoCambio. For
                ' example, 100 at an exchange rate of 20 gives 2000, and half of that, 1000,
                ' becomes ImporteQuince. Cap3 is taken as already converted. When only Cap2 is
                ' set, 01A's Total is not changed and ImporteQuince stays at 0.
                If .Item("01A").Cap1 <> 0 Then
                    .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                    ImporteQuince = (.Item("01A").Total) / 2
                ElseIf .Item("01A").Cap3 <> 0 Then
                    .Item("01A").Total = .Item("01A").Cap3
                    ImporteQuince = .Item("01A").Total / 2
                End If

                'En caso de que no este la incidencia en la primer quincena
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                Else
                    .Item("61").Total = ImporteQuince - .Item("65A").Total
                    ' The computed amount is stored as a Cap1 capture and saved as an incidence
                    ' for the worker, so later runs find it in Cap1 instead of recomputing it.
                    .Item("61").Cap1 = .Item("61").Total
                    .Item("61").Capturado = True
                    .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                'CONSIDERAR EL CHEQUE
                If .Item("50").Cap1 <> 0 Then    'EXISTE UNA INCIDENCIA DE SEGUNDA QUINCENA
                    .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total   'Se considera el cheque de los dolares
                    .Item("50").Total = .Item("50").Cap1
                    .Item("50").Capturado = True
                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                Else
                    ' With no capture for 50, it is derived from 61 minus CHEQ; for example, 850 -
                    ' 300 gives 550, which is recorded as a Cap1 incidence.
                    .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                    .Item("50").Total = .Item("50").Cap1
                    .Item("50").Capturado = True
                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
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
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    'TIENE CONCEPTOS ANUALES
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' For each perception whose Total is still zero, this routine fills the Total from its
    ''' captures and resets its exempt and taxable split.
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
                ' Perceptions that already have a Total are skipped, so amounts set earlier by
                ' formulas are not overwritten.
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0) Then
                    ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. An uncaptured
                    ' concept keeps its zero Total but still has Exento and Gravado reset below.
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
                    ' Only concepts of class "NORMAL" count as fully taxable; every other class
                    ' gets a taxable amount of zero.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This routine adds the taxable part of one concept, Total minus Exento, into a bucket chosen
    ''' by its Reglamento code. For example, a Total of 1000 with 300 exempt under code 80 adds 700
    ''' to PGR1.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            ' Codes other than 80, 86 and 79 add nothing. The buckets only ever grow here, so the
            ' caller has to reset them before a pass.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This routine sets the Total of each deduction concept, either from its captures or, when
    ''' allowed, through the balance calculation.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal AplicaSaldos As Boolean, _
                                      ByVal Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "D") Then
                    ' A captured deduction takes its first nonzero capture, in the order Cap1,
                    ' Cap2, Cap3. Unlike perceptions, this happens even when the deduction already
                    ' has a Total.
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
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions are never taxable, so both parts of the split are zeroed for
                    ' every deduction concept.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before the current
    ''' moment, built in the current year or else in the previous year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim FechaConvertida As DateTime, FechaStr As String

        Dim m As Integer = FechaIngreso.Month
        Dim d As Integer = FechaIngreso.Day

        ' A hiring date of 29 February becomes 28 February in any year that is not a leap year, so
        ' that the day/month/year string can be converted.
        If m = 2 And d = 29 Then
            If Not DateTime.IsLeapYear(DateTime.Now.Year) Then
                FechaStr = d - 1 & "/" & m & "/" & DateTime.Now.Year.ToString
            Else
                FechaStr = d & "/" & m & "/" & DateTime.Now.Year.ToString
            End If
        Else
            FechaStr = d & "/" & m & "/" & DateTime.Now.Year.ToString
        End If

        ' The date is built as a day/month/year string and then parsed with Convert.ToDateTime.
        FechaConvertida = Convert.ToDateTime(FechaStr)

        ' The count of whole days is positive only when this year's anniversary has already
        ' passed. When the anniversary is today or later this year, the result is zero or
        ' negative, and the previous year's anniversary is used.
        Dim dias As Integer = DateDiff(DateInterval.Day, FechaConvertida, DateTime.Now)

        If dias > 0 Then
            Return FechaConvertida
        Else
            'obtiene el anio pasado

            If m = 2 And d = 29 Then
                If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    FechaStr = d - 1 & "/" & m & "/" & (DateTime.Now.Year - 1)
                Else
                    FechaStr = d & "/" & m & "/" & (DateTime.Now.Year - 1)
                End If
            Else
                FechaStr = d & "/" & m & "/" & (DateTime.Now.Year - 1)
            End If

            Return Convert.ToDateTime(FechaStr)

        End If

    End Function


End Class
