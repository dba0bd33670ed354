' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concepts collection keyed by string codes. Most methods follow one pattern: when a concept is
' flagged Capturado, its Total comes from a captured value (Cap1, Cap2 or Cap3); otherwise it is
' derived from other concepts, worker fields, saldos or the global gPARAMS02 parameters, or left
' as it was. Exento and Gravado are then set, and many methods add to accumulator concepts such as
' PGR1 or PSGR. The only state the methods share is the passed collections plus gPARAMS02 and
' gdtDatosEXTRAS, so call order matters: p_44Z_LIQFAEMPTRAB_ sums and then zeroes 44, 44A and 28,
' and p_42_FondoAhorro reduces concept 13. Each method catches its own exceptions and shows a
' message box, so a failure can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_GLOBAL_FX



Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO


    ''' <summary>
    ''' Prefers the second captured value over the first, mirrors the result into 53E and counts it
    ''' fully as taxable in PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' If 41A is not captured, its Total is left as it came in, and that prior Total
                ' still flows into 53E and PGR1 below.
                If .Item("41A").Capturado Then
                    ' Cap2 wins whenever it is non-zero, e.g. Cap1 = 300 and Cap2 = 250 gives 250;
                    ' Cap1 is used only when Cap2 is 0.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                End If
                ' 53E always ends equal to 41A's final Total, so any later change to 41A is not
                ' reflected in 53E unless this method runs again.
                .Item("53E").Total = .Item("41A").Total

                ' PGR1 is an accumulator, so each call adds again; running this method twice for
                ' the same worker doubles 41A's contribution.
                .Item("PGR1").Total += .Item("41A").Total
                ' 41A has no exempt part, so Gravado always equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            ' Only a message is shown; whatever was written before the exception stays in the
            ' collection.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Captured amounts take Cap1; otherwise a single company/branch combination copies 40B's first
    ''' captured value, and every other worker keeps the incoming Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Only Cap1 is consulted here, unlike 41A, which prefers Cap2.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1


                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    ' Applies only when both the trimmed company and the trimmed branch keys equal
                    ' "005". It reads 40B.Cap1, not 40B.Total, so it does not depend on the 40B
                    ' total that p_41C_PREMIO_ASISTENCIA_CC_ writes.
                    .Item("41B").Total = .Item("40B").Cap1
                End If

                ' Adds to PGR1 whatever Total ended up as, including an untouched incoming value
                ' when neither branch applied.
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                ' Gravado is the whole Total because Exento is fixed at 0.
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 41C as days times daily salary, either from a captured day count or automatically
    ''' for one worker group, and copies the result into 40B as fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' When captured, Cap1 is treated as a day count multiplied by SueldoDiario, e.g.
                ' Cap1 = 2 and SueldoDiario = 450 gives 900.
                If .Item("41C").Capturado Then

                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario


                    ' 40B is overwritten, not accumulated, so it ends equal to 41C's Total with no
                    ' exempt part.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                    ' The automatic branch needs all of the following: company "002",
                    ' CategoriaFactor exactly "S" (not trimmed, unlike the other fields), worker
                    ' type SNA or SPA, and department 304 or 1022. The start value is one day of
                    ' salary.
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' Any difference between DAUS and DIASO, or any non-zero DIASR, cancels the
                    ' amount. For example, DAUS = 1 and DIASO = 0 gives 1 <> 0, so 41C becomes 0.
                    If (.Item("DAUS").Total - .Item("DIASO").Total) <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If

                    ' 40B is written even when the amount was just zeroed, so a previous 40B total
                    ' is cleared for this group.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If

                ' Workers outside both branches keep their incoming 41C Total, and that value is
                ' still added to PGR1.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same pattern as 41E: Cap1 when captured, otherwise the incoming Total, added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                ' This accumulation runs whether or not the concept was captured.
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes Cap1 when captured, otherwise keeps the existing Total, adds it to PGR1 and marks it
    ''' fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                ' Exento is always 0, so Gravado equals Total.
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the savings-fund amount (42) and its exempt part (EX42), adds the non-exempt
    ''' remainder to PSGR and may reduce concept 13. MOD_CALCULO = "F" changes both the day count
    ''' and whether the concept is paid at all.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'UMA SEGUN APLICA

                        Dim mUMA As Double

                        ' AplicaUma is compared to the string "SI" and picks the base for the
                        ' proportional cap; Exento_UMA below is used as a boolean and picks the
                        ' base for the exempt cap. Both choose between UMA_Diario and
                        ' SalarioMinimoDf.
                        mUMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mUMA_EXENTO As Double
                        mUMA_EXENTO = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mDVAC As Double
                        ' Days from DVAC are counted in both the cap and the fund days, except in
                        ' the "F" mode, where they are ignored.
                        mDVAC = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            mDVAC = 0
                        End If

                        '----------------------

                        Dim LIMITE_PRECALCULO As Double, LIMITE_EXENTO As Double, CALCULO_FONDOAHORRO As Double

                        ' Depending on the path, mDiasFondo is either the period's day count or a
                        ' count rebuilt from day concepts.
                        Dim mDiasFondo As Double

                        '------------------------
                        'bases para precalcular fondo de ahorro
                        LIMITE_PRECALCULO = mUMA * 30 * 10 * 0.13

                        ' The monthly cap mUMA * 30 * 10 * 0.13 (that is mUMA * 39) is turned into
                        ' a daily rate and multiplied by the paid days. For example, mUMA = 100
                        ' gives 3900, and 15 days gives 3900 / 30 * 15 = 1950.
                        LIMITE_PRECALCULO = LIMITE_PRECALCULO / 30 * (.Item("DNOM").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The exempt cap uses the same mUMA * 39 form with the exempt base, minus
                        ' what EX42 has already accumulated in the month.
                        LIMITE_EXENTO = mUMA_EXENTO * 30 * 10 * 0.13
                        'limite exento anual
                        LIMITE_EXENTO = LIMITE_EXENTO - mANUALES.Item("EX42").AcumuladoMensual

                        ' Floors the exempt cap at zero once the accumulated EX42 reaches or
                        ' passes the cap.
                        LIMITE_EXENTO = IIf(LIMITE_EXENTO <= 0, 0, LIMITE_EXENTO)

                        mDiasFondo = mPERIODO.Dias

                        Dim mPorcFondoAhorro As Double


                        '--------capturado
                        If mCONCEPTOS.Item("42").Capturado Then
                            ' A captured Cap1 of 0 pays nothing, and the captured path never
                            ' applies LIMITE_PRECALCULO.
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                CALCULO_FONDOAHORRO = mCONCEPTOS.Item("42").Total
                            Else
                                CALCULO_FONDOAHORRO = 0
                                mCONCEPTOS.Item("42").Total = CALCULO_FONDOAHORRO
                            End If

                            ' In "F" mode a concept not marked IsFiniquito is wiped, captures
                            ' included, and Capturado is cleared. A later run therefore takes the
                            ' calculated path instead of reusing these captures.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                CALCULO_FONDOAHORRO = 0
                                mCONCEPTOS.Item("42").Cap1 = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Cap2 = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Cap3 = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Total = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The captured amount is treated as exempt in full, with no check
                            ' against LIMITE_EXENTO.
                            mCONCEPTOS.Item("42").Exento = CALCULO_FONDOAHORRO

                        Else

                            ' The exclusion lists are searched with commas added on both sides of
                            ' the key, so the parameter string must start and end with a comma to
                            ' match its first and last entries. For example, ",304,1022," matches
                            ' 304 but not 30.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                ' Leaving here skips every write below, so 42, EX42, PSGR and 13
                                ' keep whatever values they already had.
                                Exit Function

                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function

                            End If

                            mDiasFondo = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total

                            Dim A_SUMAR As Double  '-----1301
                            Dim mProrrateo As Double
                            A_SUMAR = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mProrrateo = .Item("DAUS").Total - .Item("DIASO").Total

                            ' The fund days are DVIG plus vacation, DIASC, DPEND and SEPD days,
                            ' minus the net absences DAUS - DIASO. For example, DVIG = 15 and DAUS
                            ' = 2 with the rest 0 gives 13.
                            mDiasFondo = .Item("DVIG").Total + A_SUMAR - mProrrateo
                            ' Floors negative day counts at zero so the fund amount cannot go
                            ' negative through the days.
                            If mDiasFondo <= 0 Then mDiasFondo = 0
                            ' A worker type starting with "S" uses the FondoAhorroSp rate; any
                            ' other type uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPorcFondoAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                mPorcFondoAhorro = gPARAMS02.FondoAhorroCp

                            End If
                            ' Multiplies daily salary by fund days and rate, e.g. 500 * 13 * 0.13
                            ' = 845.
                            CALCULO_FONDOAHORRO = mTRABAJADOR.SueldoDiario * mDiasFondo * mPorcFondoAhorro


                            ' Cap1 stores the day count used, not an amount, on the calculated
                            ' path.
                            .Item("42").Cap1 = mDiasFondo
                            mCONCEPTOS.Item("42").Total = CALCULO_FONDOAHORRO

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                CALCULO_FONDOAHORRO = 0
                                mCONCEPTOS.Item("42").Cap1 = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Cap2 = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Cap3 = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Total = CALCULO_FONDOAHORRO
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' Caps the amount at the proportional limit before the exempt split,
                            ' so Total can end below the product computed above.
                            If CALCULO_FONDOAHORRO > LIMITE_PRECALCULO Then CALCULO_FONDOAHORRO = LIMITE_PRECALCULO

                            ' The exempt part is the smaller of the capped amount and the
                            ' remaining exempt limit. For example, 845 with 600 of exempt room
                            ' left gives Exento 600, and the other 245 is taxable.
                            If CALCULO_FONDOAHORRO > LIMITE_EXENTO Then
                                .Item("42").Exento = LIMITE_EXENTO
                            Else
                                .Item("42").Exento = CALCULO_FONDOAHORRO
                            End If

                        End If

                        ' Rewrites Total with the capped amount, replacing the uncapped value set
                        ' above.
                        .Item("42").Total = CALCULO_FONDOAHORRO
                        .Item("EX42").Total = .Item("42").Exento


                        ' Only the part above EX42 is added to PSGR; on the captured path this is
                        ' 0 because Exento equals Total.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                        ' For payroll type 6, the 42 amounts and their exempt and taxable parts
                        ' are cleared after the other concepts were updated.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0

                        End If


                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                            ' Looks up the worker's rows in gdtDatosEXTRAS by trimmed key and
                            ' reads only the first match.
                            Dim mDatos() = gdtDatosEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                            Dim mDescuenta_Fondo As Boolean = False

                            If mDatos.Length > 0 Then
                                ' A DBNull COMP_EJECUTIVA, or a worker with no row, means no
                                ' deduction.
                                mDescuenta_Fondo = IIf(Not IsDBNull(mDatos(0)("COMP_EJECUTIVA")), mDatos(0)("COMP_EJECUTIVA"), False)

                            End If

                            If mDescuenta_Fondo Then
                                If .Item("13").Total > 0 Then
                                    ' Takes the final 42 Total out of a positive concept 13 and
                                    ' makes the new 13 fully taxable. Concept 13 must already be
                                    ' computed before this method runs.
                                    .Item("13").Total = .Item("13").Total - .Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets 42A from the first non-zero captured value, in the order Cap1, Cap2, Cap3, and leaves
    ''' it with no exempt or taxable split.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("42A")
                ' An uncaptured 42A keeps its incoming Total.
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
                ' Both parts are zeroed whatever the Total is, and nothing is added to PGR1 or
                ' PSGR.
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the three-argument signature. When captured, 43 takes Cap1; it is then added to PGR1
    ''' as fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                ' This adds to PGR1 even when 43 was not captured and still holds a value set
                ' elsewhere.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays concept 44 either from captures or from the balance stored under saldo key "54". In the
    ''' balance case the whole amount is exempt and is accumulated in EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")
                ' The captured branch sets only Total, so Exento, Gravado and EX44 keep their
                ' previous values.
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
                    ' Without a "54" saldo entry, nothing is written and Total stays as it came
                    ' in.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        With mCONCEPTOS
                            ' Uses += because p_44A_DevolucionFondoAhorroEmpresa also adds into
                            ' EX44.
                            .Item("EX44").Total += .Item("44").Total
                        End With
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador for concept 44A, using saldo key "54A" and
    ''' adding into the same EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    ' With no "54A" balance and no capture, 44A keeps its incoming Total and
                    ' Exento.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        With mCONCEPTOS
                            ' Together with the 44 method, EX44 ends as the sum of both balances,
                            ' e.g. 3000 + 3000 = 6000, if both ran once after EX44 was reset.
                            .Item("EX44").Total += .Item("44A").Total
                        End With
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "43", the same key p_43_ValesGasolina_ uses, so whichever of the two runs
    ''' later decides 43's Total.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43")
                ' Captures are taken in the order Cap1, Cap2, Cap3, and all three being zero gives
                ' 0.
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
                    ' Division binds before subtraction, so only the 71 total is halved. For
                    ' example, an annual 54 accumulation of 10000 with 71 at 3000 gives 10000 -
                    ' 1500 = 8500. Exento and Gravado are not touched.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 43A with the same capture order and the same 54/71 formula as the 43 liquidation,
    ''' so both concepts get equal uncaptured totals.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    ' Also reads concept 54's annual accumulation and concept 71's current total;
                    ' nothing here is specific to 43A.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Merges 44, 44A and 28 into 44Z and then zeroes those three. It must run after the methods
    ''' that fill them, and a second uncaptured run yields 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' If 44Z is captured but all three captures are zero, its Total is left unchanged,
                ' since there is no final Else here.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Sums the three source totals, e.g. 3000 + 3000 + 200 = 5200.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are cleared even on the captured path, so a captured 44Z replaces
                ' them instead of adding to them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' 44Z carries no exempt or taxable split, while EX44, filled by the 44 and 44A
                ' methods, is left as it is.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the food-voucher amount (45) from period days, a capped base and a monthly exempt
    ''' limit. It mirrors the exempt part into 49 and EX49 and adds the excess to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            '--------------CALCULO DE BASES QUL------------29.09.2022------------------
                            Dim diasBape As Double
                            ' diasBape counts the worker's days for the voucher base; diasMape
                            ' counts the days for the proportional cap.
                            Dim diasMape As Double

                            ' Base days are DVIG, DVAC, SEPD and DPEND minus net absences (DAUS -
                            ' DIASO). Unlike the fund calculation, DVAC is never zeroed here.
                            diasBape = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            diasBape = diasBape - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

                            'si entro en el mes
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                ' A hire date inside the period replaces the day count with the
                                ' inclusive days from hire to period end. For example, hired on
                                ' the 10th of a period ending on the 31st gives 21 + 1 = 22.
                                diasBape = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            Dim TOTAL_SCACHE As Double
                            TOTAL_SCACHE = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                            TOTAL_SCACHE = TOTAL_SCACHE - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)

                            Dim diasMes As Double
                            diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            '------------------------
                            'uma
                            Dim mUMA As Double
                            mUMA = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim LIMITE_PRECALCULO As Double
                            Dim LIMITE_EXENTO As Double
                            Dim mUMA_EXENTO As Double
                            'en el mes
                            mUMA_EXENTO = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap days are the period's days plus DPEND, so the cap ignores
                            ' absences. For example, mUMA = 100 over 15 days gives a cap of 1500.
                            diasMape = (mPERIODO.Dias + mCONCEPTOS.Item("DPEND").Total)
                            LIMITE_PRECALCULO = mUMA * diasMape
                            'exencion anual
                            LIMITE_EXENTO = mUMA_EXENTO * 30

                            ' The monthly exempt room is 30 days of the exempt base minus EX49
                            ' already accumulated this month. For example, 3000 - 2000 leaves
                            ' 1000.
                            LIMITE_EXENTO = LIMITE_EXENTO - .Item("EX49").AcumuladoMensual
                            ' Floors the exempt room at zero, so an exhausted month makes the
                            ' whole voucher taxable.
                            LIMITE_EXENTO = IIf(LIMITE_EXENTO <= 0, 0, LIMITE_EXENTO)


                            Dim mVALE As Double = 0
                            Dim GRAVADO As Double


                            ' A captured Cap1 is used as the amount without applying
                            ' LIMITE_PRECALCULO; only the exempt split is limited.
                            If mCONCEPTOS.Item("45").Capturado Then
                                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                                    mVALE = mCONCEPTOS.Item("45").Cap1
                                Else
                                    mVALE = 0
                                End If

                                ' GRAVADO actually holds min(voucher, exempt room), and that value
                                ' is written to Exento below.
                                If mVALE > LIMITE_EXENTO Then
                                    GRAVADO = LIMITE_EXENTO
                                Else
                                    GRAVADO = mVALE
                                End If

                            Else
                                '-----------------CALCULO DEL VALE DE DESPENSA

                                Dim porcVale As Double

                                ' A CategoriaFactor of "S" prorates the fixed ValesDespensaSc
                                ' amount by base days over period days, e.g. 600 / 15 * 13 = 520.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                    mVALE = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * diasBape

                                Else

                                    porcVale = gPARAMS02.ValesDespensaCp

                                    ' Any other category pays a percentage of salary over the base
                                    ' days, e.g. 500 * 13 * 0.1 = 650.
                                    mVALE = (mTRABAJADOR.SueldoDiario * diasBape) * porcVale

                                End If

                                ' Caps the calculated voucher at mUMA times the cap days.
                                If mVALE > LIMITE_PRECALCULO Then
                                    mVALE = LIMITE_PRECALCULO
                                End If

                                If mVALE > LIMITE_EXENTO Then
                                    GRAVADO = LIMITE_EXENTO
                                Else
                                    GRAVADO = mVALE
                                End If

                            End If

                            ' A zero or negative voucher writes nothing, so 45, 49, EX49 and PSGR
                            ' keep their earlier values.
                            If mVALE > 0 Then
                                mCONCEPTOS.Item("45").Total = mVALE
                                ' Exento, 49 and EX49 all receive the capped exempt part. For
                                ' example, a 1200 voucher with 1000 of exempt room writes 1000 to
                                ' each.
                                mCONCEPTOS.Item("45").Exento = GRAVADO
                                mCONCEPTOS.Item("49").Total = GRAVADO
                                mCONCEPTOS.Item("EX49").Total = GRAVADO

                                ' Only the part above the exempt amount goes to PSGR, e.g. 1200 -
                                ' 1000 = 200.
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)

                            End If


                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            ' Unlike the other handlers, this message includes the worker key to identify whose
            ' calculation failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
