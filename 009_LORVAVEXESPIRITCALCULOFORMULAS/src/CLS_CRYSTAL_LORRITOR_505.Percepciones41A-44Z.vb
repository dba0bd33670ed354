' Calculates payroll concepts 41A through 44Z: attendance and productivity bonuses, the savings
' fund (42) and its interest, refund and settlement entries. Each method reads and writes `Total`,
' `Exento` and `Gravado` on entries of the shared concept collection, keyed by code. When
' `Capturado` is set, most methods take the captured amount from `Cap1`, `Cap2` or `Cap3`;
' otherwise they derive it from worker fields, day-count concepts or saldos. Order matters: 41B
' reads 40B, 41C writes 40B, 42 changes 13, and 44Z consumes and zeroes 44, 44A and 28. Bonus
' methods add to `PGR1` with `+=`, so each should run once per calculation.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.DataRow


Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total comes from the captured `Cap2` when it is nonzero, otherwise from `Cap1`. Company
    ''' "012" then gets a fixed month-end bonus based on the position key, whether or not the amount
    ''' was captured. Without a capture, the bonus is added to whatever `Total` already held. The
    ''' result is copied to 53E and is fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then .Item("41A").Total = .Item("41A").Cap2 Else .Item("41A").Total = .Item("41A").Cap1
                End If
                With mTRABAJADOR
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                        ' `Mid(...,5,3)` takes characters 5–7 of the trimmed position key. For
                        ' example, "ABCD605X" gives "605", which adds 100. The three code groups
                        ' do not overlap, so at most one bonus applies.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or Mid(.ClavePuesto.Trim, 5, 3) = "616" Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If
                    End If
                End With
                ' 53E mirrors 41A after any bonus, so a change to 41A's logic also changes 53E.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount comes from `Cap1`. Otherwise, only company "005" with branch "005" takes
    ''' 40B's `Cap1`. For every other worker, `Total` keeps its prior value and is still added to
    ''' `PGR1`.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & Ex.Message)
        End Try
    End Function

    '''--------------------------------------------------------------------------------------------------------------------------
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When captured, `Cap1` counts days paid at the daily wage. For example, 2 × 350 = 700.
        ' Both branches mirror the result into 40B as fully taxable. They write 40B's `Total`,
        ' while p_41B reads 40B's `Cap1`.
        Try

            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                Else
                    With mTRABAJADOR
                        ' Only company "002" qualifies, with factor "S", worker type SNA or SPA,
                        ' and department 304 or 1022. Any other worker leaves 41C and 40B
                        ' untouched.
                        If .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario

                            ' Any absence voids the bonus. With DAUS = 1 and DIASO = 0, the
                            ' difference is 1, so the total drops to 0. Any nonzero DIASR also
                            ' zeroes it.
                            If (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total) <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0
                            End If
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End With
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & Ex.Message)
        End Try
    End Function
    '''--------------------------------------------------------------------------------------------------------------------------

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only a captured `Cap1` sets the amount. The whole total is taxable and is added to
        ' `PGR1`.
        Try

            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 41D: captured `Cap1`, added to `PGR1`, fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & Ex.Message)
        End Try
    End Function

    '42	Fondo de ahorro
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' Computes the savings-fund contribution and its exempt part. Captured amounts are taken
        ' as they are and treated as fully exempt. Computed amounts are capped and split against a
        ' monthly exempt limit. The taxable part goes to `PSGR`. For company "001", the fund total
        ' may then be deducted from concept 13.
        Dim mDIASO As Double
        Dim mDIAS_FONDO As Double, mTOTAL_FONDO As Double, mTOTAL_EXENTO As Double
        Dim mSAL_FONDO As Double, mTOPE As Double, mSAL_EXCEDENTE As Double
        Dim mFAC_TRABAJADOR As Double
        'REQ-415
        Dim D_DIASC As Double = 0
        Dim D_DIASF As Double = 0
        Dim aTRABAJADORES() As DataRow
        Dim emp_Ejecutiva As Boolean
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPERIODO As CLS_PERIODO
        Dim lANUALES As CLS_COLLECTION_CONCEPTOS

        Try

            lPERIODO = mPERIODO
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lANUALES = mANUALES
            ' The cap's base wage is the daily UMA when `AplicaUma` is "SI", otherwise the minimum
            ' wage. The exempt base at the next line uses the `Exento_UMA` flag instead.
            mSAL_FONDO = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSAL_EXCEDENTE = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mDIASO = lCONCEPTOS.Item("DVAC").Total
            ' In calculation mode "F", vacation days are left out of both the cap's day count and
            ' the fund's credited days.
            If MOD_CALCULO = "F" Then mDIASO = 0
            ' 30 × 10 × 0.13 = 39, so the monthly cap is 39 × the base. Prorated by days, a base
            ' of 100 over 15 days gives 3900 / 30 × 15 = 1950.
            mTOPE = mSAL_FONDO * 30 * 10 * 0.13
            mTOPE = mTOPE / 30 * (lCONCEPTOS.Item("DNOM").Total + mDIASO + lCONCEPTOS.Item("SEPD").Total + lCONCEPTOS.Item("DPEND").Total + lCONCEPTOS.Item("DIASO").Total) 'REQ-182
            ' The exempt allowance is 39 × its base, minus what EX42 has already accumulated for
            ' the month, floored at zero. For example, 3900 − 3000 leaves 900, and an accumulation
            ' of 4000 leaves 0.
            mTOTAL_EXENTO = mSAL_EXCEDENTE * 30 * 10 * 0.13
            mTOTAL_EXENTO = mTOTAL_EXENTO - lANUALES.Item("EX42").AcumuladoMensual
            mTOTAL_EXENTO = IIf(mTOTAL_EXENTO <= 0, 0, mTOTAL_EXENTO)
            mDIAS_FONDO = lPERIODO.Dias
            ' Captured path: `Cap1` is the amount, or 0 when empty. The whole amount becomes
            ' exempt, and neither the cap nor the exempt limit is applied.
            If mCONCEPTOS.Item("42").Capturado = True Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mTOTAL_FONDO = mCONCEPTOS.Item("42").Total
                Else
                    mTOTAL_FONDO = 0
                    mCONCEPTOS.Item("42").Total = mTOTAL_FONDO
                End If

                ' Settlement-mode runs ("F") on a concept not flagged `IsFiniquito` clear all
                ' three captures and drop the captured flag, so the fund pays nothing.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    mTOTAL_FONDO = 0
                    mCONCEPTOS.Item("42").Cap1 = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Cap2 = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Cap3 = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Total = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                lCONCEPTOS.Item("42").Exento = mTOTAL_FONDO
            Else
                ' The department and position lists are comma-delimited and matched with commas
                ' wrapped around the key. ",304,1022," matches "304" but not "30", so each list
                ' needs leading and trailing commas. A match exits before `PSGR` and the
                ' concept-13 check.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & lTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                mDIAS_FONDO = lCONCEPTOS.Item("DVIG").Total + mDIASO + lCONCEPTOS.Item("SEPD").Total + lCONCEPTOS.Item("DPEND").Total

                ' Credited days are vacation + DIASC + DPEND + SEPD. Absent days are DAUS minus
                ' DIASO.
                D_DIASC = mDIASO + lCONCEPTOS.Item("DIASC").Total + lCONCEPTOS.Item("DPEND").Total + lCONCEPTOS.Item("SEPD").Total
                D_DIASF = lCONCEPTOS.Item("DAUS").Total - lCONCEPTOS.Item("DIASO").Total

                ' Fund days are DVIG plus credited days minus absences, floored at zero. For
                ' example, 15 + 0 − 2 = 13.
                mDIAS_FONDO = lCONCEPTOS.Item("DVIG").Total + D_DIASC - D_DIASF
                If mDIAS_FONDO <= 0 Then mDIAS_FONDO = 0

                ' Worker types beginning with "S" use the `FondoAhorroSp` factor. All others use
                ' `FondoAhorroCp`.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mFAC_TRABAJADOR = gPARAMS02.FondoAhorroSp
                Else
                    mFAC_TRABAJADOR = gPARAMS02.FondoAhorroCp
                End If
                ' With a daily wage of 400, 13 days and a factor of 0.05, the fund is 260. `Cap1`
                ' records the days rather than an amount.
                mTOTAL_FONDO = lTRABAJADOR.SueldoDiario * mDIAS_FONDO * mFAC_TRABAJADOR
                lCONCEPTOS.Item("42").Cap1 = mDIAS_FONDO
                lCONCEPTOS.Item("42").Total = mTOTAL_FONDO

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    mTOTAL_FONDO = 0
                    mCONCEPTOS.Item("42").Cap1 = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Cap2 = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Cap3 = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Total = mTOTAL_FONDO
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The cap applies before the exempt split. The exempt part is the smaller of the
                ' capped fund and the remaining exempt allowance.
                If mTOTAL_FONDO > mTOPE Then mTOTAL_FONDO = mTOPE
                If mTOTAL_FONDO > mTOTAL_EXENTO Then
                    lCONCEPTOS.Item("42").Exento = mTOTAL_EXENTO
                Else
                    lCONCEPTOS.Item("42").Exento = mTOTAL_FONDO
                End If
            End If
            ' On the computed path this overwrites the uncapped `Total` written above. On the
            ' captured path it restores the captured amount.
            lCONCEPTOS.Item("42").Total = mTOTAL_FONDO
            ' EX42 mirrors the exempt part, and only the excess over it is added to `PSGR`.
            lCONCEPTOS.Item("EX42").Total = lCONCEPTOS.Item("42").Exento
            lCONCEPTOS.Item("PSGR").Total += (lCONCEPTOS.Item("42").Total - lCONCEPTOS.Item("EX42").Total)
            ' Payroll type 6 zeroes the fund and its exempt mirror. This happens after the `PSGR`
            ' addition above.
            If lPERIODO.TipoNomina = 6 Then
                lCONCEPTOS.Item("42").Total = 0
                lCONCEPTOS.Item("EX42").Total = 0
                lCONCEPTOS.Item("42").Exento = 0
                lCONCEPTOS.Item("42").Gravado = 0
            End If
            '--------------------------------------------------------------------------------------------------------------------------
            'VERIFICAR SI EL EMPLEADO ES SI FONDO AHORRO NO PAGA COMPENSACION EJECUTIVA
            '--------------------------------------------------------------------------------------------------------------------------
            If lTRABAJADOR.ClaveCompania.Trim = "001" Then
                ' Single quotes are doubled because `DataTable.Select` takes a filter expression.
                ' Only the first matching row is used, and a DBNull value or no match means not
                ' executive.
                aTRABAJADORES = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                emp_Ejecutiva = False

                If aTRABAJADORES.Length > 0 Then
                    emp_Ejecutiva = IIf(Not IsDBNull(aTRABAJADORES(0).Item("COMP_EJECUTIVA")), aTRABAJADORES(0).Item("COMP_EJECUTIVA"), False)
                End If

                ' For executives, the fund total is subtracted from a positive concept 13, which
                ' then becomes fully taxable. For example, 5000 − 260 = 4740. This requires 13 to
                ' be calculated before 42.
                If emp_Ejecutiva = True AndAlso lCONCEPTOS.Item("13").Total > 0 Then
                    lCONCEPTOS.Item("13").Total -= lCONCEPTOS.Item("42").Total
                    lCONCEPTOS.Item("13").Exento = 0
                    lCONCEPTOS.Item("13").Gravado = lCONCEPTOS.Item("13").Total - lCONCEPTOS.Item("13").Exento
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & Ex.Message)
        End Try
    End Function
    'REQ44659- Concepto 42A
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The first nonzero of `Cap1`, `Cap2` and `Cap3` wins, or 0 when all are zero. Without a
        ' capture, `Total` is left as is. Both `Exento` and `Gravado` are always zero, and nothing
        ' is added to `PGR1`.
        Try
            With mCONCEPTOS.Item("42A")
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
    ''' <summary>
    ''' Writes the same concept 43 that p_43_LiquidacionFondoAhorroTrabajador writes, so whichever
    ''' runs later sets its `Total`. Here the amount is taxable and added to `PGR1`.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("43").Capturado = True Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch Ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & Ex.Message)
        End Try
    End Function

    '44 DevolucionFondoAhorro

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Takes the first nonzero capture. Otherwise it uses saldo 54 when that entry exists; if
        ' it does not, `Total` keeps its prior value. The whole amount is exempt and mirrored into
        ' EX44.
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
                    ' The Nothing check keeps workers without a saldo 54 record from failing.
                    If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo
                End If

                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0


            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    'REQ44659- Concepto 44A
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rules as concept 44, using saldo 54A and mirroring into EX44A.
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
                    If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo
                End If

                mCONCEPTOS.Item("EX44A").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    'REQ44659- Concepto 43
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without a capture, division binds before subtraction, so the total is the annual 54
        ' accumulation minus half of 71. For example, 6000 − 800 / 2 = 5600.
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & Ex.Message)
        End Try
    End Function
    'REQ44659- Concepto 43A
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same as concept 43, using the annual accumulation of 54A.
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
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines the worker refund (44), the company refund (44A) and 28 into 44Z, then zeroes those
    ''' three totals in both branches, so it must run after 44 and 44A.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    ' Unlike the other capture chains, all-zero captures leave `Total` unchanged
                    ' instead of setting it to 0.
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
                ' After this, only 44Z carries the amount. EX44 and EX44A still hold the values
                ' copied earlier.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                'Exento
                .Item("44Z").Exento = 0
                ' 44Z is recorded with neither an exempt nor a taxable part.
                .Item("44Z").Gravado = 0
            End With

        Catch Ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Ex.Message)
        End Try
    End Function
End Class
