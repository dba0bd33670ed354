' Computes a set of payroll concepts for one worker and one period by reading and writing entries
' of the shared mCONCEPTOS collection, which are keyed by concept codes such as "41A", "42" or
' "44Z". Most methods follow one pattern: a captured value (Cap1, Cap2 or Cap3) replaces the
' computed amount, then Total, Exento and Gravado are set, and several methods add their Total
' into running accumulators such as "PGR1" or "PSGR". Methods read totals written elsewhere
' ("40B", "DAUS", "DIASO", "44", "44A", "28", "54", "71"), so the caller must fill those first,
' and p_44Z_LIQFAEMPTRAB_ must run after p_44 and p_44A because it zeroes their totals. No method
' assigns its Object return value, so results travel only through the collections, and each method
' shows its exceptions in a message box instead of rethrowing them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MODELO

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
	Implements I_FORMULARIO


    ''' <summary>
    ''' Sets 41A from the capture, using Cap2 when it is non-zero and Cap1 otherwise. Then, for
    ''' company "012" in a period where IsMesFin is true, it adds a fixed amount chosen by
    ''' characters 5 to 7 of the trimmed position key. For example, the key "ABCD610X" gives "610",
    ''' so 150 is added. The three code groups do not overlap, so at most one addition applies. When
    ''' 41A is not captured, the bonus is added to whatever Total the concept already held.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               ) As Object
        ' Any exception is shown and swallowed, and assignments made before the failing step stay
        ' in the collection.
        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid returns an empty string when the key is shorter than five characters, so
                    ' such keys match no group and get no addition.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If


                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If


                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" _
                       Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the final 41A amount, while PGR1 is incremented, so
                ' running this method twice in one calculation adds 41A into PGR1 twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                ' Exento is forced to zero, so Gravado always equals Total. The other premium
                ' methods in this file use the same rule.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured Cap1 wins. Otherwise only workers whose company and branch are both "005" get 41B,
    ''' copied from Cap1 of concept 40B. Other uncaptured workers keep 41B's existing Total, and
    ''' that value is still added into PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               ) As Object
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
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
    ''' Writes 41C and 40B together. A captured Cap1 is multiplied by SueldoDiario, so Cap1 2 with a
    ''' daily wage of 300 gives 600, and 40B mirrors that amount. Without a capture, only the
    ''' matching combination of company, category factor, worker type and department earns one day's
    ''' wage.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               ) As Object
        Try
            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else

                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") _
                    And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' Any absence cancels the amount. With DAUS 2, DIASO 2 and DIASR 0 the
                        ' wage is kept, while DAUS 3 with DIASO 2 gives a difference of 1 and
                        ' zeroes it.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        ' 40B copies the final 41C so both report the same fully taxed amount, but
                        ' only 41C is added into PGR1 below.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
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
    ''' Uses captured Cap1 as Total. When the concept is not captured, the existing Total is kept
    ''' and is still added to PGR1 as taxed income.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               ) As Object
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
    ''' Follows the same pattern as p_41D_PREMIO_PRODUCTIVIDAD_ for concept 41E: Cap1 only, no
    ''' exempt part, and the Total is added to PGR1.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                               ) As Object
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


    ''' <summary>
    ''' Computes concept 42 and its exempt copy EX42. The amount is either captured Cap1, or
    ''' SueldoDiario times payable days times a percentage picked from the worker type. The exempt
    ''' part is bounded by a per-period cap that scales with days worked and by a monthly limit
    ''' reduced by EX42 already accumulated. MOD_CALCULO "F" leaves vacation days out and clears the
    ''' concept when its IsFiniquito flag is 0.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String) As Object

        Dim mEXENTO_UMAD As Double,
            mBASE_SDI As Double,
            mEXENTO_SMGD As Double,
            mDIAS_PAGAR As Double,
            mCOTIZACION As Double,
            mDIAS_VACACIONES_PAGADAS As Double,
            mDIFERENCIA1 As Double,
            mDIFERENCIA2 As Double

        Dim mPORCENTAJE2 As Double = 0.0

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Two separate flags pick the base amount. AplicaUma drives the per-day
                        ' cap, and Exento_UMA drives the monthly exempt limit. Each falls back to
                        ' SalarioMinimoDf when its flag is not set.
                        mEXENTO_SMGD = IIf(.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mEXENTO_UMAD = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mDIAS_VACACIONES_PAGADAS = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then mDIAS_VACACIONES_PAGADAS = 0

                        mBASE_SDI = (.Item("DNOM").Total + mDIAS_VACACIONES_PAGADAS + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                        ' The per-period cap works out to base × 1.3 per day. For example, base
                        ' 100 and 15 days gives 100 × 30 × 10 × 0.13 / 30 × 15 = 1950.
                        mBASE_SDI = (mEXENTO_SMGD * 30 * 10 * 0.13) / 30 * mBASE_SDI '130217 CAMBIO
                        '130216 CAMBIO
                        mEXENTO_UMAD = mEXENTO_UMAD * 30 * 10 * 0.13
                        ' The monthly limit is base × 390 minus what EX42 has already accumulated
                        ' this month, floored at zero. For example, base 100 gives 3900, and with
                        ' 3000 already accumulated, 900 remains.
                        mEXENTO_UMAD -= mANUALES.Item("EX42").AcumuladoMensual
                        mEXENTO_UMAD = IIf(mEXENTO_UMAD <= 0, 0, mEXENTO_UMAD)
                        '130216 FIN DE CAMBIO

                        Dim mDIAS_PER = mPERIODO.Dias

                        ' On the captured path, Cap1 is the amount and the whole amount becomes
                        ' exempt. Neither the per-period cap nor the monthly limit is applied.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mCOTIZACION = mCONCEPTOS.Item("42").Total
                            Else
                                mCOTIZACION = 0
                                mCONCEPTOS.Item("42").Total = mCOTIZACION
                            End If
                            ' In MOD_CALCULO "F" with IsFiniquito 0, the capture is cleared and
                            ' Capturado is reset, so the concept contributes nothing to this
                            ' calculation.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                mCOTIZACION = 0
                                mCONCEPTOS.Item("42").Cap1 = mCOTIZACION
                                mCONCEPTOS.Item("42").Cap2 = mCOTIZACION
                                mCONCEPTOS.Item("42").Cap3 = mCOTIZACION
                                mCONCEPTOS.Item("42").Total = mCOTIZACION
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            .Item("42").Exento = mCOTIZACION

                        Else

                            ' Codes are matched as ",code," inside comma-delimited parameter
                            ' lists, so a list needs leading and trailing commas for its first and
                            ' last codes to match. Exit Function skips everything below and leaves
                            ' 42, EX42 and PSGR untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            mDIAS_PAGAR = (.Item("DVIG").Total + mDIAS_VACACIONES_PAGADAS + .Item("SEPD").Total + .Item("DPEND").Total)
                            mDIFERENCIA1 = mDIAS_VACACIONES_PAGADAS + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mDIFERENCIA2 = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Payable days are DVIG plus (vacation + DIASC + DPEND + SEPD) minus
                            ' (DAUS − DIASO), floored at zero. For example, DVIG 15 with the other
                            ' additions at 0, DAUS 2 and DIASO 1 gives 14 days.
                            mDIAS_PAGAR = (.Item("DVIG").Total + mDIFERENCIA1) - mDIFERENCIA2
                            If mDIAS_PAGAR <= 0 Then mDIAS_PAGAR = 0

                            ' Types whose first letter is "S" use FondoAhorroSp, and every other
                            ' type, including an empty one, uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPORCENTAJE2 = gPARAMS02.FondoAhorroSp
                            Else
                                mPORCENTAJE2 = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, wage 300, 14 days and a percentage of 0.13 give 546.
                            ' Cap1 stores the day count so it can be seen later.
                            mCOTIZACION = (mTRABAJADOR.SueldoDiario * mDIAS_PAGAR * mPORCENTAJE2)
                            .Item("42").Cap1 = mDIAS_PAGAR
                            .Item("42").Total = mCOTIZACION
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                mCOTIZACION = 0
                                mCONCEPTOS.Item("42").Cap1 = mCOTIZACION
                                mCONCEPTOS.Item("42").Cap2 = mCOTIZACION
                                mCONCEPTOS.Item("42").Cap3 = mCOTIZACION
                                mCONCEPTOS.Item("42").Total = mCOTIZACION
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            ' The cap limits mCOTIZACION, which becomes both the final Total and
                            ' the ceiling for the exempt part, and the monthly limit then bounds
                            ' Exento. For example, 546 against a cap of 1950 stays 546, and with
                            ' 900 left in the month Exento is 546.
                            If mCOTIZACION > mBASE_SDI Then
                                mCOTIZACION = mBASE_SDI
                            End If
                            If mCOTIZACION > mEXENTO_UMAD Then
                                .Item("42").Exento = mEXENTO_UMAD
                            Else
                                .Item("42").Exento = mCOTIZACION
                            End If


                        End If

                        ' Both paths end here. Total receives the possibly capped amount, and EX42
                        ' copies the exempt part.
                        .Item("42").Total = mCOTIZACION
                        .Item("EX42").Total = .Item("42").Exento

                        ' Only the non-exempt remainder is added to PSGR. This happens before the
                        ' TipoNomina 6 reset, so PSGR keeps the amount even when 42 is cleared
                        ' below.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        ' For company "001", a COMP_EJECUTIVA flag in the worker's extra-data row
                        ' reduces concept 13 by the 42 total, but only when 13 is positive. Single
                        ' quotes in the worker key are doubled so the key forms a valid literal in
                        ' the DataTable.Select filter.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim mPERS As Boolean = False
                            Dim drDatosETC() As DataRow
                            Dim mRegistrosETC As Integer
                            drDatosETC = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            mRegistrosETC = drDatosETC.Length
                            If mRegistrosETC > 0 Then
                                ' Only the first matching row is read, and a DBNull flag counts as
                                ' False.
                                mPERS = IIf(IsDBNull(drDatosETC(0)("COMP_EJECUTIVA")) = False, drDatosETC(0)("COMP_EJECUTIVA"), False)
                            End If

                            If mPERS = True Then
                                If .Item("13").Total > 0 Then
                                    ' Concept 13 is not floored, so a 42 larger than 13 leaves 13
                                    ' negative.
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
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, 42A takes the first non-zero of Cap1, Cap2 and Cap3, or zero if all are zero.
    ''' Without a capture its Total is left as it was. Exento and Gravado are both zeroed, and no
    ''' accumulator is updated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                              ) As Object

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
    ''' Takes only the worker, period and concepts. It writes the same concept "43" as
    ''' p_43_LiquidacionFondoAhorroTrabajador, so whichever of the two runs later sets the final
    ''' Total. Here the total is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' When captured, 44 takes the first non-zero of Cap1, Cap2 and Cap3. Otherwise its Total comes
    ''' from the saldo "54" entry, and it stays unchanged when that lookup returns Nothing.
    ''' p_44Z_LIQFAEMPTRAB_ later folds this Total into 44Z.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                 ) As Object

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
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador for concept 44A, reading saldo "54A" when it is
    ''' not captured. Its Total is also consumed and zeroed by p_44Z_LIQFAEMPTRAB_.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                 ) As Object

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
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "43". When it is not captured, Total is the annual accumulation of 54 minus
    ''' half of 71's total, because division binds tighter than subtraction. For example,
    ''' AcumuladoAnual 1000 with 71 at 200 gives 900. Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Uses the same capture order and the same formula from concepts 54 and 71 as the worker
    ''' variant, but writes into 43A. For example, 1000 and 200 also give 900 here.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                 ) As Object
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Consolidates 44, 44A and 28 into 44Z, then zeroes those three totals, so a second call in
    ''' the same calculation would sum zeros. When captured but Cap1, Cap2 and Cap3 are all zero,
    ''' 44Z keeps its previous Total, whereas the other captured methods set zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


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

                    ' For example, 44 at 500, 44A at 500 and 28 at 50 give 1050.
                    .Item("44Z").Total = .Item("44").Total + _
                                         .Item("44A").Total + _
                                         .Item("28").Total

                End If

                ' The sources are zeroed on the captured path too, so their amounts appear only
                ' through 44Z.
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
