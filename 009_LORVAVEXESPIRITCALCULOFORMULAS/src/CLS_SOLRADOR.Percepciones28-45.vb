' Computes, for one worker and period, the Total, Exento and Gravado of a series of concept
' entries held in a CLS_COLLECTION_CONCEPTOS keyed by code strings. Most methods first take a
' captured value (Cap1, Cap2 or Cap3, usually the first nonzero one) and otherwise derive the
' amount from the worker's SueldoDiario, day counts kept as concepts, minimum-wage or UMA
' parameters in gPARAMS02, annual accumulations or saldos. Several methods also add into shared
' accumulator entries PGR1, PGR2, PGR3 and EXEN with +=, so each repeated call for the same worker
' adds again. Order matters: 40 and 41 read 01 and 02, 42 reads 14, and 44Z consumes and zeroes
' 44, 44A and 28. Each method catches its own errors, shows them in a message box and returns with
' any later steps skipped.
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 as Total without checking Capturado; if all
    ''' three are zero, Total keeps whatever value it already held. The whole Total goes to PGR1 and
    ''' is fully taxable, with Exento fixed at 0.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                ' PGR1 is accumulated with +=, so each call adds this concept again; a later
                ' p_44Z_LIQFAEMPTRAB_ zeroes 28's Total but does not take it back out of PGR1.
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            ' On any failure, such as a missing key, the message is shown and the method returns
            ' normally, so steps after the failing line are not performed even if PGR1 was already
            ' increased.
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_28_INTERESES_ for concept 29: the first nonzero capture wins, otherwise
    ''' the prior Total stays, and the full amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is treated as a number of days multiplied by SueldoDiario, while Cap2 is an amount
    ''' taken as is; when the entry is not captured, Cap1 is still used as days. The exempt part is
    ''' limited to 30 minimum wages less the exemption already used this year, read from mANUALES
    ''' entry EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mSalMin As Double
            ' When the entry is captured with both Cap1 and Cap2 zero, Total is forced to 0 rather
            ' than left unchanged; Cap3 is not consulted.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Worked example: a minimum wage of 100 gives 3000; with 1000 of EX30 accumulated in
            ' the year, 2000 remains. A negative remainder is clamped to 0, which makes the whole
            ' payment taxable.
            mSalMin = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mSalMin = mSalMin - mANUALES.Item("EX30").AcumuladoAnual
            mSalMin = IIf(mSalMin < 0, 0, mSalMin)

            'Calculos
            With mCONCEPTOS
                ' Example with 2000 remaining: a Total of 2500 gives EX30 = 2000, PGR2 += 500,
                ' Exento 2000 and Gravado 500; a Total of 1500 gives EX30 = 1500, adds nothing to
                ' PGR2 and leaves Gravado 0.
                If .Item("30").Total > mSalMin Then
                    .Item("EX30").Total = mSalMin
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = mSalMin
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' EX30 equals Total here, so the amount added to PGR2 in this branch is always
                    ' 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the rule for concept 30, the exempt limit is a flat 15 minimum wages with no
    ''' deduction for amounts exempted earlier in the year. When the entry is not captured, Total is
    ''' left as it already was.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the innermost With block governs leading-dot references, so every .Item below
            ' resolves against mCONCEPTOS.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        Dim mSalMin As Double
                        ' Example: a minimum wage of 100 gives a limit of 1500; a Total of 2000
                        ' yields EX31 1500, PGR3 += 500 and Gravado 500, while a Total of 1200 is
                        ' entirely exempt and adds 0 to PGR3.
                        mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("31").Total > mSalMin Then
                            .Item("EX31").Total = mSalMin
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = mSalMin
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap3 is an explicit amount; otherwise Total is Cap1 times Cap2, for example 10 and
    ''' 250 giving 2500. An uncaptured entry keeps its existing Total. The full amount is added to
    ''' PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").capturado Then
                    If .Item("31A").cap3 <> 0 Then
                        .Item("31A").total = .Item("31A").cap3
                    Else
                        .Item("31A").total = .Item("31A").cap1 * .Item("31A").cap2
                    End If
                End If

                .Item("PGR2").Total += .Item("31A").total

                .Item("31A").exento = 0
                .Item("31A").gravado = .Item("31A").total - .Item("31A").exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 and Cap2 are consulted; Cap3 is ignored. An uncaptured entry keeps its prior
    ''' Total, which is still added to PGR2 in full and treated as fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured values win in the order Cap1, Cap2, Cap3. Otherwise the amount is a rate applied to
    ''' the sum of concepts 01 and 02, so those must already hold their Totals for this period when
    ''' this runs.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double
            SalarioMinimo = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS.Item("40")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim SB As Double
                    SB = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    ' Category "C" (after trimming) selects the Cp rate and any other value the Sp
                    ' rate. Example: 01 + 02 = 5000 at a rate of 0.1 gives 500. The result is
                    ' fully taxable and is not added to any group accumulator here.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = SB * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = SB * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioPuntualidadSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept 41 using the PremioAsistencia rates. It also
    ''' needs 01 and 02 computed first and leaves its whole amount taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double
            SalarioMinimo = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS.Item("41")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim SB As Double
                    SB = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = SB * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = SB * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the amount for concept 42 from a capture or from a count of days, then limits it
    ''' to a cap derived from the minimum wage. The whole capped amount is recorded as exempt and
    ''' added to EXEN. MOD_CALCULO "F", combined with an entry not flagged IsFiniquito, clears the
    ''' concept.
    ''' </summary>
    Public Function p_42_FondoAhorro(
                                  ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal MOD_CALCULO As String
                                  )
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mDiasFondoAhorro As Double
                        ' Cap example: a minimum wage of 100 gives 100 × 30.4166 × 10 × 0.13 =
                        ' 3954.158, halved to 1977.079, which is the most this call can assign.
                        mDiasFondoAhorro = (CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13)
                        mDiasFondoAhorro = mDiasFondoAhorro / 2

                        Dim mDPAGO As Integer = mPERIODO.Dias

                        Dim mImporte As Double = 0
                        Dim mDOTRAB As Double = 0
                        Dim mDOPATR As Double = 0
                        Dim mDPAGO_ As Double = 0

                        ' For a captured entry only Cap1 counts; a zero Cap1 means 0 whatever Cap2
                        ' or Cap3 hold.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mImporte = mCONCEPTOS.Item("42").Total
                            Else
                                mImporte = 0
                                mCONCEPTOS.Item("42").Total = mImporte
                            End If

                            ' This resets the stored captures and the Capturado flag on the entry
                            ' itself, so the cleared state persists on the entry after this call.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mImporte = 0
                                mCONCEPTOS.Item("42").Cap1 = mImporte
                                mCONCEPTOS.Item("42").Cap2 = mImporte
                                mCONCEPTOS.Item("42").Cap3 = mImporte
                                mCONCEPTOS.Item("42").Total = mImporte
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' These values are overwritten after the cap below, where Exento is
                            ' set to the capped amount.
                            .Item("42").Exento = mImporte
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else

                            mDOPATR = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                            mDOTRAB = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                            mDPAGO_ = .Item("DAUS").Total
                            ' Days counted are DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus
                            ' DAUS. A zero or negative result is floored to 0 by the next check.
                            mDOPATR = .Item("DNOM").Total + mDOTRAB - mDPAGO_

                            If mDOPATR <= 0 Then
                                mDOPATR = 0
                            End If

                            Dim mPorcAporte As Double
                            ' Only the first character of the trimmed TipoTrabajador matters: "S"
                            ' selects FondoAhorroSp and anything else FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPorcAporte = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                            Else
                                mPorcAporte = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: a SueldoDiario of 300, 15 days, a concept 14 Total of 500
                            ' and a rate of 0.13 give (4500 + 500) × 0.13 = 650. Concept 14 must
                            ' therefore already be computed. Cap1 then stores the day count used.
                            mImporte = ((mTRABAJADOR.SueldoDiario * mDOPATR) + .Item("14").Total) * mPorcAporte

                            .Item("42").Cap1 = mDOPATR
                            .Item("42").Total = mImporte

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mImporte = 0
                                mCONCEPTOS.Item("42").Cap1 = mImporte
                                mCONCEPTOS.Item("42").Cap2 = mImporte
                                mCONCEPTOS.Item("42").Cap3 = mImporte
                                mCONCEPTOS.Item("42").Total = mImporte
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                        End If

                        'Calculos
                        If mImporte > mDiasFondoAhorro Then
                            mImporte = mDiasFondoAhorro
                        End If

                        ' The capped amount replaces Total, so Total, EX42 and Exento are all
                        ' equal and Gravado is always 0. EXEN grows by this amount on every call.
                        .Item("42").Total = mImporte
                        .Item("EX42").Total = mImporte
                        .Item("EXEN").Total += .Item("EX42").Total

                        .Item("42").Exento = mImporte
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 42A from the first nonzero capture and keeps the prior Total when the entry is
    ''' not captured. Both Exento and Gravado are recorded as 0, and no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_28_INTERESES_ pattern for concept 43: it ignores Capturado and adds the full
    ''' Total to PGR1 as taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the entry is not captured, Total comes from the balance stored under key "54" in
    ''' mSALDOS; if that lookup gives Nothing, Total is left as it was. Exento and Gravado are both
    ''' set to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then

                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_44_DevolucionFondoAhorroTrabajador but for concept 44A, reading the balance stored
    ''' under "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The entry written is "43", which p_43_ValesGasolina_ also writes, so the result depends on
    ''' which of the two runs last. Uncaptured, Total is concept 54's annual accumulation less half
    ''' of concept 71's Total, for example 6000 − 800 / 2 = 5600. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 43A uses the same formula as the worker version, again from concept 54's annual
    ''' accumulation and half of 71's Total, and leaves Exento and Gravado untouched.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Must run after the methods for 44, 44A and 28: uncaptured, it adds their Totals into 44Z and
    ''' then zeroes those three, so a repeated uncaptured call would produce 0. A captured entry
    ''' with all three captures zero keeps its prior Total, and the three source Totals are still
    ''' cleared.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + _
                                         .Item("44A").Total + _
                                         .Item("28").Total
                End If

                ' Only Total is cleared here, so PGR1's earlier addition from concept 28 stays in
                ' place, as does 28's Gravado.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0


                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45 is limited twice: the amount is capped at 15.2 daily reference wages and rounded
    ''' to whole units, and the exempt share is capped at one daily reference wage per day counted.
    ''' The reference wage is UMA_Diario when Aplica_Uma is "SI" and SalarioMinimoDf otherwise.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTope As Double
                ' CInt rounds the day sum to the nearest integer, with halves going to the even
                ' value; absences in DAUS can make it negative.
                Dim mDias As Integer = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total - .Item("DAUS").Total)
                Dim mSalMin As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                ' Example: a reference wage of 103.3 gives 1570.16, which Math.Round turns into
                ' 1570.
                mTope = mSalMin * 15.2
                mTope = Math.Round(mTope, 0)

                Dim mImporte, mPorcVales As Double
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        mImporte = .Item("45").Cap1
                    Else
                        mImporte = 0
                    End If
                Else
                    ' Here category "S" selects the Sp rate and any other value the Cp rate.
                    ' Example: a SueldoDiario of 300, 15 days and a rate of 0.1 give 450.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        mPorcVales = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                    Else
                        mPorcVales = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                    End If
                    mImporte = mTRABAJADOR.SueldoDiario * mDias * mPorcVales
                End If

                If mImporte > mTope Then
                    mImporte = mTope
                End If

                ' Rounds to a whole amount with exact halves going down: 1234.6 becomes 1235,
                ' while 1234.5 and 1234.4 become 1234.
                If mImporte - Decimal.Truncate(CDec(mImporte)) > 0.5 Then
                    mImporte = Decimal.Truncate(CDec(mImporte)) + 1D
                Else
                    mImporte = Decimal.Truncate(CDec(mImporte))
                End If

                .Item("45").Total = mImporte

                'Calculos
                mTope = mSalMin * mDias
                ' Example: a reference wage of 100 and 15 days give an exempt limit of 1500, so a
                ' Total of 450 is fully exempt. With zero or negative days the limit is 0 or less,
                ' the exempt part is floored at 0, and all of Total goes to PGR1.
                Dim mExento As Double = IIf(.Item("45").Total <= mTope, .Item("45").Total, mTope)
                mExento = IIf(mExento <= 0, 0, mExento)

                .Item("EX49").Total = mExento
                .Item("EXEN").Total += .Item("EX49").Total
                ' EXEN receives the exempt part and PGR1 the taxable remainder, both with +=, so
                ' repeated calls add again.
                .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                .Item("45").Exento = mExento
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_  : " & ex.Message)
        End Try
    End Function
End Class
