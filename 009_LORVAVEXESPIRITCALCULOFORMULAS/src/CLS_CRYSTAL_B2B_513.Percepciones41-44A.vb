' Calculates the payroll perception concepts 41 through 44A for one worker: attendance and
' productivity premiums, the savings fund and its interest, gasoline vouchers, and savings fund
' refunds and settlements. Each method reads and writes entries of the shared concept collection,
' keyed by concept code. When an entry is marked as captured, its manual Cap values are used;
' otherwise its amount comes from a formula over gPARAMS02 parameters and day-count concepts such
' as DNOM, DVIG, DAUS and DPEND, so those must be filled before these methods run. Several methods
' add into shared accumulators (PGR1, PSGR, EX44) with +=, or overwrite other concepts (40B, 53E,
' 13), so each method is meant to run once per calculation. Exceptions are shown in a message box,
' and because no method has a Return statement, each one returns Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO_FORMULA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO

#Region "PREMIOS"
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' IIf evaluates both branches and returns Object, which is converted to Double here;
            ' the concept's AplicaUma flag selects the daily UMA or the minimum wage as the base
            ' for the ceiling.
            Dim vUMA As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vSM As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim dias As Double = mCONCEPTOS("DNOM").Total


            ' This is the ceiling for the non-captured premium: the daily base times the DNOM
            ' days. For example, a base of 100 over 15 days gives 1500.
            Dim vGOBIERNO As Double = vUMA * dias


            With mCONCEPTOS("41")
                ' Captured amounts take the first nonzero of Cap1, Cap2, Cap3, and because the
                ' ceiling check sits in the Else branch, captured amounts are never capped.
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
                    ' If neither the Cp nor the Cc parameter is positive, Total is not assigned
                    ' and keeps whatever value the entry already held.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioAsistenciaCp > 0.0 Then
                            ' The paid days are DVIG minus DAUS plus DPEND. With DVIG 15, DAUS 2
                            ' and DPEND 1 that is 14 days; with a base of 100 and Cp 0.1 the
                            ' premium is 140.
                            .Total = vUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0.0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0.0 Then
                            ' Sc is treated as an amount for 15 days and prorated per day. With Sc
                            ' 300 and 14 paid days the premium is 300 / 15 × 14 = 280.
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0.0 Then
                            .Total = vUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        End If
                    End If
                    ' The formula result is limited to vGOBIERNO, so 2000 against a ceiling of
                    ' 1500 becomes 1500.
                    If .Total >= vGOBIERNO Then
                        .Total = vGOBIERNO
                    End If
                End If
                ' The whole premium is taxable, in both the captured and the computed branch.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' SE ACUMULA IMPORTE DE OTROS CONCEPTOS PARA IMPRESION DE RECIBO
                If .Item("41A").Capturado Then
                    ' Unlike concepts 41 and 42A, Cap2 takes precedence over Cap1 here. A
                    ' non-captured entry keeps its prior Total before the bonuses below are added.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                End If

                ' For company 012 in a month-end period, fixed amounts are added according to the
                ' three characters at position 5 of the trimmed job key (Mid is 1-based). A key
                ' such as "ABCD605X" yields "605" and adds 100. The groups do not share codes, so
                ' at most one addition applies, and it stacks on top of any captured amount.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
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

                ' 53E is overwritten with the final 41A total, including the month-end bonus.
                .Item("53E").Total = .Item("41A").Total

                ' PGR1 is accumulated, so running this method twice in one calculation adds the
                ' premium twice.
                .Item("PGR1").Total += .Item("41A").Total

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' Captured entries use Cap1 only. Otherwise only company 005, branch 005 gets a
                ' value, copied from the captured Cap1 of 40B; for anyone else Total keeps its
                ' prior value.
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
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    ' A captured Cap1 is a number of days: 2 days at a daily salary of 500 gives
                    ' 1000. The result is mirrored into 40B as fully taxable.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' CategoriaFactor is compared without trimming here, unlike the other keys in
                    ' this condition.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' The one-day premium is lost when DAUS differs from DIASO, or when any
                        ' DIASR days exist. With DAUS 1 and DIASO 1 and no DIASR, the premium
                        ' stays.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        ' 40B mirrors 41C only inside this qualifying branch; for other workers
                        ' 40B is left as it was.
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
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Only captured entries get a new Total from Cap1; otherwise the prior Total is
                ' added to PGR1 as it is. 41E and 43 follow the same pattern.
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
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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

#End Region

#Region "Fondo Ahorro"
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object

        Dim vDPTO_OCUPA_PTO As Double = 0
        Dim vDAUS_DIASO As Double = 0
        Try


            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS


                        ' vUMA follows AplicaUma and scales the per-day exempt ceiling, while vSM
                        ' follows Exento_UMA and scales the monthly exempt limit, so the two can
                        ' use different bases.
                        Dim vUMA As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vSM As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' DVAC days count toward the paid days below, except in mode "F", where
                        ' they are dropped.
                        Dim vAGUINALDO As Double = .Item("DVAC").Total

                        If MOD_CALCULO = "F" Then
                            vAGUINALDO = 0
                        End If

                        ' 30 × 10 × 0.13 equals 39, so this is 39 base days; divided by 30 it
                        ' becomes 1.3 base days per paid day. With vUMA 100 and 15 paid days, the
                        ' ceiling is 130 × 15 = 1950.
                        Dim vExentoUMA As Double = vUMA * 30 * 10 * 0.13

                        vExentoUMA = ((vExentoUMA / 30) * (.Item("DNOM").Total + vAGUINALDO + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total))

                        ' The monthly exempt limit is 39 times vSM, minus what EX42 has already
                        ' accumulated this month, floored at zero. With vSM 100 and 1000 already
                        ' accumulated, that leaves 2900.
                        Dim vEXENTO As Double = vSM * 30 * 10 * 0.13

                        vEXENTO -= mANUALES.Item("EX42").AcumuladoMensual
                        vEXENTO = IIf(vEXENTO <= 0, 0, vEXENTO)

                        Dim vTOTAL As Double = 0
                        Dim vProporcionPago As Double = mPERIODO.Dias
                        Dim p As Double = 0
                        Dim mFa As Double = 0

                        Select Case .Item("42").Capturado

                            Case True

                                If .Item("42").Cap1 <> 0 Then
                                    .Item("42").Total = .Item("42").Cap1
                                    vTOTAL = .Item("42").Total
                                Else
                                    vTOTAL = 0
                                    .Item("42").Total = vTOTAL
                                End If

                                ' In mode "F", a concept not flagged IsFiniquito is cleared and
                                ' uncaptured, so it pays nothing in that calculation.
                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    vTOTAL = 0
                                    .Item("42").Cap1 = vTOTAL
                                    .Item("42").Cap2 = vTOTAL
                                    .Item("42").Cap3 = vTOTAL
                                    .Item("42").Total = vTOTAL
                                    .Item("42").Capturado = False
                                End If
                                ' Captured amounts are recorded as fully exempt, without the
                                ' vExentoUMA or vEXENTO limits.
                                .Item("42").Exento = vTOTAL

                            Case False

                                ' NO PAGAN FONDO DE AHORRO
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then GoTo Fin

                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then GoTo Fin

                                p = .Item("DVIG").Total + vAGUINALDO + .Item("SEPD").Total + .Item("DPEND").Total

                                ' Paid days are DVIG plus DVAC, DIASC, DPEND and SEPD, minus
                                ' absences not offset by DIASO. With DVIG 15, DPEND 1, DAUS 3 and
                                ' DIASO 1 this gives 15 + 1 − 2 = 14 days.
                                vDAUS_DIASO = vAGUINALDO + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                vDPTO_OCUPA_PTO = .Item("DAUS").Total - .Item("DIASO").Total

                                p = .Item("DVIG").Total + vDAUS_DIASO - vDPTO_OCUPA_PTO

                                If p <= 0 Then p = 0

                                ' A worker type whose first letter is S uses the Sp factor; every
                                ' other type uses Cp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    mFa = gPARAMS02.FondoAhorroSp
                                Else
                                    mFa = gPARAMS02.FondoAhorroCp
                                End If


                                ' For example, a daily salary of 500 over 14 days at a factor of
                                ' 0.05 gives 350. Cap1 stores the day count, not an amount.
                                vTOTAL = mTRABAJADOR.SueldoDiario * p * mFa

                                .Item("42").Cap1 = p
                                .Item("42").Total = vTOTAL

                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    vTOTAL = 0
                                    .Item("42").Cap1 = vTOTAL
                                    .Item("42").Cap2 = vTOTAL
                                    .Item("42").Cap3 = vTOTAL
                                    .Item("42").Total = vTOTAL
                                    .Item("42").Capturado = False
                                End If
                                If vTOTAL > vExentoUMA Then
                                    vTOTAL = vExentoUMA
                                End If
                                ' The exempt part is the smaller of the capped total and the
                                ' remaining monthly limit: 350 against 2900 is fully exempt, so
                                ' nothing taxable reaches PSGR.
                                If vTOTAL > vEXENTO Then
                                    .Item("42").Exento = vEXENTO
                                Else
                                    .Item("42").Exento = vTOTAL
                                End If


                        End Select

                        ' This reassignment also overwrites what the captured and computed
                        ' branches wrote to Total, leaving vTOTAL as the final figure.
                        .Item("42").Total = vTOTAL
                        .Item("EX42").Total = .Item("42").Exento

                        ' Only the taxable remainder of 42 is added to PSGR.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)


                        ' For payroll type 6, 42 and EX42 are zeroed after PSGR has already been
                        ' accumulated above.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0

                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter string stays well formed; only the first matching row is
                            ' read.
                            Dim vROWS() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim vCOMP_EJECUTIVA As Boolean = False
                            If vROWS.Length > 0 Then
                                ' A DBNull COMP_EJECUTIVA counts as False.
                                vCOMP_EJECUTIVA = IIf(Not IsDBNull(vROWS(0)("COMP_EJECUTIVA")), vROWS(0)("COMP_EJECUTIVA"), False)
                            End If
                            ' For executive compensation, the savings fund is deducted from a
                            ' positive concept 13, and what remains is made fully taxable. For
                            ' example, 5000 less 350 leaves 4650.
                            If vCOMP_EJECUTIVA AndAlso .Item("13").Total > 0 Then
                                .Item("13").Total -= .Item("42").Total
                                .Item("13").Exento = 0
                                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Target of the GoTo jumps for excluded departments and job keys.
Fin:
    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Only captured entries set Total, using the first nonzero Cap value. Exento and
            ' Gravado are always zeroed, so this amount is recorded as neither exempt nor taxable.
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
#End Region

#Region "VALES"
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "CONCEPTOS DE EXCEDENTES PARA IMPUESTOS SEPTIEMBRE 2008"
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Without a capture, the whole saldo 54 balance is paid as exempt, if that
                    ' balance exists. EX44 is shared with 44A, so it collects both refunds. The
                    ' captured branch sets only Total and does not touch Exento, Gravado or EX44.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Same flow as concept 44, using saldo 54A. Its amount is added into the same
                    ' EX44 accumulator, after whatever concept 44 already added.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' This method writes concept 43, the same entry that p_43_ValesGasolina_ fills, so
            ' whichever runs later decides that entry's Total.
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
                    ' The division binds first: 54's annual accumulation minus half of 71. With
                    ' 10000 accumulated and 71 at 2000, the result is 9000. Exento and Gravado are
                    ' left unchanged.
                    mCONCEPTOS.Item("43").Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' As in concept 43, neither branch sets Exento or Gravado.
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
                    ' Same formula as 43, on the company balance: 54A's annual accumulation less half of 71.
                    mCONCEPTOS.Item("43A").Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

End Class
