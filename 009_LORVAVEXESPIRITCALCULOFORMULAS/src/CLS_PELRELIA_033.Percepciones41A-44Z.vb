' Computes a group of payroll perception concepts, each stored in the shared mCONCEPTOS collection
' under a code, by writing that concept's Total, Exento and Gravado. Most methods first honour a
' captured amount (Capturado with Cap1 to Cap3) and otherwise apply a rule based on worker keys,
' period flags, balances in mSALDOS or other concepts' totals. Many methods also add their result
' into the running accumulators "PGR1" or "PSGR", so each should run once per calculation. Order
' between methods matters: p_41B_ASISTENCIA_PERFECTA_ reads "40B", both "43" methods write the
' same concept, and p_44Z_LIQFAEMPTRAB_ sums and then clears "44", "44A" and "28". Any exception
' is shown in a message box and not rethrown, so updates made before the failure stay in the
' collection.
Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO

#Region "PERCEPCIONES"



#End Region


    ''' <summary>
    ''' Sets concept "41A" from the captured amount, then may add a fixed bonus chosen by the
    ''' worker's position key. The result is mirrored into "53E" and accumulated into "PGR1". The
    ''' whole amount is taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               )
        Try
            With mCONCEPTOS

                ' If "41A" is not captured, Total keeps whatever value it already had before this
                ' call, and the bonus below is added to that value.
                If .Item("41A").Capturado Then
                    ' Cap2 takes precedence over Cap1 whenever it is non-zero.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' The bonus applies only when the period's IsMesFin flag is set. VB's And
                ' evaluates both sides, so ClaveCompania is read even when the flag is false.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid(key, 5, 3) takes characters 5 to 7 of the trimmed position key, so
                    ' "ABCD605X" yields "605" and adds 100. A key shorter than five characters
                    ' yields an empty string and matches no group.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    ' The three code groups share no value, so at most one of the three increments
                    ' is applied.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' "53E" receives a copy of the final "41A" total, bonus included, and does not
                ' accumulate.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                ' With Exento forced to 0, Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            ' Errors are only reported. Any fields already written before the failure, including
            ' the "PGR1" increment, are not rolled back.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets "41B" from its captured Cap1. For company "005" with branch "005" it instead copies the
    ''' captured Cap1 of "40B", not the Total of "40B". The amount is added to "PGR1" and is fully
    ''' taxed.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               )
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
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes "41C" as a number of daily wages and writes the same amount into "40B". It adds
    ''' "41C" to "PGR1". Both concepts are fully taxed.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                )
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' The captured Cap1 acts as a multiplier of the daily wage. For example, Cap1
                    ' = 2 with SueldoDiario = 300 gives 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    ' This branch requires company "002", CategoriaFactor "S", worker type "SNA"
                    ' or "SPA", and department "304" or "1022". It pays exactly one daily wage.
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' The wage is cancelled when DAUS differs from DIASO or DIASR is non-zero. For
                    ' example, DAUS 2 and DIASO 2 give a difference of 0, so with DIASR 0 the wage
                    ' is kept.
                    If (.Item("DAUS").Total - .Item("DIASO").Total <> 0) Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Copies the captured Cap1 into "41D" and adds it to "PGR1" as a fully taxed amount. When the
    ''' concept is not captured, it reuses the existing Total.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                )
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
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works the same way as the "41D" method, but for concept "41E".
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                )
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
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function

#Region "FONDO AHORRRO y VALE GASOLINA"

    ''' <summary>
    ''' Computes concept "42" and splits it into an exempt part, limited by a remaining monthly
    ''' exemption, and a taxed part. It publishes the exempt part as "EX42" and adds the taxed part
    ''' to "PSGR". MOD_CALCULO "F" drops vacation days and zeroes the concept unless it is marked
    ''' IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String _
                                     )

        Dim mSalarioTope, mTopeExento, mTopeFondo, mDiasFondo, mDiasVacaciones, mImporte, mPorcentaje As Double
        Dim mDiasComputables As Double = 0
        Dim mDiasAusencia As Double = 0

        Try
            ' The base for the fund ceiling is the UMA when AplicaUma is "SI", and the minimum
            ' wage otherwise. The exemption base on the next line is chosen separately through
            ' Exento_UMA.
            mSalarioTope = IIf(mCONCEPTOS("42").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            Dim mSalarioExento As Double = IIf(mCONCEPTOS("42").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            mDiasVacaciones = mCONCEPTOS("DVAC").Total
            If MOD_CALCULO = "F" Then
                mDiasVacaciones = 0
            End If

            ' For example, mSalarioTope = 100 gives 100*30*10*0.13 = 3900. The next line prorates
            ' this by days: with DNOM 15 and the other day counts at 0, the result is 3900/30*15 =
            ' 1950.
            mTopeFondo = mSalarioTope * 30 * 10 * 0.13
            mTopeFondo = mTopeFondo / 30 * (mCONCEPTOS("DNOM").Total + mDiasVacaciones + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)

            mTopeExento = mSalarioExento * 30 * 10 * 0.13
            ' The exemption already used this month, taken from mANUALES "EX42", is subtracted. It
            ' is floored at 0, so 3900 - 3000 leaves 900, and 3900 - 4000 leaves 0.
            mTopeExento -= mANUALES("EX42").AcumuladoMensual
            mTopeExento = IIf(mTopeExento <= 0, 0, mTopeExento)

            If mCONCEPTOS("42").Capturado Then
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    mImporte = mCONCEPTOS("42").Total
                Else
                    mImporte = 0
                    mCONCEPTOS("42").Total = mImporte
                End If
                ' In "F" mode a non-IsFiniquito concept is zeroed entirely and Capturado is
                ' cleared. Later calculations will therefore treat it as not captured.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    mImporte = 0
                    mCONCEPTOS("42").Cap1 = mImporte
                    mCONCEPTOS("42").Cap2 = mImporte
                    mCONCEPTOS("42").Cap3 = mImporte
                    mCONCEPTOS("42").Total = mImporte
                    mCONCEPTOS("42").Capturado = False
                End If
                ' A captured amount becomes the exempt part up to the remaining monthly
                ' exemption. mTopeFondo is not applied in this branch.
                mCONCEPTOS("42").Exento = IIf(mImporte > mTopeExento, mTopeExento, mImporte)
            Else
                ' Departments and positions are matched as ",key," inside the comma-separated
                ' parameter lists. A match exits the method before "42", "EX42" and "PSGR" are
                ' touched, so they keep their prior values.
                If InStr(MOD_GLOBAL.gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    Exit Function
                End If
                If InStr(MOD_GLOBAL.gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    Exit Function
                End If

                mDiasFondo = mCONCEPTOS("DVIG").Total + mDiasVacaciones + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                mDiasComputables = mDiasVacaciones + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                ' Absences count only as DAUS minus DIASO. With DVIG 15, no computable days, DAUS
                ' 2 and DIASO 0, the fund days are 13.
                mDiasAusencia = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                mDiasFondo = mCONCEPTOS("DVIG").Total + mDiasComputables - mDiasAusencia
                If mDiasFondo <= 0 Then
                    mDiasFondo = 0
                End If

                ' Worker types whose first letter is "S" use the FondoAhorroSp rate. All others
                ' use FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mPorcentaje = MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                Else
                    mPorcentaje = MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                End If

                ' For example, with SueldoDiario 300, 13 days and a rate of 0.1, the amount is
                ' 390. Cap1 is reused to record the day count instead of an amount.
                mImporte = mTRABAJADOR.SueldoDiario * mDiasFondo * mPorcentaje
                mCONCEPTOS("42").Cap1 = mDiasFondo
                mCONCEPTOS("42").Total = mImporte

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    mImporte = 0
                    mCONCEPTOS("42").Cap1 = mImporte
                    mCONCEPTOS("42").Cap2 = mImporte
                    mCONCEPTOS("42").Cap3 = mImporte
                    mCONCEPTOS("42").Total = mImporte
                    mCONCEPTOS("42").Capturado = False
                End If

                ' The prorated ceiling limits the amount. The exempt part is then the smaller of
                ' that amount and the remaining exemption. For example, an amount of 390 with 900
                ' of exemption left is fully exempt.
                If mImporte > mTopeFondo Then
                    mImporte = mTopeFondo
                End If
                If mImporte > mTopeExento Then
                    mCONCEPTOS("42").Exento = mTopeExento
                Else
                    mCONCEPTOS("42").Exento = mImporte
                End If
            End If

            ' Total is overwritten with mImporte. In the computed branch this means the value
            ' after the ceiling, not the value stored at the earlier step.
            mCONCEPTOS("42").Total = mImporte
            mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
            ' "PSGR" gains only the taxed portion, Total minus "EX42".
            mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)

            ' For TipoNomina 6 the concept and its exempt mirror are cleared after "PSGR" has
            ' already been increased above.
            If mPERIODO.TipoNomina = 6 Then
                mCONCEPTOS("42").Total = 0
                mCONCEPTOS("EX42").Total = 0
                mCONCEPTOS("42").Exento = 0
                mCONCEPTOS("42").Gravado = 0
            End If

            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                ' Single quotes in the worker key are doubled so the DataTable.Select filter stays
                ' a valid string literal.
                Dim mRows() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim mCompEjecutiva As Boolean = False
                If mRows.Length > 0 Then
                    ' IIf evaluates both arguments. A DBNull column yields False, and otherwise
                    ' the stored value is used.
                    mCompEjecutiva = IIf(Not IsDBNull(mRows(0)("COMP_EJECUTIVA")), mRows(0)("COMP_EJECUTIVA"), False)
                End If
                ' For flagged workers the "42" total is deducted from a positive "13" total, and
                ' "13" becomes fully taxed. The deduction uses "42" after any TipoNomina 6
                ' zeroing.
                If mCompEjecutiva AndAlso mCONCEPTOS("13").Total > 0 Then
                    mCONCEPTOS("13").Total -= mCONCEPTOS("42").Total
                    mCONCEPTOS("13").Exento = 0
                    mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total - mCONCEPTOS("13").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the "42A" total, or 0 if all three are
    ''' zero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )

        Try
            ' When the concept is not captured, Total is left unchanged.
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
                ' Both Exento and Gravado are zero and nothing is accumulated, so this concept
                ' adds nothing to "PGR1" or "PSGR".
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Efectua el calculo del Vales de Gasolina
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        ' Concept "43" is also written by p_43_LiquidacionFondoAhorroTrabajador. Whichever method
        ' runs later determines the Total, and only this method adds it to "PGR1".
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
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "44" from a captured value or from the "54" balance. It mirrors the amount into "EX44"
    ''' and marks it fully exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )

        With mCONCEPTOS

            Try
                ' Priority is Cap1, then Cap2, then Cap3, using the first non-zero value. If all
                ' three are zero the total is 0.
                If .Item("44").Capturado Then
                    If .Item("44").Cap1 <> 0 Then
                        .Item("44").Total = .Item("44").Cap1
                    ElseIf .Item("44").Cap2 <> 0 Then
                        .Item("44").Total = .Item("44").Cap2
                    ElseIf .Item("44").Cap3 <> 0 Then
                        .Item("44").Total = .Item("44").Cap3
                    Else
                        .Item("44").Total = 0
                    End If
                Else
                    ' Without a captured value or a "54" balance entry, Total keeps its previous
                    ' value.
                    If mSALDOS("54") IsNot Nothing Then
                        .Item("44").Total = mSALDOS("54").Saldo
                    End If
                End If
                ' "EX44" is written before p_44Z_LIQFAEMPTRAB_ clears "44".Total, so "EX44" keeps
                ' the amount afterwards.
                mCONCEPTOS("EX44").Total = .Item("44").Total
                .Item("44").Exento = .Item("44").Total
                .Item("44").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Works the same way as the "44" method, but uses the "54A" balance. It writes "44A" and its
    ''' mirror "EX44A", marking the whole amount exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )

        With mCONCEPTOS

            Try
                If .Item("44A").Capturado Then
                    If .Item("44A").Cap1 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap1
                    ElseIf .Item("44A").Cap2 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap2
                    ElseIf .Item("44A").Cap3 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap3
                    Else
                        .Item("44A").Total = 0
                    End If
                Else
                    ' When there is no "54A" balance entry and no capture, "44A".Total stays as it
                    ' was.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Item("44A").Total = mSALDOS("54A").Saldo
                    End If
                End If
                mCONCEPTOS("EX44A").Total = .Item("44A").Total
                .Item("44A").Exento = .Item("44A").Total
                .Item("44A").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Writes concept "43", the same concept used by p_43_ValesGasolina_. It leaves Exento and
    ''' Gravado untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )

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
                    With mCONCEPTOS
                        ' The inner With rebinds the dot prefix to the collection. The formula is
                        ' the annual accumulation of "54" minus half of "71"'s total; for example,
                        ' 10000 - 2000/2 = 9000.
                        .Item("43").Total = .Item("54").AcumuladoAnual - (.Item("71").Total / 2)
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept "43A" from captured values or from the "54A" accumulation less half of
    ''' "71".
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )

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
                    With mCONCEPTOS
                        ' Same formula as the worker liquidation, but based on the company
                        ' balance "54A". Exento and Gravado are not set here.
                        .Item("43A").Total = .Item("54A").AcumuladoAnual - (.Item("71").Total / 2)
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Combines "44", "44A" and "28" into "44Z" and then clears their totals. It must run after
    ''' those three concepts are calculated, or their amounts are missed.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        Try
            With mCONCEPTOS
                ' If "44Z" is captured but Cap1, Cap2 and Cap3 are all zero, no branch sets Total,
                ' and it keeps its prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 5000 + 4000 + 300 gives 9300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Only the Total fields are reset. Their Exento values, "EX44" and "EX44A" keep
                ' the amounts written earlier.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined total carries neither an exempt nor a taxed part and is not added
                ' to any accumulator.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

#End Region



End Class
