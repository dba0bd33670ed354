' These functions compute a worker's payroll concepts, which are held in a
' CLS_COLLECTION_CONCEPTOS and looked up by string keys. Each function sets a concept's Total
' either from its captured Cap1, Cap2 and Cap3 values, where the first nonzero one wins, or from
' worker, period, balance and parameter data. Most then split that Total into Exento and Gravado.
' Several functions add into accumulator items shared by all of them (PGR1, PGR2, PGR3, EXEN,
' EX44), so those sums grow with each call, and some functions read totals that others have
' already written. Each function catches its own exceptions and shows them in a MessageBox, so any
' writes made before the failure stay in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

#Region "NETA"

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If all
    ''' three are zero, Total keeps whatever it held on entry. The whole amount is added to PGR1 and
    ''' is entirely Gravado.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If


                ' PGR1 is a running sum that p_43_ValesGasolina_ and p_45_ValesDespensa also add
                ' to, so calling this twice for the same worker counts item 29 twice.
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When the concept is captured, Cap1 is a multiplier of SueldoDiario and Cap2 is a direct
    ''' amount, with Cap1 taking precedence. When it is not captured, Cap1 times SueldoDiario is
    ''' used directly. The resulting Total is then split against a yearly exempt allowance reduced
    ''' by what EX30 has already accumulated in mANUALES.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                Dim mExentoAguin As Double
                ' Example: if GetSalarioMinimo_ returns 100 the allowance starts at 3000, and with
                ' an EX30 AcumuladoAnual of 1000 it drops to 2000. A Total of 3000 (Cap1 = 15,
                ' SueldoDiario = 200) then gives EX30 = 2000, PGR2 += 1000, Exento = 2000 and
                ' Gravado = 1000.
                mExentoAguin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mExentoAguin -= mANUALES.Item("EX30").AcumuladoAnual
                ' Clamps the allowance at zero once the annual accumulation exceeds it, so the
                ' exempt part never goes negative.
                mExentoAguin = IIf(mExentoAguin < 0, 0, mExentoAguin)


                ' Only the part above the allowance reaches PGR2. In the Else branch the
                ' difference added to PGR2 is always zero.
                If .Item("30").Total > mExentoAguin Then

                    .Item("EX30").Total = mExentoAguin
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    ' When the allowance is zero, Exento is set to 0.01 while EX30 stays 0, so
                    ' Gravado ends up 0.01 below the amount added to PGR2.
                    .Item("30").Exento = IIf(mExentoAguin <= 0, 0.01, mExentoAguin)
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else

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
    ''' Total is recomputed only when the concept is captured; otherwise the value already in item
    ''' 31 is used. The split works like the one in p_30_AGUINALDO_, but with PGR3 and EX31.
    ''' </summary>
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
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

                Dim mExentoPTU As Double
                ' This allowance is the GetSalarioMinimo_ value times 15 on every call. Unlike
                ' p_30_AGUINALDO_, it is not reduced by any annual accumulation.
                mExentoPTU = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15


                If .Item("31").Total > mExentoPTU Then

                    .Item("EX31").Total = mExentoPTU
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mExentoPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only Cap3 is read, and only when the concept is captured. The amount is fully Gravado and is
    ''' not added to any PGR accumulator.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Captured values pick Cap1, then Cap2, otherwise zero; Cap3 is ignored. The full Total is
    ''' added to PGR2, the same accumulator p_30_AGUINALDO_ adds to, and all of it is Gravado.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

#End Region

#Region "ANUALES"
    ''' <summary>
    ''' Captured values pick the first nonzero Cap. Uncaptured values are only set for the sucursal
    ''' and puesto pair checked below, and every other worker keeps the incoming Total. The whole
    ''' amount is Gravado.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(
mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf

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
                    '#6. En caso de trabajadores denominados como "OPERADORES", se les otorga un "Premio por Puntualidad".
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then '(OPERADOR)
                        ' For these workers, Cap1 is used even though the concept is not captured,
                        ' so this relies on Cap1 already holding an amount.
                        .Total = .Cap1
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
    ''' Follows the same rules as p_40_PremioPuntualidad, applied to item 41.
    ''' </summary>
    Public Function p_41_PremioAsistencia(
mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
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
                ElseIf mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then '(OPERADOR)
                    .Total = .Cap1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' The exempt cap is derived from GetSalarioMinimo_. A captured Cap1 is used as the amount;
    ''' otherwise the amount is computed from the worked days and a factor chosen by
    ''' CategoriaFactor. The amount is then capped, written to 42 and EX42, and added to EXEN.
    ''' MOD_CALCULO "F" clears the concept unless it is marked IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(
                                           mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal MOD_CALCULO As String)

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mConceptoNeto As Double
                        ' Example: with a GetSalarioMinimo_ value of 100, 100 × 30.4166 × 10 ×
                        ' 0.13 = 3954.16, divided by 30 gives 131.81, and times 14 gives a cap of
                        ' about 1845.27.
                        Dim mExento As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                        mExento = mExento / 30
                        mExento = mExento * 14

                        ' Clearing Cap1 and Total first means that any early Exit Function below
                        ' leaves item 42 at zero, not at stale values from an earlier pass.
                        If Not mCONCEPTOS.Item("42").Capturado Then .Item("42").Cap1 = 0
                        .Item("42").Total = 0
                        ' The Exento and Gravado set in this branch are overwritten after the cap
                        ' is applied below.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mConceptoNeto = mCONCEPTOS.Item("42").Total

                            Else
                                mConceptoNeto = 0
                                mCONCEPTOS.Item("42").Total = mConceptoNeto

                            End If

                            .Item("42").Exento = mConceptoNeto
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        Else

                            ' A key counts as a match only when it equals a whole entry of the
                            ' parameter list. An empty key never matches.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                ' Leaving here skips the cap and the EX42 and EXEN updates, so
                                ' excluded departments and puestos add nothing to EXEN.
                                Exit Function
                            End If
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                Exit Function
                            End If

                            ' Tipo "PL" workers get zero Cap1, Total and Exento and leave before
                            ' any accumulator is touched.
                            If mTRABAJADOR.TipoTrabajador.Trim = "PL" Then
                                .Item("42").Cap1 = 0
                                .Item("42").Total = 0
                                .Item("42").Exento = 0
                                Exit Function
                            End If

                            Dim mDiasTractorFondo As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            Dim mDiasTodosFondo As Double = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            Dim mDiasRestaFondo As Double = .Item("DAUS").Total

                            ' This overwrites the value from the declaration. Example: DNOM 14,
                            ' DVAC 0, DIASC 0, DPEND 0, SEPD 0 and DAUS 2 give 12 days; a negative
                            ' result is clamped to 0.
                            mDiasTractorFondo = .Item("DNOM").Total + mDiasTodosFondo - mDiasRestaFondo
                            If mDiasTractorFondo <= 0 Then mDiasTractorFondo = 0

                            Dim mFondoFactor As Double

                            ' The factor depends only on whether CategoriaFactor starts with "S";
                            ' every other value, including an empty one, uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.CategoriaFactor.Trim, 1, 1) = "S" Then
                                mFondoFactor = gPARAMS02.FondoAhorroSp
                            Else
                                mFondoFactor = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: SueldoDiario 200, 12 days, item 14 Total 0 and a factor of
                            ' 0.13 give (2400 + 0) × 0.13 = 312. Cap1 stores the day count, not an
                            ' amount.
                            mConceptoNeto = ((mTRABAJADOR.SueldoDiario * mDiasTractorFondo) + .Item("14").Total) * mFondoFactor

                            .Item("42").Cap1 = mDiasTractorFondo
                            .Item("42").Total = mConceptoNeto

                            ' In an "F" calculation, a concept not flagged IsFiniquito is zeroed
                            ' and marked uncaptured, so the cap and EXEN steps below then add
                            ' zero.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mConceptoNeto = 0
                                mCONCEPTOS.Item("42").Cap1 = mConceptoNeto
                                mCONCEPTOS.Item("42").Cap2 = mConceptoNeto
                                mCONCEPTOS.Item("42").Cap3 = mConceptoNeto
                                mCONCEPTOS.Item("42").Total = mConceptoNeto
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                        End If

                        ' The cap applies to both captured and computed amounts. Because Exento
                        ' equals the capped amount, Gravado for item 42 always ends at zero.
                        If mConceptoNeto > mExento Then
                            mConceptoNeto = mExento
                        End If

                        .Item("42").Total = mConceptoNeto
                        .Item("EX42").Total = mConceptoNeto
                        ' EXEN is shared with p_45_ValesDespensa and accumulates, so the order of
                        ' the two calls does not change the sum, but repeating either call does.
                        .Item("EXEN").Total += .Item("EX42").Total

                        .Item("42").Exento = mConceptoNeto
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total takes the first nonzero Cap only when captured; otherwise it keeps its incoming value.
    ''' Both Exento and Gravado are forced to zero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(
                                    mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Works like p_29_OTRAS_PERCEPCIONES_: it reads the first nonzero Cap regardless of Capturado,
    ''' adds the result to PGR1 and treats it as fully Gravado.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Uncaptured totals come from the balance under key "54" when mSALDOS has one; otherwise Total
    ''' is left unchanged. The whole amount is Exento.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(
                                    mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                ' EX44 is assigned rather than added to, so this must run before
                ' p_44A_DevolucionFondoAhorroEmpresa, which adds its own part; the opposite order
                ' would lose the 44A amount.
                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador using balance "54A", and adds its Total to
    ''' EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(
mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                mCONCEPTOS.Item("EX44").Total += .Total
                .Exento = .Total
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This writes item "43", the same item p_43_ValesGasolina_ fills, so whichever of the two runs
    ''' later decides that Total. Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(
                                    mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Example: an item 54 AcumuladoAnual of 5000 and an item 71 Total of 800 give
                    ' 5000 − 400 = 4600.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, including the same items 54
    ''' and 71, but writes item 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(
mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Combines 44, 44A and 28 into 44Z, then zeroes the three sources so they are not counted
    ''' twice. It must run after whatever code fills those items. A captured 44Z with all Caps zero
    ''' keeps its incoming Total.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
                    ' Example: 44 = 1000, 44A = 1000 and 28 = 50 give 44Z = 2050, all of it
                    ' Exento.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are cleared on both the captured and computed paths, so a captured
                ' 44Z drops their amounts entirely.
                .Item("44").Total = 0
                .Item("44").Exento = 0

                .Item("44A").Total = 0
                .Item("44A").Exento = 0

                .Item("28").Total = 0
                .Item("28").Exento = 0

                .Item("44Z").Exento = .Item("44Z").Total
                .Item("44Z").Gravado = 0

                ' EX44 is replaced by the combined figure, discarding the sums p_44 and p_44A
                ' placed there.
                .Item("EX44").Total = .Item("44Z").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Item 45 is reset to 0, and "PL" workers leave with it at zero. A captured Cap1 is used
    ''' directly; otherwise an amount is computed only when GetTrabajadorVigenteMesAnterior returns
    ''' nonzero. In both cases the amount is capped at the rounded GetSalarioMinimo_ value times 28,
    ''' and the exempt part goes to EX49, EXEN and item 49.
    ''' </summary>
    Public Function p_45_ValesDespensa(
    mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '14 de diciembre de 2012
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' This value is used both as the condition for the computed branch and,
                        ' converted with CInt, as the number of days.
                        Dim mTrabajadoresCon45 As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                        .Item("45").Total = 0
                        ' Exits before any accumulator is touched, so "PL" workers add nothing to
                        ' EXEN or PGR1.
                        If mTRABAJADOR.TipoTrabajador.Trim = "PL" Then Exit Function

                        Dim mExento As Double
                        Dim mDiasPeriodo45 As Integer
                        Dim mBaseCalculoValesDespensa As Double
                        Dim mConceptoNeto As Double


                        If .Item("45").Capturado Then


                            '27/12/2017. Si capturan vale de despensa, se aplica el tope como en los que se crean
                            mExento = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 28
                            ' Example: a GetSalarioMinimo_ value of 100.4 gives 2811.2, which
                            ' rounds to 2811.
                            mExento = Math.Round(mExento, 0)

                            .Item("45").Total = .Item("45").Cap1
                            mConceptoNeto = IIf(.Item("45").Total <= mExento, .Item("45").Total, mExento)

                            ' The exempt part is recorded under EX49 and item 49, not item 45; the
                            ' portion above the cap goes to PGR1.
                            .Item("EX49").Total = mConceptoNeto
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("49").Exento = mConceptoNeto
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento



                        ElseIf mTrabajadoresCon45 Then

                            ' When the period conditions below fail, the base stays 0, so item 45
                            ' ends at 0 and adds nothing.
                            mDiasPeriodo45 = CInt(mTrabajadoresCon45)


                            mExento = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 28
                            mExento = Math.Round(mExento, 0)

                            mBaseCalculoValesDespensa = 0
                            .Item("45").Total = 0

                            ' A computed amount exists only in the first sequence of a
                            ' "CATORCENAL" period and outside MAGISTERIO payrolls.
                            If mPERIODO.Categoria = "CATORCENAL" And mPERIODO.SecuenciaActual = 1 And Not mPERIODO.TipoNomina = TIPOS_NOMINAS.MAGISTERIO Then

                                If .Item("45").Capturado Then
                                    mBaseCalculoValesDespensa = .Item("45").Cap1

                                Else

                                    Dim mPct45 As Double = 0
                                    If Mid(mTRABAJADOR.CategoriaFactor.Trim, 1, 1) = "S" Then
                                        mPct45 = gPARAMS02.ValesDespensaSp
                                    Else
                                        mPct45 = gPARAMS02.ValesDespensaCp
                                    End If

                                    ' Example: SueldoDiario 200, 14 days, item 14 Total 0 and a
                                    ' 0.10 factor give a base of 280.
                                    mBaseCalculoValesDespensa = ((mTRABAJADOR.SueldoDiario * mDiasPeriodo45) + .Item("14").Total) * mPct45

                                End If

                            End If
                            '02/12/2017 --> SE VALIDA EL TRUNCAMIENTO.
                            If mBaseCalculoValesDespensa > mExento Then mBaseCalculoValesDespensa = mExento
                            ' Only a fraction above .5 rounds up, so 280.6 becomes 281 while 280.5
                            ' becomes 280. The value converts to Decimal here.
                            If (mBaseCalculoValesDespensa - Decimal.Truncate(mBaseCalculoValesDespensa)) > 0.5 Then
                                mBaseCalculoValesDespensa = Decimal.Truncate(Decimal.Add(Decimal.Truncate(mBaseCalculoValesDespensa), 1))
                            Else
                                mBaseCalculoValesDespensa = Decimal.Truncate(mBaseCalculoValesDespensa)
                            End If

                            .Item("45").Total = mBaseCalculoValesDespensa

                            ' The base was already capped above, so here mConceptoNeto equals
                            ' Total and the PGR1 addition is zero.
                            mConceptoNeto = IIf(.Item("45").Total <= mExento, .Item("45").Total, mExento)

                            .Item("EX49").Total = mConceptoNeto
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("49").Exento = mConceptoNeto
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's key, unlike the other handlers in this class.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region


End Class
