' Computes the Total, Exento and Gravado figures for the payroll concepts coded 41A through 45 for
' one worker. Every method works on the same concept collection passed in by the caller, indexed
' by concept code. The methods read day counters such as DVIG, DAUS, DIASO and DPEND and add
' taxable amounts into the running concepts PGR1 or PSGR, so the caller must fill those inputs
' first and must run 44 and 44A before 44Z. A concept marked Capturado always takes its entered
' Cap values in place of the formula. Limits come from the global gPARAMS02 and from monthly
' accumulations in mANUALES. Each method catches its own exceptions and shows them in a message
' box, so the run goes on with any partial updates left in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_DRATAVO : Implements I_FORMULARIO
        Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' When the concept was not captured, Total keeps whatever value it already
                    ' had. With Exento fixed at 0, Gravado always equals Total. Unlike 41B through
                    ' 41E, this total is not added into PGR1.
                    If .Item("41A").Capturado Then
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("41A").Exento = 0
                    .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
            End Try
        End Function

        Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("41B").Capturado Then
                        .Item("41B").Total = .Item("41B").Cap1
                    Else
                        ' This fallback only applies to uncaptured 41B for the single
                        ' company/branch pair shown. It copies 40B's entered Cap1, not its Total.
                        ' Any other uncaptured worker keeps the existing 41B Total.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("41B").Total = .Item("40B").Cap1
                        End If
                    End If
                    ' The amount is added to PGR1 whether it was captured, copied from 40B or left
                    ' as it was. Calling the method twice for the same worker therefore adds it
                    ' twice.
                    .Item("PGR1").Total += .Item("41B").Total
                    .Item("41B").Exento = 0
                    .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
            End Try
        End Function

        Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' In the captured case Cap1 is a number of days priced at the daily salary,
                    ' for example 2 days at 400 gives 800. The result is mirrored into 40B as
                    ' fully taxable.
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' One day's salary is paid only with no unexcused absence (DAUS minus
                        ' DIASO equal to 0) and no DIASR days. For example, DAUS 1 with DIASO 1
                        ' still pays, while DAUS 2 with DIASO 1 zeroes it.
                        If (.Item("DAUS").Total - .Item("DIASO").Total) <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' This is added to PGR1 on every path, including a Total left unchanged for
                    ' workers outside both branches.
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
            End Try
        End Function

        Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("41D").Capturado Then
                        .Item("41D").Total = .Item("41D").Cap1
                    End If
                    ' Same pattern as 41E and 43: a captured Cap1 replaces Total, the amount is
                    ' added into PGR1, and it is fully taxable.
                    .Item("PGR1").Total += .Item("41D").Total
                    .Item("41D").Exento = 0
                    .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
            End Try
        End Function

        Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
            End Try
        End Function

        'p_42_FONDO_AHORRO_
        Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         MOD_CALCULO As String) _
                                         As Object
            ' Concept 42 works in days. It derives a daily exempt cap for this period and a yearly
            ' exempt balance left over after what EX42 has already taken.
            Dim mSUELDO_DIARIO As Double
            Dim mSALARIO_MINIMO As Double
            Dim mDIAS_PAGO As Double
            Dim mFONDO_AHORRO As Double
            Dim mLIMITE_EXENTO As Double
            Dim mLIMITE_EXENTO_SALDO As Double
            Dim mDIAS_PAGO_PERIODO As Double
            Dim mDIAS_VACACIONES As Double
            Dim dSchnorrer As DataRow()
            '
            Dim lPORC_FA As Double = 0
            Dim lFA_AUXILIAR As Double = 0
            Dim lFA_AUXILIAR_2 As Double = 0
            Dim lFA_PERIODOS_VIGENTES As Double
            Try
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            With mCONCEPTOS
                                ' AplicaUma is compared with the text "SI" while Exento_UMA is
                                ' used as a boolean. The period cap base and the yearly balance
                                ' base can therefore come from different daily values.
                                mSUELDO_DIARIO = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mSALARIO_MINIMO = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mDIAS_VACACIONES = .Item("DVAC").Total
                                ' Mode "F" leaves vacation days out of the exempt-cap day count.
                                ' It also triggers the zeroing below for concepts not flagged
                                ' IsFiniquito.
                                If MOD_CALCULO = "F" Then
                                    mDIAS_VACACIONES = 0
                                End If
                                ' The monthly figure is base × 30 × 10 × 0.13, which is base × 39.
                                ' It is then prorated per day over the period days. For example, a
                                ' base of 100 gives 3900, that is 130 per day, so 15 counted days
                                ' allow 1950.
                                mLIMITE_EXENTO = mSUELDO_DIARIO * 30 * 10 * 0.13
                                mLIMITE_EXENTO = (mLIMITE_EXENTO / 30) * (.Item("DNOM").Total + mDIAS_VACACIONES + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                                mLIMITE_EXENTO_SALDO = mSALARIO_MINIMO * 30 * 10 * 0.13
                                ' The yearly balance subtracts the EX42 exemption already
                                ' accumulated. For example, 3900 − 3500 leaves 400; any negative
                                ' result is clamped to 0 on the next line.
                                mLIMITE_EXENTO_SALDO = mLIMITE_EXENTO_SALDO - mANUALES.Item("EX42").AcumuladoMensual
                                mLIMITE_EXENTO_SALDO = IIf(mLIMITE_EXENTO_SALDO <= 0, 0, mLIMITE_EXENTO_SALDO)
                                mDIAS_PAGO_PERIODO = mPERIODO.Dias
                                ' A nonzero Cap1 is taken as the amount. A zero Cap1 still counts
                                ' as captured and gives 0, so the formula branch never runs for
                                ' captured entries.
                                If mCONCEPTOS.Item("42").Capturado Then
                                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                        mFONDO_AHORRO = mCONCEPTOS.Item("42").Total
                                    Else
                                        mFONDO_AHORRO = 0
                                        mCONCEPTOS.Item("42").Total = mFONDO_AHORRO
                                    End If
                                    ' For a mode "F" run on a concept not flagged IsFiniquito, all
                                    ' captured values are wiped and Capturado is cleared. A later
                                    ' pass will therefore see it as uncaptured.
                                    If (MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                        mFONDO_AHORRO = 0
                                        mCONCEPTOS.Item("42").Cap1 = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Cap2 = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Cap3 = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Total = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Capturado = False
                                    End If
                                    ' The captured amount is exempt in full, without applying
                                    ' either cap.
                                    .Item("42").Exento = mFONDO_AHORRO
                                    .Item("EX42").Total = .Item("42").Exento
                                    .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                                Else
                                    ' InStr returns the match position, and any nonzero position
                                    ' counts as True. The key is wrapped in commas, so the
                                    ' parameter list must have a comma around every entry to match
                                    ' whole keys only. Leaving here skips every later step,
                                    ' including the TipoNomina and concept 13 adjustments.
                                    If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                        Exit Function
                                    End If
                                    mDIAS_PAGO = .Item("DVIG").Total + mDIAS_VACACIONES + .Item("SEPD").Total + .Item("DPEND").Total
                                    lFA_AUXILIAR = mDIAS_VACACIONES + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                    lFA_AUXILIAR_2 = .Item("DAUS").Total - .Item("DIASO").Total
                                    ' Paid days are DVIG plus vacation, DIASC, DPEND and SEPD,
                                    ' minus unexcused absences (DAUS − DIASO), floored at 0. For
                                    ' example, DVIG 15 with DAUS 2 and DIASO 0 gives 13.
                                    lFA_PERIODOS_VIGENTES = .Item("DVIG").Total + lFA_AUXILIAR - lFA_AUXILIAR_2
                                    lFA_PERIODOS_VIGENTES = IIf(lFA_PERIODOS_VIGENTES < 0, 0, lFA_PERIODOS_VIGENTES)
                                    ' Only the first letter of the trimmed worker type picks the
                                    ' rate: "S" uses FondoAhorroSp and anything else uses
                                    ' FondoAhorroCp. An empty type falls to the Cp rate.
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                        lPORC_FA = gPARAMS02.FondoAhorroSp
                                    Else
                                        lPORC_FA = gPARAMS02.FondoAhorroCp
                                    End If
                                    ' For example, a daily salary of 500 × 15 days × a 0.13 rate
                                    ' gives 975. Cap1 then records the day count used.
                                    mFONDO_AHORRO = mTRABAJADOR.SueldoDiario * lFA_PERIODOS_VIGENTES * lPORC_FA
                                    .Item("42").Cap1 = lFA_PERIODOS_VIGENTES
                                    .Item("42").Total = mFONDO_AHORRO
                                    If (MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                        mFONDO_AHORRO = 0
                                        mCONCEPTOS.Item("42").Cap1 = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Cap2 = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Cap3 = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Total = mFONDO_AHORRO
                                        mCONCEPTOS.Item("42").Capturado = False
                                    End If
                                    ' The amount is first capped by the period limit, and the
                                    ' exempt part is then capped by the yearly balance. With 975
                                    ' against a 1950 limit and a 400 balance, Exento is 400.
                                    If mFONDO_AHORRO > mLIMITE_EXENTO Then
                                        mFONDO_AHORRO = mLIMITE_EXENTO
                                    End If
                                    If mFONDO_AHORRO > mLIMITE_EXENTO_SALDO Then
                                        .Item("42").Exento = mLIMITE_EXENTO_SALDO
                                    Else
                                        .Item("42").Exento = mFONDO_AHORRO
                                    End If
                                End If
                                ' On the formula path this overwrites the Total set above with the
                                ' amount capped at the period limit. Total and Exento are what
                                ' reach EX42 and PSGR.
                                .Item("42").Total = mFONDO_AHORRO
                                .Item("EX42").Total = .Item("42").Exento
                                .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                                ' Payroll type 6 clears the concept 42 figures after the PSGR
                                ' addition has already been made. Only 42 and EX42 are reset here.
                                If mPERIODO.TipoNomina = 6 Then
                                    .Item("42").Total = 0
                                    .Item("EX42").Total = 0
                                    .Item("42").Exento = 0
                                    .Item("42").Gravado = 0
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                    ' Single quotes in the worker key are doubled so the key stays
                                    ' a valid literal in the DataTable filter expression.
                                    dSchnorrer = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                                    Dim lSchnorrerEject As Boolean = False
                                    If dSchnorrer.Length > 0 Then
                                        ' Only the first matching row is read. A DBNull value in
                                        ' COMP_EJECUTIVA, or no row at all, counts as False.
                                        lSchnorrerEject = CBool(IIf(Not IsDBNull(dSchnorrer(0).Item("COMP_EJECUTIVA")), dSchnorrer(0).Item("COMP_EJECUTIVA"), False))
                                    End If
                                    If lSchnorrerEject = True Then
                                        ' Concept 13 is reduced by the final 42 total only when 13
                                        ' is positive. It can go below zero if 42 is larger. Its
                                        ' Exento is reset so the whole remainder is taxable.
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
                End With
            Catch ex As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
            End Try
        End Function

        Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.Item("42A")
                    ' Captured amounts are taken from the first nonzero of Cap1, Cap2 and Cap3, or
                    ' 0 if all are zero. Uncaptured entries keep their Total. Both Exento and
                    ' Gravado are always zeroed.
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
                MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
            End Try
        End Function

        Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
       As Object
            Try
                With mCONCEPTOS
                    ' Same pattern as 41D: a captured Cap1 becomes Total, the amount goes into
                    ' PGR1, and it is taxed in full.
                    If .Item("43").Capturado Then
                        .Item("43").Total = .Item("43").Cap1
                    End If
                    .Item("PGR1").Total += .Item("43").Total
                    .Item("43").Exento = 0
                    .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
            End Try
        End Function

        Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.Item("44")
                    ' The captured branch sets only Total. It leaves Exento, Gravado and EX44 as
                    ' they were.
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
                        ' When the balance collection yields an entry for 54, its balance is paid
                        ' as fully exempt and added into EX44. If there is no entry, Total is left
                        ' unchanged.
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += .Total
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
            End Try
        End Function

        Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                            .Exento = .Total
                            .Gravado = 0
                            ' 44 and 44A both add into EX44, so after both run EX44 holds their
                            ' sum. For example, 1000 + 1200 gives 2200.
                            mCONCEPTOS.Item("EX44").Total += .Total
                        End If
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
            End Try
        End Function

        Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                        ' Uncaptured, the amount is the annual accumulation of 54 minus half of
                        ' 71's current Total. For example, 10000 − 800 / 2 gives 9600. Exento and
                        ' Gravado are not touched.
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
            End Try
        End Function

        Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                        ' Uses the same 54 and 71 formula as
                        ' p_43_LiquidacionFondoAhorroTrabajador, writing it into 43A.
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
            End Try
        End Function

        Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
       As Object

            Try
                With mCONCEPTOS
                    ' If captured with all three Cap values at zero, there is no Else, so the
                    ' existing 44Z Total stays.
                    If .Item("44Z").Capturado Then
                        If .Item("44Z").Cap1 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap1
                        ElseIf .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        ElseIf .Item("44Z").Cap3 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap3

                        End If
                    Else
                        ' Sums the already computed 44, 44A and 28 totals, for example 1000 + 1200
                        ' + 300 = 2500. This is why those methods must run first.
                        .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                    End If
                    ' The source totals are cleared on both paths, so the amount appears only
                    ' under 44Z. Running this twice would give 0 the second time. The sources'
                    ' Exento values and EX44 are not cleared.
                    .Item("44").Total = 0
                    .Item("44A").Total = 0
                    .Item("28").Total = 0
                    .Item("44Z").Exento = 0
                    .Item("44Z").Gravado = 0
                End With
            Catch ex As Exception
                MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
            End Try

        End Function

        Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            With mCONCEPTOS
                                ' Days are DVIG + DVAC + SEPD + DPEND less unexcused absences
                                ' (DAUS − DIASO).
                                Dim DIAS_NOMINAL As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                                DIAS_NOMINAL = DIAS_NOMINAL - (.Item("DAUS").Total - .Item("DIASO").Total)
                                ' If the worker was hired inside the period, the day count is
                                ' replaced by the inclusive days from hire to period end. For
                                ' example, hired on the 10th with the period ending on the 15th
                                ' gives 6.
                                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                    DIAS_NOMINAL = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                                End If
                                '
                                Dim DIAS_NOMINAL_ACUMULADO As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                                DIAS_NOMINAL_ACUMULADO = DIAS_NOMINAL_ACUMULADO - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)
                                '
                                Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                '
                                Dim SALARIO_MINIMO As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim SALARIO_MINIMO_EXCENTO As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                '
                                Dim valDiario As Double = SALARIO_MINIMO * (15 + .Item("DPEND").Total)
                                Dim valDiarioMex As Double = SALARIO_MINIMO_EXCENTO * 30
                                valDiarioMex = valDiarioMex - mANUALES.Item("EX49").AcumuladoMensual
                                valDiarioMex = IIf(valDiarioMex <= 0, 0, valDiarioMex)
                                '
                                Dim ValesDespensa As Double = 0
                                Dim mValDiario As Double
                                Dim mValExento As Double
                                '
                                If mCONCEPTOS.Item("45").Capturado Then
                                    If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                                        ValesDespensa = mCONCEPTOS.Item("45").Cap1
                                    Else
                                        ValesDespensa = 0
                                    End If
                                    If ValesDespensa > valDiarioMex Then
                                        mValExento = valDiarioMex
                                    Else
                                        mValExento = ValesDespensa
                                    End If
                                Else
                                    ' Category "C" pays salary × days × ValesDespensaCp, and "S"
                                    ' pays ValesDespensaSc / 30 per day. Any other category leaves
                                    ' 0, so nothing is written. For example, 400 × 15 × 0.1 gives
                                    ' 600, under a 100 × 15 = 1500 cap.
                                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                        mValDiario = gPARAMS02.ValesDespensaCp
                                        ValesDespensa = mTRABAJADOR.SueldoDiario * DIAS_NOMINAL * mValDiario
                                    End If
                                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                        mValDiario = gPARAMS02.ValesDespensaSc
                                        ValesDespensa = (mValDiario / 30) * DIAS_NOMINAL
                                    End If
                                    If ValesDespensa > valDiario Then
                                        ValesDespensa = valDiario
                                    End If
                                    ' Continuing the example, a 3000 monthly exempt base less 2700
                                    ' already used leaves 300 exempt, so 300 goes to PSGR as
                                    ' taxable.
                                    If ValesDespensa > valDiarioMex Then
                                        mValExento = valDiarioMex
                                    Else
                                        mValExento = ValesDespensa
                                    End If
                                End If
                                '
                                If ValesDespensa > 0 Then
                                    .Item("45").Total = ValesDespensa
                                    .Item("45").Exento = mValExento
                                    ' The exempt amount is copied into both 49 and EX49, which is
                                    ' the running figure read back through mANUALES for the
                                    ' monthly exempt balance.
                                    .Item("49").Total = mValExento
                                    .Item("EX49").Total = mValExento
                                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                                End If
                            End With
                        End With
                    End With
                End With
            Catch ex As Exception
                ' The worker key is included in the message because this runs per worker, so a
                ' failure shows which record stopped.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
            End Try
        End Function

    End Class

End Namespace
