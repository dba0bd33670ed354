' Computes a group of payroll perception and deduction concepts for one worker by reading and
' rewriting the Total, Exento, Gravado and capture fields of items in the mCONCEPTOS collection,
' using rates and limits from the shared gPARAMS02 object. Most methods use a captured value when
' Capturado is set and otherwise derive the amount from day counts, daily salary and parameter
' factors, then split it into exempt and taxable parts. Some methods add their taxable part into
' the running totals PGR2 or PSGR with +=, so each should run once per calculation. Order matters:
' p_44Z_LIQFAEMPTRAB_ reads and then zeroes the totals of 44, 44A and 28, and d_53_VALES_DESPENSA_
' copies the total left by p_45_ValesDespensa. Every method catches its own exceptions and shows
' them in a MessageBox, so a failure leaves the concept partly updated and the calculation carries
' on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports CRYSTAL_SHARED
Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 when the concept is captured, or otherwise
    ''' keeps the Total already in the collection, and then splits that Total into an exempt part
    ''' capped at 15 daily units and a taxable rest that is also added to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

                ' Exento_UMA chooses the base for the cap; for example, with UMA_Diario at 100 the
                ' cap is 1500, so a Total of 2000 gives EX31 1500, Gravado 500, and PGR2 grows by
                ' 500.
                Dim gTOPEFISCAL As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > gTOPEFISCAL Then
                    .Item("EX31").Total = gTOPEFISCAL
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = gTOPEFISCAL
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' In this branch the whole Total is exempt, so the amount added to PGR2 is
                    ' always zero.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try



    End Function
    ''' <summary>
    ''' Uses Cap1 directly when captured; otherwise derives an amount from worked days for worker
    ''' types CAR, CES and CJM and caps it at the daily base times the DNOM total, then marks the
    ''' whole amount as taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                Dim gTOPEUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gSueldoDiario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gSueldoNominal As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap grows with DNOM; for example, a daily base of 100 and DNOM of 15 give a
                ' cap of 1500.
                Dim gSueldoTopeUMA As Double = gTOPEUMA * gSueldoNominal

                With mCONCEPTOS.Item("40")
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        ' The list is searched for the key wrapped in commas, so it must be
                        ' comma-delimited with commas at both ends, such as ",A1,B2,", to match
                        ' whole keys only; a match leaves the method before Exento and Gravado are
                        ' touched.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        Dim gFALTAS As Double
                        ' With PagoVigencia at "NO" the DAUS days are taken off; for example, DVIG
                        ' 15 and DAUS 2 give 13 days, against 15 under any other setting.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            gFALTAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            gFALTAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If
                        ' Only these three worker types get a computed amount; any other type
                        ' keeps whatever Total the concept already had when it reaches the cap
                        ' check below.
                        If Array.IndexOf(New String() {"CAR", "CES", "CJM"}, mTRABAJADOR.TipoTrabajador.Trim) >= 0 Then
                            ' For example, SalarioMinimoDf at 200 and 13 days give 200 × 0.1 × 13
                            ' = 260.
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * gFALTAS
                        End If

                        ' The cap is applied only in the non-captured branch, so a captured Cap1
                        ' is never limited.
                        If .Total >= gSueldoTopeUMA Then
                            .Total = gSueldoTopeUMA
                        End If
                    End If

                    ' The whole amount is treated as taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
        Exit Function


    End Function

    ''' <summary>
    ''' Follows the same steps as p_40_PremioPuntualidad, but for concept 41 and with the exclusion
    ''' list Trab_p_asis.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR

                Dim gTOPEUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gSueldoDiario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim gSueldoNominal As Double = mCONCEPTOS.Item("DNOM").Total
                Dim gSueldoTopeUMA As Double = gTOPEUMA * gSueldoNominal

                With mCONCEPTOS.Item("41")
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        ' A worker whose key appears in the comma-wrapped Trab_p_asis list leaves
                        ' the method without any change to concept 41.
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        Dim gFALTAS As Double
                        If gPARAMS02.PagoVigencia = "NO" Then
                            gFALTAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            gFALTAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If

                        Select Case Mid(mPERIODO.Categoria, 1, 1)
                            Case "Q"
                            Case "S"
                        End Select


                        If Array.IndexOf(New String() {"CAR", "CES", "CJM"}, mTRABAJADOR.TipoTrabajador.Trim) >= 0 Then
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * gFALTAS
                        End If

                        If .Total >= gSueldoTopeUMA Then
                            .Total = gSueldoTopeUMA
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
        Exit Function


    End Function

    ''' <summary>
    ''' Derives the savings-fund amount from paid days, daily salary and a percentage, then limits
    ''' it by a per-period cap and by what remains of an exempt allowance after EX42 accumulated so
    ''' far. A captured Cap1 skips both limits and is fully exempt. When MOD_CALCULO is "F",
    ''' vacation days are left out, and a concept not marked IsFiniquito is cleared.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim gFondoDiario, gTOP As Double
        Dim gFAHORRO, gEXENTO As Double
        Dim gDiasVac As Double
        Dim gTopeExento As Double
        Dim gFaltas As Double
        Dim gIncapacidad As Double = 0
        Dim gFalta As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            gFondoDiario = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            gTopeExento = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            gDiasVac = mCONCEPTOS("DVAC").Total

                            If MOD_CALCULO = "F" Then
                                gDiasVac = 0
                            End If
                            ' The per-period cap is the daily base × 30 × 10 × 0.13, spread over
                            ' the paid days; for example, a base of 100 gives 3900, or 130 a day,
                            ' so 15 DNOM days give 1950.
                            gTOP = gFondoDiario * 30 * 10 * 0.13
                            gTOP = (gTOP / 30) * (mCONCEPTOS.Item("DNOM").Total + gDiasVac + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)
                            ' For example, a base of 100 gives 39000; after subtracting an
                            ' accumulated EX42 of 38000, 1000 is left, and any negative result is
                            ' clamped to 0.
                            gEXENTO = gTopeExento * 30 * 10 * 0.13
                            '-- Exento --

                            gEXENTO -= mANUALES("EX42").AcumuladoMensual
                            gEXENTO = IIf(gEXENTO <= 0, 0, gEXENTO)

                            If mPERIODO.Dias >= 0 Then
                            End If

                            If mCONCEPTOS.Item("42").Capturado = True Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    gFAHORRO = mCONCEPTOS("42").Total
                                Else
                                    gFAHORRO = 0
                                    mCONCEPTOS.Item("42").Total = gFAHORRO
                                End If
                                ' Clearing Cap1 to Cap3 and Capturado discards the captured entry
                                ' from the collection, not only from this run.
                                If (MOD_CALCULO = "F") And (mCONCEPTOS("42").IsFiniquito = False) Then
                                    gFAHORRO = 0
                                    mCONCEPTOS.Item("42").Cap1 = gFAHORRO
                                    mCONCEPTOS.Item("42").Cap2 = gFAHORRO
                                    mCONCEPTOS.Item("42").Cap3 = gFAHORRO
                                    mCONCEPTOS.Item("42").Total = gFAHORRO
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The captured amount becomes fully exempt without checking gTOP
                                ' or gEXENTO.
                                mCONCEPTOS.Item("42").Exento = gFAHORRO
                            Else

                                ' Workers in a listed department or position leave before any 42,
                                ' EX42 or PSGR update.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then Exit Function
                                gFaltas = mCONCEPTOS.Item("DVIG").Total + gDiasVac + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                gIncapacidad = gDiasVac + mCONCEPTOS("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                gFalta = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                                ' Days come to DVIG + (vacation + DIASC + DPEND + SEPD) − (DAUS −
                                ' DIASO); for example, DVIG 15, DAUS 2 and the rest 0 give 13, and
                                ' a negative result is clamped to 0 below.
                                gFaltas = mCONCEPTOS.Item("DVIG").Total + gIncapacidad - gFalta

                                If gFaltas <= 0 Then gFaltas = 0
                                Dim gPorcentajeFA As Double
                                ' Only the first character of TipoTrabajador is checked: "S"
                                ' selects FondoAhorroSp, and anything else selects FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    gPorcentajeFA = gPARAMS02.FondoAhorroSp
                                Else
                                    gPorcentajeFA = gPARAMS02.FondoAhorroCp
                                End If

                                ' For example, a SueldoDiario of 500, 13 days and a rate of 0.13
                                ' give 845.
                                gFAHORRO = mTRABAJADOR.SueldoDiario * gFaltas * gPorcentajeFA
                                ' Cap1 here holds the day count used, not an amount, while
                                ' Capturado stays false.
                                mCONCEPTOS.Item("42").Cap1 = gFaltas
                                mCONCEPTOS.Item("42").Total = gFAHORRO
                                ' This reset runs before the caps, so a non-finiquito "F"
                                ' calculation ends with 0 total and 0 exempt.
                                If (MOD_CALCULO = "F") And (mCONCEPTOS("42").IsFiniquito = False) Then
                                    gFAHORRO = 0
                                    mCONCEPTOS.Item("42").Cap1 = gFAHORRO
                                    mCONCEPTOS.Item("42").Cap2 = gFAHORRO
                                    mCONCEPTOS.Item("42").Cap3 = gFAHORRO
                                    mCONCEPTOS.Item("42").Total = gFAHORRO
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' Continuing the example, 845 stays under gTOP 1950, and its
                                ' exempt part is the smaller of 845 and the 1000 left, which is
                                ' 845.
                                If gFAHORRO > gTOP Then
                                    gFAHORRO = gTOP
                                End If

                                If gFAHORRO > gEXENTO Then
                                    mCONCEPTOS.Item("42").Exento = gEXENTO
                                Else
                                    mCONCEPTOS.Item("42").Exento = gFAHORRO
                                End If

                            End If

                            ' Rewriting Total from gFAHORRO replaces the uncapped amount stored
                            ' earlier with the capped one; EX42 mirrors the exempt part, and only
                            ' the difference goes into PSGR.
                            mCONCEPTOS.Item("42").Total = gFAHORRO
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)

                            ' For TipoNomina 6, the 42 and EX42 values are zeroed after the steps
                            ' above.
                            If mPERIODO.TipoNomina = 6 Then
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            End If

                            ' For company "001", reads the worker's first row in gdtDATOsEXTRAS;
                            ' when COMP_EJECUTIVA is true and concept 13 is positive, the fund
                            ' amount is taken off concept 13, which then becomes fully taxable.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                Dim RDOsTRABAJADORes_EXTRAS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                                Dim gCOMPENSACIONxAusencia As Boolean = False
                                If RDOsTRABAJADORes_EXTRAS.Length > 0 Then
                                    ' A DBNull COMP_EJECUTIVA is read as False.
                                    gCOMPENSACIONxAusencia = IIf(Not IsDBNull(RDOsTRABAJADORes_EXTRAS(0)!COMP_EJECUTIVA) = True, RDOsTRABAJADORes_EXTRAS(0)!COMP_EJECUTIVA, False)
                                End If
                                If gCOMPENSACIONxAusencia = True Then
                                    If mCONCEPTOS("13").Total > 0 Then
                                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Total - mCONCEPTOS("42").Total
                                        mCONCEPTOS("13").Exento = 0
                                        mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total - mCONCEPTOS("13").Exento
                                    End If
                                End If
                            End If


                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
        Exit Function


    End Function

    ''' <summary>
    ''' Uses the first nonzero captured value, or else the Saldo of balance 54 when it exists; with
    ''' no such balance, Total keeps its prior value. The amount is neither exempt nor taxable.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
        Exit Function

    End Function


    ''' <summary>
    ''' Same steps as p_44_DevolucionFondoAhorroTrabajador, for concept 44A and balance 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
        Exit Function

    End Function

    ''' <summary>
    ''' Folds the totals of 44, 44A and 28 into 44Z and then zeroes those three, so it must run
    ''' after the methods that fill them; a captured 44Z uses its first nonzero Cap instead of the
    ''' sum.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        ' If 44Z is captured but all three Cap fields are zero, Total is reset
                        ' to 0.
                        .Item("44Z").Total = .Item("44Z").Cap3
                    Else
                        .Item("44Z").Total = 0
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source totals are zeroed in both branches, so a captured 44Z also clears
                ' them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Computes food vouchers as SueldoDiario × days × a factor, capped at the daily base × 30.4,
    ''' and splits off an exempt part limited by the daily base × 30 less the EX49 accumulated so
    ''' far. A captured Cap1 skips the 30.4 cap but not the exempt limit.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim gNUMDIAS As Double
        Dim gACUMULADO As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            gNUMDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            ' This subtracts DAUS and adds back DIASO; for example, DVIG 15, DAUS
                            ' 2 and DIASO 1 give 14 days.
                            gNUMDIAS -= mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                            ' A hire date inside the period replaces the counted days with
                            ' calendar days from hire to period end, inclusive; for example, a
                            ' hire on the 10th and an end on the 15th give 6, whatever the
                            ' absences.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                gNUMDIAS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If
                            gACUMULADO = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            gACUMULADO -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual

                            Dim gVALESGRATIFICACION As Double
                            Dim gVALESGRATIFICACION_EXENT As Double
                            Dim gDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim gTOPEUMA As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim gTOPEEXENTO As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' For example, a base of 100 gives a voucher cap of 3040, and an
                            ' exempt limit of 3000; after an accumulated EX49 of 2800, only 200
                            ' stays exempt.
                            Dim gTOPEDESPENSA As Double = gTOPEUMA * 30.4
                            gTOPEEXENTO = gTOPEEXENTO * 30
                            gTOPEEXENTO -= mANUALES.Item("EX49").AcumuladoMensual
                            gTOPEEXENTO = IIf(gTOPEEXENTO <= 0, 0, gTOPEEXENTO)


                            gVALESGRATIFICACION = 0
                            If mCONCEPTOS.Item("45").Capturado Then
                                gVALESGRATIFICACION = mCONCEPTOS.Item("45").Cap1
                                If gVALESGRATIFICACION > gTOPEEXENTO Then
                                    gVALESGRATIFICACION_EXENT = gTOPEEXENTO
                                Else
                                    gVALESGRATIFICACION_EXENT = gVALESGRATIFICACION
                                End If

                            Else
                                ' A CategoriaFactor of "C" selects ValesDespensaCp; any other
                                ' value selects ValesDespensaSp.
                                Dim gFACTORVALESDESPENSA As Double = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                                gVALESGRATIFICACION = mTRABAJADOR.SueldoDiario * gNUMDIAS * gFACTORVALESDESPENSA

                                If gVALESGRATIFICACION > gTOPEDESPENSA Then
                                    gVALESGRATIFICACION = gTOPEDESPENSA
                                End If

                                If gVALESGRATIFICACION > gTOPEEXENTO Then
                                    gVALESGRATIFICACION_EXENT = gTOPEEXENTO
                                Else
                                    gVALESGRATIFICACION_EXENT = gVALESGRATIFICACION
                                End If

                            End If

                            ' When the amount is zero or negative, nothing is written, so 45, 49
                            ' and EX49 keep their prior values; otherwise, using the example
                            ' above, 600 gives an exempt 200 into 45, 49 and EX49, and 400 into
                            ' PSGR.
                            If gVALESGRATIFICACION > 0 Then
                                mCONCEPTOS.Item("45").Total = gVALESGRATIFICACION
                                mCONCEPTOS.Item("45").Exento = gVALESGRATIFICACION_EXENT
                                mCONCEPTOS.Item("49").Total = gVALESGRATIFICACION_EXENT
                                mCONCEPTOS.Item("EX49").Total = gVALESGRATIFICACION_EXENT
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)

                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
        Exit Function


    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the Total, and any Total is then fully taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Exit Function

    End Function
    ''' <summary>
    ''' Only a captured Cap1 changes this concept; Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Only a captured Cap1 changes this deduction; otherwise Total keeps its prior value.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the Total, and the whole Total is treated as taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        Exit Function
    End Function

    ''' <summary>
    ''' Mirrors concept 45 into deduction 53, so it must run after p_45_ValesDespensa; a captured
    ''' Cap1 overwrites both 53 and 45's Total but leaves 45's Exento unchanged.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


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
        Exit Function

    End Function

End Class
