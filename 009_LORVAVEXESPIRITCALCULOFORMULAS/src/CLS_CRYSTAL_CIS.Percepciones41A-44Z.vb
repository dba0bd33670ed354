' Computes the payroll perceptions 41A through 44Z for one worker by reading and rewriting entries
' of a shared concept collection keyed by concept code. Most methods follow one pattern: a
' captured value (Cap1, Cap2 or Cap3) overrides the calculated amount, and otherwise a rule based
' on company, branch, position, department, day counters or balances fills Total. Many methods
' then add their Total into the running accumulator PGR1, and the savings fund method adds to
' PSGR, so each method should run only once per calculation or the accumulators grow again. Order
' matters between methods: 41C overwrites 40B, and 44Z sums 44, 44A and 28 and then zeroes them,
' so it must run after those. None of the functions assigns a return value; results travel only
' through the collections, and an exception is shown in a message box, leaving whatever was
' already written.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_CIS

    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, a nonzero Cap2 wins over Cap1; for example Cap1=200 and Cap2=250
                ' gives 250, while Cap2=0 gives 200. If the concept is not captured, Total keeps
                ' whatever it already held.
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' 27/04/2023
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                    ' The three code groups do not overlap, so at most one of the additions
                    ' applies.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the 41A amount, while PGR1 accumulates it, so calling
                ' this method twice adds the amount twice to PGR1.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                ' Nothing is exempt here, so the whole Total is taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function
    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 41B uses only Cap1; Cap2 and Cap3 are ignored.
                If .Item("41B").Capturado = True Then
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
    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    ' The captured Cap1 is treated as a count of days at the daily salary; for
                    ' example Cap1=2 and SueldoDiario=300 gives 600. The result is mirrored into
                    ' 40B, replacing its previous Total.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' Any difference between DAUS and DIASO, or any nonzero DIASR, cancels the
                    ' award. For example, DAUS=2, DIASO=2 and DIASR=0 keep it, while DAUS=3 and
                    ' DIASO=2 give 0.
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    ' 40B mirrors 41C even when it has just been cancelled to zero.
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

    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured Cap1 replaces Total; otherwise the existing Total is kept and still
                ' accumulated into PGR1.
                If .Item("41D").Capturado = True Then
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
    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same captured-or-keep rule as 41D, with the whole amount taxable.
                If .Item("41E").Capturado = True Then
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
    '_________________________________________________________________________________________________________________''_____________________________________________    
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)

        Dim mMaxPercep As Double
        Dim mMaxExento As Double
        Dim DiasParaCalculo As Double
        Dim Vacaciones_Reales_14 As Double

        Dim mDIAS_AUSENTISMOS As Double

        Dim Dias_IMSS As Double = 0

        Dim mDIAS_INCONTAR As Double = 0

        Try
            Dim FactorPorciento As Double
            With mCONCEPTOS

                ' esto aplica con UMA (unidad de media aplica

                Dim SD_UMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' SD_UMA picks the UMA daily value or the minimum wage for the percept cap,
                ' according to the AplicaUma text "SI". EX_UMA picks between them for the exempt
                ' cap, according to the Exento_UMA flag.
                Dim EX_UMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' In MOD_CALCULO "F", vacation days are excluded from the day count used for the
                ' cap.
                Vacaciones_Reales_14 = .Item("DVAC").Total
                If MOD_CALCULO = "F" Then
                    Vacaciones_Reales_14 = 0
                End If
                ' The monthly cap is 13% of ten months' worth of the base, and it is prorated per
                ' day over the paid day counters. For example, a base of 100 gives 100*30*10*0.13
                ' = 3900, which is 130 per day; with 15 days the cap is 1950.
                mMaxPercep = (SD_UMA * 30 * 10 * 0.13)
                mMaxPercep = (mMaxPercep / 30) * (.Item("DNOM").Total + Vacaciones_Reales_14 + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                ' The exempt cap uses the same monthly figure minus the exempt amount already
                ' accumulated this month, floored at zero. For example, 3900 - 3000 = 900, while
                ' 4000 already accumulated gives 0.
                mMaxExento = (EX_UMA * 30 * 10 * 0.13)
                mMaxExento -= mANUALES.Item("EX42").AcumuladoMensual
                mMaxExento = IIf(mMaxExento <= 0, 0, mMaxExento)

                DiasParaCalculo = mPERIODO.Dias
                Dim ImporteVales As Double

                ' A captured amount comes from Cap1 only, and the whole of it is marked exempt at
                ' the end of this branch, without the caps computed above.
                If mCONCEPTOS.Item("42").Capturado = True Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        ImporteVales = mCONCEPTOS.Item("42").Total
                    Else
                        ImporteVales = 0
                        mCONCEPTOS.Item("42").Total = ImporteVales
                    End If

                    ' In a finiquito calculation (MOD_CALCULO "F"), a concept not flagged
                    ' IsFiniquito has all its captures cleared and Capturado reset, so it pays
                    ' zero.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        ImporteVales = 0
                        mCONCEPTOS.Item("42").Cap1 = ImporteVales
                        mCONCEPTOS.Item("42").Cap2 = ImporteVales
                        mCONCEPTOS.Item("42").Cap3 = ImporteVales
                        mCONCEPTOS.Item("42").Total = ImporteVales
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    .Item("42").Exento = ImporteVales

                Else
                    ' The department and position are wrapped in commas so that only whole list
                    ' entries match. For example, the list ",304,1022," matches "304" but not
                    ' "30". Exit Function leaves 42, EX42 and PSGR untouched. The parameter lists
                    ' need leading and trailing commas for their first and last entries to match.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                    Dias_IMSS = .Item("DVIG").Total + Vacaciones_Reales_14 + .Item("SEPD").Total + .Item("DPEND").Total
                    ' Absent-but-counted days add vacation, DIASC, DPEND and SEPD.
                    mDIAS_AUSENTISMOS = Vacaciones_Reales_14 + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                    ' Uncounted days are the absences (DAUS) not offset by DIASO.
                    mDIAS_INCONTAR = .Item("DAUS").Total - .Item("DIASO").Total

                    ' For example, DVIG=15 with no counted absences and DAUS=2, DIASO=0 gives 15 +
                    ' 0 - 2 = 13 days; a negative result becomes 0.
                    Dias_IMSS = .Item("DVIG").Total + mDIAS_AUSENTISMOS - mDIAS_INCONTAR

                    If Dias_IMSS <= 0 Then Dias_IMSS = 0

                    ' Worker types whose first letter is "S" use the FondoAhorroSp rate; all
                    ' others use FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FactorPorciento = gPARAMS02.FondoAhorroSp
                    Else
                        FactorPorciento = gPARAMS02.FondoAhorroCp
                    End If

                    ' For example, 300 * 13 days * 0.13 = 507.
                    ImporteVales = mTRABAJADOR.SueldoDiario * Dias_IMSS * FactorPorciento

                    ' Cap1 is overwritten with the computed day count, so the concept's Cap1 holds
                    ' days rather than money in the automatic case.
                    .Item("42").Cap1 = Dias_IMSS
                    .Item("42").Total = ImporteVales

                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        ImporteVales = 0
                        mCONCEPTOS.Item("42").Cap1 = ImporteVales
                        mCONCEPTOS.Item("42").Cap2 = ImporteVales
                        mCONCEPTOS.Item("42").Cap3 = ImporteVales
                        mCONCEPTOS.Item("42").Total = ImporteVales
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' The amount is first clamped to the prorated percept cap, and then its exempt
                    ' part is limited by what remains of the monthly exempt cap. For example, 507
                    ' is under a cap of 1950, and with 900 of exempt room left, all 507 is exempt;
                    ' with 300 left, only 300 is exempt.
                    If ImporteVales > mMaxPercep Then ImporteVales = mMaxPercep
                    If ImporteVales > mMaxExento Then
                        .Item("42").Exento = mMaxExento
                    Else
                        .Item("42").Exento = ImporteVales
                    End If

                End If

                ' This final assignment replaces the unclamped Total set above. EX42 mirrors the
                ' exempt part, and PSGR accumulates only the taxable remainder, e.g. 507 - 300 =
                ' 207.
                .Item("42").Total = ImporteVales
                .Item("EX42").Total = .Item("42").Exento
                .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total


                ' For payroll type 6 the concept is zeroed, but this happens after the PSGR
                ' accumulation above, so PSGR keeps that contribution.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If

                If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                    Dim dtDATOsEXTRAS As DataRow()
                    Dim Bandera_Penion_Garantizada As Boolean

                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' string stays well formed. Only the first matching row is read, and a DBNull
                    ' in COMP_EJECUTIVA is treated as False.
                    dtDATOsEXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                    Bandera_Penion_Garantizada = False
                    If dtDATOsEXTRAS.Length > 0 Then
                        Bandera_Penion_Garantizada = IIf(IsDBNull(dtDATOsEXTRAS(0).Item("COMP_EJECUTIVA")) = False, dtDATOsEXTRAS(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If Bandera_Penion_Garantizada = True Then
                        ' When the flag is set and concept 13 is positive, the savings fund amount
                        ' is deducted from 13, which becomes fully taxable. For example, 1000 -
                        ' 507 = 493.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

Salir:

    End Function
    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")

                ' The first nonzero capture in the order Cap1, Cap2, Cap3 wins, and all zeros give
                ' 0. An uncaptured concept keeps its Total, and the amount is recorded as neither
                ' exempt nor taxed and is not added to any accumulator.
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
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, which
                ' replaces its Total without touching Exento, Gravado or PGR1.
                If .Item("43").Capturado = True Then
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
    '_________________________________________________________________________________________________________________''_____________________________________________    
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")

                ' Captures follow the Cap1, Cap2, Cap3 precedence. Without a capture, the worker's
                ' balance under key "54" is used when present; if it is absent, Total is left as
                ' it was.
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
                    ' The Nothing check guards against a worker with no balance row; the Saldo is
                    ' copied as is, including zero or negative values.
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
    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Same rule as concept 44, but reading the company-side balance "54A".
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
    '_________________________________________________________________________________________________________________''_____________________________________________    
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    ' The uncaptured amount is the annual accumulation of 54 minus half of concept
                    ' 71's current Total. For example, 10000 - 2000 / 2 = 9000. Exento and Gravado
                    ' are not touched here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '_________________________________________________________________________________________________________________''_____________________________________________    
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    ' Same formula as for concept 43, based on the company-side concept 54A.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    '_________________________________________________________________________________________________________________''_____________________________________________
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the other capture cascades, all captures being zero leaves the previous
                ' Total unchanged instead of setting it to 0.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Uncaptured, 44Z is the sum of the worker fund return, the company fund
                    ' return and concept 28. For example, 9000 + 9000 + 500 = 18500.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source concepts are zeroed even when 44Z was captured, so after this call
                ' their amounts appear only under 44Z. Running it before 44 and 44A have been
                ' calculated would sum stale values.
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


End Class
