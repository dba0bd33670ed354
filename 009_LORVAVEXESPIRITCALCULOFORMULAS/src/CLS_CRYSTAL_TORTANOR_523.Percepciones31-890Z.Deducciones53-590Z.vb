' Computes several payroll perception and deduction concepts for one worker and period by reading
' and writing entries of a shared concept collection keyed by code, with wage bases, percentages
' and exclusion lists taken from the global gPARAMS02. Most routines follow one pattern: a
' captured value takes priority, otherwise an amount is derived from day counters such as DVIG,
' DNOM, SEPD, DPEND, DAUS and DIASO, and the result is split into Exento and Gravado. Taxable
' remainders are added with += into the running accumulators PGR2 and PSGR, so the caller must
' reset them and run each routine once per calculation. Order matters between routines: d_53 reads
' concept 45, p_44Z consumes 44, 44A and 28, and p_42 can reduce concept 13. Errors are caught and
' shown in a message box, and whatever was written before the failure stays.
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO
    ''' <summary>
    ''' When captured, the total is the first nonzero of Cap1, Cap2 and Cap3, or zero if all are
    ''' zero; otherwise the incoming Total is kept. The total is then split at a ceiling of 15 daily
    ''' UMA or 15 daily minimum wages, chosen by Exento_UMA, with the exempt part stored in EX31 and
    ''' the taxable part added to PGR2.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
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

                Dim pStoP20 As Double
                ' IIf evaluates both values and returns Object, converted to Double here. Example:
                ' with UMA_Diario 100 and Exento_UMA set, the ceiling is 1500; a total of 2000
                ' gives EX31 1500, Gravado 500 and adds 500 to PGR2, while a total of 1000 is
                ' fully exempt and adds nothing.
                pStoP20 = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > pStoP20 Then
                    .Item("EX31").Total = pStoP20
                    ' PGR2 accumulates rather than being assigned, so running this routine twice
                    ' for the same worker counts the taxable part twice.
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = pStoP20
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            ' Errors are only displayed; the function then returns normally and the caller
            ' continues with the values already written.
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 40 comes from Cap1 when captured; otherwise an amount is derived only for worker
    ''' types CAR, CES and CJM and then capped. Unless the worker is excluded, the result ends fully
    ''' taxable.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                ' The daily base is the UMA only when AplicaUma is exactly the text SI; any other
                ' value selects the daily minimum wage.
                Dim STOS As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SFOL As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasNom As Double = mCONCEPTOS.Item("DNOM").Total
                ' Ceiling for the computed amount: the chosen daily base times the payroll days in
                ' DNOM, e.g. 200 × 15 = 3000.
                Dim PTOP20 As Double = STOS * DiasNom
                Dim PremioSal As Double = 0
                Dim DiasTrabajar As Double = 0
                With mCONCEPTOS.Item("40")
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        ' Trab_p_punt is a comma-separated list of worker keys; wrapping the key
                        ' in commas stops partial matches such as 12 inside 112, so the list must
                        ' begin and end with a comma for its first and last entries to match. An
                        ' excluded worker returns here with concept 40 untouched, including Exento
                        ' and Gravado.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        ' When PagoVigencia is NO, absence days in DAUS are subtracted; any other
                        ' value pays on DVIG plus SEPD and DPEND days in full.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If

                        ' Only these three worker types get a computed amount, 10% of the daily
                        ' minimum wage per effective day, e.g. 200 × 0.1 × 15 = 300. Other types
                        ' keep whatever Total the concept already holds before the cap below.
                        If Array.IndexOf(New String() {"CAR", "CES", "CJM"}, mTRABAJADOR.TipoTrabajador.Trim) >= 0 Then .Total = gPARAMS02.SalarioMinimoDf * 0.1 * DiasTrabajar
                        ' The cap applies only to the computed path; a captured Cap1 is not
                        ' limited.
                        If .Total >= PTOP20 Then .Total = PTOP20
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as p_40 for concept 41, with Trab_p_asis as the exclusion list: a captured Cap1
    ''' wins, otherwise types CAR, CES and CJM get 10% of the daily minimum wage per effective day,
    ''' capped at the daily base times DNOM, and the result is fully taxable.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim STOS As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SFOL As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasNom As Double = mCONCEPTOS.Item("DNOM").Total
                Dim PTOP20 As Double = STOS * DiasNom
                Dim PremioSal As Double = 0
                Dim DiasTrabajar As Double = 0
                With mCONCEPTOS.Item("41")
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        ' Same comma-delimited match as in p_40; an excluded worker returns before
                        ' Exento and Gravado are written.
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                        If gPARAMS02.PagoVigencia = "NO" Then
                            DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If
                        Select Case Mid(mPERIODO.Categoria, 1, 1)
                            Case Is = "Q"
                            Case Is = "S"
                        End Select
                        ' Example: a minimum wage of 200 and 12 effective days give 240, which
                        ' stays below a cap of 200 × DNOM whenever DNOM is at least 2.
                        If Array.IndexOf(New String() {"CAR", "CES", "CJM"}, mTRABAJADOR.TipoTrabajador.Trim) >= 0 Then .Total = gPARAMS02.SalarioMinimoDf * 0.1 * DiasTrabajar
                        If .Total >= PTOP20 Then .Total = PTOP20
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 42 and its exempt share in EX42 and adds the taxable rest to PSGR. In
    ''' MOD_CALCULO mode F, vacation days are ignored and the concept is zeroed unless IsFiniquito
    ''' is nonzero.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim FondoAhorroEmpresa As Double = 0
        Dim DiasAdicionales As Double = 0
        Dim DiasAusencia As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim STOS As Double
                            STOS = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim STOSE As Double
                            STOSE = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim DiasVacaciones As Double = mCONCEPTOS.Item("DVAC").Total
                            ' In mode F, vacation days are left out of both the prorated cap and
                            ' the day count.
                            If MOD_CALCULO = "F" Then DiasVacaciones = 0
                            ' The monthly cap is 30 × 10 × 0.13 = 39 times the daily base, then
                            ' prorated per day: with STOS 100 and 15 counted days it becomes 3900
                            ' / 30 × 15 = 1950.
                            Dim FA_PTOP20 As Double = STOS * 30 * 10 * 0.13
                            FA_PTOP20 = (FA_PTOP20 / 30) * (mCONCEPTOS.Item("DNOM").Total + DiasVacaciones + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)
                            Dim FA_PTOSE20 As Double
                            ' The exempt ceiling is 39 times the exempt base, less what EX42 has
                            ' already accumulated this month, floored at zero: 3900 − 3000 leaves
                            ' 900, and a month already past the ceiling leaves 0.
                            FA_PTOSE20 = STOSE * 30 * 10 * 0.13
                            FA_PTOSE20 = FA_PTOSE20 - .Item("EX42").AcumuladoMensual


                            FA_PTOSE20 = IIf(FA_PTOSE20 <= 0, 0, FA_PTOSE20)

                            Dim DiasPeriodoPago As Double = mPERIODO.Dias
                            Dim DiasTrabajar As Double = 0

                            ' On the captured path only Cap1 is used, and the whole captured
                            ' amount becomes exempt without the two caps applied on the computed
                            ' path.
                            If mCONCEPTOS.Item("42").Capturado = True Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    FondoAhorroEmpresa = mCONCEPTOS.Item("42").Total
                                Else
                                    FondoAhorroEmpresa = 0
                                    mCONCEPTOS.Item("42").Total = FondoAhorroEmpresa
                                End If
                                ' And evaluates both sides. Clearing Capturado and all capture
                                ' fields changes the stored concept, so a later pass over the same
                                ' collection treats it as not captured.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                    FondoAhorroEmpresa = 0
                                    mCONCEPTOS.Item("42").Cap1 = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Cap2 = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Cap3 = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Total = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                mCONCEPTOS.Item("42").Exento = FondoAhorroEmpresa
                            Else
                                ' Departments and positions in these comma-delimited lists get
                                ' nothing; returning here skips every write below, including EX42,
                                ' PSGR and the concept 13 adjustment.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + DiasVacaciones + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                DiasAdicionales = DiasVacaciones + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                DiasAusencia = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                                ' Effective days are DVIG plus vacation, DIASC, DPEND and SEPD,
                                ' less absences net of DIASO; e.g. DVIG 15, DPEND 1, DAUS 2, DIASO
                                ' 1 gives 15 + 1 − 1 = 15. Negative results are clamped to zero.
                                DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + DiasAdicionales - DiasAusencia
                                If DiasTrabajar <= 0 Then DiasTrabajar = 0

                                Dim PorFA As Double
                                ' Worker types starting with S use FondoAhorroSp; all others,
                                ' including an empty type, use FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    PorFA = gPARAMS02.FondoAhorroSp
                                Else
                                    PorFA = gPARAMS02.FondoAhorroCp
                                End If
                                FondoAhorroEmpresa = mTRABAJADOR.SueldoDiario * DiasTrabajar * PorFA

                                ' On this path Cap1 holds the day count rather than an amount,
                                ' which records the days used on the concept.
                                mCONCEPTOS.Item("42").Cap1 = DiasTrabajar
                                mCONCEPTOS.Item("42").Total = FondoAhorroEmpresa
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                    FondoAhorroEmpresa = 0
                                    mCONCEPTOS.Item("42").Cap1 = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Cap2 = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Cap3 = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Total = FondoAhorroEmpresa
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If


                                ' The prorated cap limits the amount paid; the exempt part is then
                                ' the lesser of that amount and the remaining monthly ceiling,
                                ' e.g. 1950 paid against 900 remaining gives Exento 900.
                                If FondoAhorroEmpresa > FA_PTOP20 Then FondoAhorroEmpresa = FA_PTOP20


                                If FondoAhorroEmpresa > FA_PTOSE20 Then
                                    mCONCEPTOS.Item("42").Exento = FA_PTOSE20
                                Else
                                    mCONCEPTOS.Item("42").Exento = FondoAhorroEmpresa
                                End If


                            End If

                            ' Total is rewritten with the capped or zeroed amount, replacing the
                            ' uncapped value set earlier, and Exento is mirrored into EX42 so only
                            ' the taxable rest reaches PSGR.
                            mCONCEPTOS.Item("42").Total = FondoAhorroEmpresa
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total

                            ' For payroll type 6 the PSGR addition just made is subtracted back
                            ' with the same values before zeroing, so PSGR ends unchanged.
                            If mPERIODO.TipoNomina = 6 Then
                                mCONCEPTOS.Item("PSGR").Total -= mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            End If


                            ' Only company 001 consults the extra worker data; single quotes in
                            ' the key are doubled so DataTable.Select reads the filter as one
                            ' string literal.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                Dim dtTrabEx As DataRow()
                                Dim CompEjecutiva As Boolean = False
                                dtTrabEx = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                If dtTrabEx.Length > 0 Then
                                    ' A missing row or a DBNull COMP_EJECUTIVA counts as False.
                                    CompEjecutiva = IIf(Not IsDBNull(dtTrabEx(0)("COMP_EJECUTIVA")), dtTrabEx(0)("COMP_EJECUTIVA"), False)
                                End If


                                'Nuevo Octubre 2014 Si gana compensacion ejecutiva
                                If CompEjecutiva And mCONCEPTOS.Item("13").Total > 0 Then
                                    ' The concept 42 amount is taken out of concept 13, which
                                    ' becomes fully taxable; concept 13 must already be computed,
                                    ' and no lower bound is applied to the result.
                                    mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                                    mCONCEPTOS.Item("13").Exento = 0
                                    mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, concept 44 takes the first nonzero capture field, or zero; otherwise it takes
    ''' the Saldo of balance 54, and if that balance is absent the existing Total stays. The amount
    ''' is marked neither exempt nor taxable.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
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
    ''' Same rules as p_44 for concept 44A, fed from balance 54A.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
    ''' Concept 44Z combines 44, 44A and 28, and the three sources are then zeroed so the amount
    ''' appears only once; their routines must run first. A captured 44Z whose capture fields are
    ''' all zero keeps its previous Total.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Zeroing happens on both paths, so when 44Z is captured the computed 44, 44A and
                ' 28 are discarded.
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
    ''' Computes concept 45, mirrors its exempt share into 49 and EX49, and adds the taxable rest to
    ''' PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasTrabajar As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            DiasTrabajar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            ' Working days are DVIG, DVAC, SEPD and DPEND less absences net of
                            ' DIASO, e.g. 15 + 0 + 0 + 1 − (2 − 1) = 15.
                            DiasTrabajar = DiasTrabajar - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

                            ' A worker hired within the period counts from the hire date to the
                            ' period end inclusive, replacing the count above: hired on the 10th
                            ' with the period ending on the 15th gives 5 + 1 = 6 days.
                            If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                                DiasTrabajar = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            Dim DiasTrabajarm As Double = 0
                            DiasTrabajarm = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            DiasTrabajarm = DiasTrabajarm - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)


                            Dim pANIO As Integer = Year(mPERIODO.FechaInicial)
                            Dim pMES As Integer = Month(mPERIODO.FechaInicial)
                            Dim DiasAnio As Integer = DateTime.DaysInMonth(pANIO, pMES)
                            Dim ValesDespensaEmpresa As Double
                            Dim ValesDespensaGravado As Double

                            Dim AcumEmpresa As Double
                            Dim AcumExento As Double

                            Dim PSTOS As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim PSTOE As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            Dim VDesp As Double
                            Dim VDespExento As Double
                            Dim TopeExento As Double

                            ' The ceiling on the amount paid uses 30.4 days and the exempt ceiling
                            ' uses 30, so a base of 100 gives 3040 and 3000. The exempt ceiling is
                            ' then reduced by EX49 accumulated this month and floored at zero.
                            PSTOS = PSTOS * 30.4
                            VDesp = PSTOS
                            PSTOE = PSTOE * 30
                            PSTOE = PSTOE - (mANUALES.Item("EX49").AcumuladoMensual)

                            PSTOE = IIf(PSTOE <= 0, 0, PSTOE)

                            ValesDespensaEmpresa = 0
                            ' A captured Cap1 is not held to the 30.4-day ceiling; it is only
                            ' split against the exempt ceiling.
                            If mCONCEPTOS.Item("45").Capturado = True Then
                                ValesDespensaEmpresa = mCONCEPTOS.Item("45").Cap1
                                If ValesDespensaEmpresa > PSTOE Then
                                    VDespExento = PSTOE
                                Else
                                    VDespExento = ValesDespensaEmpresa
                                End If
                            Else
                                ' CategoriaFactor C selects ValesDespensaCp, anything else
                                ' ValesDespensaSp. Example: daily wage 500 × 15 days × 0.1 = 750,
                                ' under both ceilings, so all 750 is exempt.
                                Dim TopeValesDespensa As Double = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                                ValesDespensaEmpresa = mTRABAJADOR.SueldoDiario * DiasTrabajar * TopeValesDespensa
                                If ValesDespensaEmpresa > VDesp Then ValesDespensaEmpresa = VDesp
                                If ValesDespensaEmpresa > PSTOE Then
                                    VDespExento = PSTOE
                                Else
                                    VDespExento = ValesDespensaEmpresa
                                End If
                            End If

                            ' Nothing is written when the amount is zero or negative, so 45, 49,
                            ' EX49 and PSGR keep their earlier values.
                            If ValesDespensaEmpresa > 0 Then
                                mCONCEPTOS.Item("45").Total = ValesDespensaEmpresa
                                mCONCEPTOS.Item("45").Exento = VDespExento
                                mCONCEPTOS.Item("49").Total = VDespExento
                                mCONCEPTOS.Item("EX49").Total = VDespExento
                                ' PSGR accumulates, so it must be reset by the caller before the
                                ' concepts run.
                                mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses Cap1 when captured, otherwise keeps the Total already on concept 46, and marks the
    ''' whole amount as taxable.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("46").Capturado = True Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is copied into the total only when captured; otherwise the existing Total stays, and
    ''' Exento and Gravado are left as they are.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_890Z for deduction 590Z: Cap1 only when captured, with Exento and Gravado
    ''' untouched.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses Cap1 when captured, otherwise keeps the existing Total, and marks the whole amount as
    ''' taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado = True Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 sets both 53 and the Total of 45, while 45's Exento and concept 49 stay
    ''' as they were; otherwise 53 copies 45's Total, so p_45 must run first.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
End Class
