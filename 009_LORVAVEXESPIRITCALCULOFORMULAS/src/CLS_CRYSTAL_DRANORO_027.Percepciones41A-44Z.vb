' Computes payroll perception concepts 41A through 44Z for one worker and one period by reading
' and writing entries in the shared concept collection. Each method sets a concept's Total,
' usually from captured values (Capturado with Cap1–Cap3) when present and otherwise from a rule.
' Most then split Total into Exento and Gravado and add to accumulator concepts such as PGR1 or
' PSGR. Call order matters: 41B reads 40B, 41C overwrites 40B, and 44Z sums 44, 44A and 28 and
' then clears them, so those must run first. Exceptions are shown in a message box, and whatever
' was written before the failure stays in the collection.
Option Strict Off
Option Explicit On
Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' When 41A is captured, Cap2 wins if nonzero, else Cap1; when not captured, Total keeps
    ''' whatever value it had on entry. Company "012" at month end then adds a fixed bonus keyed on
    ''' characters 5–7 of the job key. For example, "ABCD610X" gives "610" and adds 150. The three
    ''' code lists do not overlap, so at most one bonus applies.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                'codigo puesto 605,615,623
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid is 1-based, and a trimmed key shorter than five characters yields an
                    ' empty string, so no bonus is added.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If

                End If
                ' 53E is overwritten with the bonus-inclusive 41A total, while PGR1 is
                ' accumulated, so running this method twice for the same worker doubles PGR1's
                ' share.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' The award is fully taxable: Exento is forced to 0 and Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 41B takes its captured Cap1 directly; otherwise only one company/branch combination
    ''' gets an automatic amount, and everyone else keeps the prior Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 41C converts a captured day count into money. Cap1 = 2 with SueldoDiario = 300 gives
    ''' 600. The same amount is mirrored into 40B, overwriting 40B's Total and making it fully
    ''' taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' The bonus is cancelled if net absences (DAUS minus DIASO) are nonzero or
                    ' DIASR is nonzero. DAUS = 2 and DIASO = 2 with DIASR = 0 keeps it; DAUS = 3
                    ' and DIASO = 2 zeroes it. The zero is still mirrored into 40B.
                    If Not (.Item("DAUS").Total - .Item("DIASO").Total = 0) Or Not (.Item("DIASR").Total = 0) Then .Item("41C").Total = 0
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 41D has no automatic rule: only a captured Cap1 sets it, and its Total is added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 41E follows the same captured-only, fully taxable pattern as 41D.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message())
        End Try

    End Function
    ''' <summary>
    ''' Computes the savings-fund concept 42 and its exempt part EX42. The result is either captured
    ''' or wage × net days × a rate by worker type. It is capped by a prorated limit and made exempt
    ''' up to the remaining monthly allowance. MOD_CALCULO "F" drops vacation days and clears the
    ''' concept unless it is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim mSALARIO_REF As Double
        Dim mEXENTO As Double
        Dim mDIASvig As Double
        Dim mDIASreal_p As Double
        Dim mDIASreal_n As Double
        Dim mDIAScompl_p As Double
        Dim mDIAScompl_n As Double
        Dim mDIASOtotal As Double
        Dim n_FondoAhorro As Double
        Dim mDENOMINADOR As Double
        Dim mFaajornal As Double

        mDIAScompl_p = 0
        mDIAScompl_n = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The reference salary and the exempt base are selected by different flags
                        ' (AplicaUma versus Exento_UMA), so the cap and the exemption can rest on
                        ' different bases.
                        mSALARIO_REF = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                        mEXENTO = IIf(mCONCEPTOS.Item("42").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                        mDIASOtotal = .Item("DVAC").Total

                        ' In mode "F", vacation days (DVAC) are left out of both the cap's day
                        ' count and the completion days.
                        If MOD_CALCULO = "F" Then mDIASOtotal = 0

                        ' The cap is a monthly limit prorated per day. With a reference of 100:
                        ' 100 × 30 × 10 × 0.13 = 3900, divided by 30 gives 130 per day, so 15
                        ' counted days yields 1950.
                        mDENOMINADOR = mSALARIO_REF * 30 * 10 * 0.13
                        mDENOMINADOR = mDENOMINADOR / 30 * (.Item("DNOM").Total + mDIASOtotal + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The exemption is the same monthly figure less what EX42 has already
                        ' accumulated this month, floored at 0. For example, 3900 − 1000 leaves
                        ' 2900, and an over-used allowance leaves 0.
                        mEXENTO = mEXENTO * 30 * 10 * 0.13
                        mEXENTO = mEXENTO - mANUALES.Item("EX42").AcumuladoMensual
                        mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)

                        mDIASvig = mPERIODO.Dias

                        ' A captured amount is taken as is and made entirely exempt; it bypasses
                        ' both the prorated cap and the monthly exemption limit.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                n_FondoAhorro = mCONCEPTOS.Item("42").Total
                            Else
                                n_FondoAhorro = 0
                                mCONCEPTOS.Item("42").Total = n_FondoAhorro

                            End If
                            ' In mode "F", unless the concept is flagged for finiquito, all
                            ' captures are wiped and Capturado is cleared, so the concept pays
                            ' nothing and no longer counts as captured.
                            If MOD_CALCULO = "F" And _
                               mCONCEPTOS.Item("42").IsFiniquito = False Then
                                n_FondoAhorro = 0
                                mCONCEPTOS.Item("42").Cap1 = n_FondoAhorro
                                mCONCEPTOS.Item("42").Cap2 = n_FondoAhorro
                                mCONCEPTOS.Item("42").Cap3 = n_FondoAhorro
                                mCONCEPTOS.Item("42").Total = n_FondoAhorro
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            mCONCEPTOS.Item("42").Exento = n_FondoAhorro
                        Else
                            ' The exclusion lists are comma-delimited, and the key is wrapped in
                            ' commas so "30" does not match "304". An entry matches only if the
                            ' list itself has commas around it. Exiting here leaves 42, EX42 and
                            ' PSGR untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            mDIASreal_p = .Item("DVIG").Total + mDIASOtotal + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Completion days add vacation (unless mode "F"), DIASC, DPEND and
                            ' SEPD; absence days are DAUS net of DIASO.
                            mDIAScompl_p = mDIASOtotal + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mDIAScompl_n = .Item("DAUS").Total - .Item("DIASO").Total

                            ' For example, DVIG = 15, completion = 2, DAUS = 3 and DIASO = 1 give
                            ' 15 + 2 − 2 = 15 days. A negative result is floored at 0.
                            mDIASreal_n = .Item("DVIG").Total + mDIAScompl_p - mDIAScompl_n
                            If mDIASreal_n <= 0 Then mDIASreal_n = 0


                            ' Worker types whose first letter is "S" use the FondoAhorroSp rate;
                            ' every other type uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mFaajornal = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                            Else
                                mFaajornal = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, SueldoDiario = 400, 15 days and a rate of 0.1 give 600
                            ' before the cap.
                            n_FondoAhorro = mTRABAJADOR.SueldoDiario * mDIASreal_n * mFaajornal

                            ' Cap1 records the day count used, but Capturado stays false, so the
                            ' next run recomputes instead of treating it as captured.
                            .Item("42").Cap1 = mDIASreal_n
                            .Item("42").Total = n_FondoAhorro
                            If MOD_CALCULO = "F" And _
                               mCONCEPTOS.Item("42").IsFiniquito = False Then
                                n_FondoAhorro = 0
                                mCONCEPTOS.Item("42").Cap1 = n_FondoAhorro
                                mCONCEPTOS.Item("42").Cap2 = n_FondoAhorro
                                mCONCEPTOS.Item("42").Cap3 = n_FondoAhorro
                                mCONCEPTOS.Item("42").Total = n_FondoAhorro
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' Only the local amount is capped here; Total already holds the
                            ' uncapped value until it is overwritten with the capped one below.
                            ' Exento is then the smaller of the capped amount and the remaining
                            ' exemption.
                            If n_FondoAhorro > mDENOMINADOR Then
                                n_FondoAhorro = mDENOMINADOR
                            End If
                            If n_FondoAhorro > mEXENTO Then
                                mCONCEPTOS.Item("42").Exento = mEXENTO
                            Else
                                mCONCEPTOS.Item("42").Exento = n_FondoAhorro
                            End If
                        End If

                        ' This final Total is the capped (or captured) amount, and EX42 mirrors
                        ' the exempt portion.
                        .Item("42").Total = n_FondoAhorro
                        .Item("EX42").Total = .Item("42").Exento

                        ' PSGR accumulates only the taxable remainder, Total minus EX42.
                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                        ' Payroll type 6 zeroes the concept after PSGR has already been
                        ' incremented, so PSGR keeps the taxable amount added above.
                        If mPERIODO.TipoNomina = 6 Then
                            'Solo en fiscal
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        ' For company "001", the worker's row in the extra-data table is located,
                        ' with single quotes doubled for the Select filter. A missing row or a
                        ' DBNull COMP_EJECUTIVA counts as False.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim rowsEXT() As DataRow = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim compEject As Boolean = False

                            If rowsEXT.Length > 0 Then
                                compEject = IIf(IsDBNull(rowsEXT(0)("COMP_EJECUTIVA")) = False, rowsEXT(0)("COMP_EJECUTIVA"), False)
                            End If

                            ' Executive compensation: a positive concept 13 is reduced by the fund
                            ' total and becomes fully taxable. Because this runs after the type-6
                            ' zeroing, 13 is reduced by 0 in that case.
                            If compEject = True Then
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 42A uses the first nonzero of Cap1, Cap2, Cap3 (or 0) when captured, and otherwise
    ''' keeps its prior Total. Exento and Gravado are always zeroed, so it adds nothing to the
    ''' taxable or exempt split.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' This shorter-signature method also writes concept 43, as the fund-settlement method below
    ''' does. Whichever runs later decides 43's Total, and only this one adds it to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 44 takes the first nonzero capture or, if not captured, the balance of 54 from the
    ''' balances collection. With no 54 balance, Total is left unchanged. The whole amount is exempt
    ''' and copied into EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 44A mirrors concept 44, using the 54A balance and writing EX44A, and is likewise
    ''' fully exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                mCONCEPTOS.Item("EX44A").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' When not captured, the settlement is 54's annual accumulation minus half of 71's total;
    ''' division binds first, so 10000 − 2000 / 2 = 9000. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Same rule as the worker settlement, using 54A's annual accumulation, and it likewise leaves
    ''' Exento and Gravado untouched.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 44Z merges the worker and company refunds with concept 28. If 44Z is captured but
    ''' all three captures are zero, Total keeps its prior value rather than 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                    ' 44, 44A and 28 must already be computed, otherwise stale or zero totals are
                    ' summed.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Only the source Totals are cleared, so the combined amount appears once under
                ' 44Z. Their Exento values and EX44/EX44A keep the figures set earlier.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The merged 44Z total is reported with no exempt or taxable split.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message())
        End Try

    End Function

End Class
