' Computes one employee's payroll perceptions and deductions for a period by reading and writing
' items of the concept collection, keyed by concept codes. Each method follows the same pattern:
' when an item is marked Capturado, its Cap1, Cap2 or Cap3 value sets Total. Otherwise Total is
' derived from day counters such as DVIG, DNOM, DAUS and DPEND, from global parameters in
' gPARAMS02, or from balances in mSALDOS. Several methods split Total into Exento and Gravado,
' mirror the exempt part into an EX item, and add the taxable part to the PGR2 or PSGR
' accumulator. p_44Z reads 44 and 44A, and d_53 reads 45, so those must be computed first. Errors
' are shown in a message box and swallowed, except in p_42, which rethrows.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.BASE_DATEN
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Profit-sharing payment (concept 31): takes the captured amount, splits it into exempt and
    ''' taxable parts against a limit of 15 daily wages, and adds the taxable part to PGR2. Results
    ''' go only into the concept items.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 or Cap3 wins, and all zero gives Total 0. If the
                ' item is not captured, Total keeps whatever value it already had and is still
                ' split below.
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

                ' Exento_UMA chooses the daily rate. For example, a rate of 100 gives an exempt
                ' ceiling of 1500.
                Dim vmPREMIO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' With a ceiling of 1500 and a Total of 2000, EX31 and Exento are 1500, while
                ' Gravado and the PGR2 increase are both 500.
                If .Item("31").Total > vmPREMIO Then
                    .Item("EX31").Total = vmPREMIO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = vmPREMIO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or below the ceiling the whole amount is exempt, so the PGR2 addition on
                    ' the next line is always zero.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality bonus (concept 40). It is paid per attendance day at a tenth of the minimum wage
    ''' for the listed worker types, and capped at the daily base times the payroll days (DNOM). The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' AplicaUma = "SI" selects the UMA as the base for the cap. With a base of 200 and a
            ' DNOM of 15, the cap is 3000.
            Dim wPREMIO_BASE As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vSalarioMin As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vDias = mCONCEPTOS.Item("DNOM").Total
            Dim vpremio_limite = wPREMIO_BASE * vDias
            Dim vDivasAsis As Double
            With mTRABAJADOR
                With mCONCEPTOS.Item("40")
                    If .Capturado Then
                        ' A captured Cap1 is taken as is, without the DNOM cap.
                        .Total = .Cap1
                    Else
                        ' Trab_p_punt is a comma-delimited list of employee keys. The key is
                        ' wrapped in commas so a partial key cannot match, and a nonzero InStr
                        ' position counts as True. Listed employees leave the function with
                        ' concept 40 untouched, including Exento and Gravado.
                        If InStr(gPARAMS02.Trab_p_punt, "," + mTRABAJADOR.Clave.Trim + ",") Then
                            Exit Function
                        End If
                        ' With PagoVigencia = "NO", absences (DAUS) are subtracted from the
                        ' attendance days. Any other setting pays on the full vigency, separation
                        ' and pending days.
                        If gPARAMS02.PagoVigencia = "NO" Then '29.06.2024
                            vDivasAsis = 0
                            vDivasAsis = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            vDivasAsis = 0
                            vDivasAsis = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If
                        ' TipoTrabajador is matched as ",type," against this list. The rate
                        ' always uses the minimum wage, whatever AplicaUma
                        ' says. For other types Total is not computed here, but it is still capped
                        ' below.
                        If InStr(",CAR,CES,CJM,", "," + mTRABAJADOR.TipoTrabajador.Trim + ",") Then
                            ' For example, a minimum wage of 200 and 15 attendance days gives 200
                            ' × 0.1 × 15 = 300.
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * vDivasAsis
                        End If
                        ' The comparison uses >=, so a Total exactly equal to the limit is
                        ' reassigned to the same value.
                        If .Total >= vpremio_limite Then
                            .Total = vpremio_limite
                        End If
                    End If
                    ' Nothing is exempt, so Gravado always equals Total.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus (concept 41). Its logic is identical to p_40 except for the concept code
    ''' and the exclusion list Trab_p_asis, so a rule change in one usually needs the same change in
    ''' the other.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' A base of 200 with a DNOM of 15 gives a cap of 3000. Captured values skip this cap.
            Dim wPREMIO_BASE As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vSalarioMin As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vDias = mCONCEPTOS.Item("DNOM").Total
            Dim vpremio_limite = wPREMIO_BASE * vDias
            Dim vDivasAsis As Double
            With mTRABAJADOR
                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Employee keys listed in Trab_p_asis, matched as ",key,", exit early and
                        ' leave concept 41 exactly as it was.
                        If InStr(gPARAMS02.Trab_p_asis, "," + mTRABAJADOR.Clave.Trim + ",") Then
                            Exit Function
                        End If
                        ' With PagoVigencia = "NO", DAUS is subtracted; otherwise attendance is
                        ' DVIG + SEPD + DPEND.
                        If gPARAMS02.PagoVigencia = "NO" Then '29.06.2024
                            vDivasAsis = 0
                            vDivasAsis = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            vDivasAsis = 0
                            vDivasAsis = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If
                        ' Only worker types CAR, CES and CJM get a computed amount, always on the
                        ' minimum wage, for example 200 × 0.1 × 15 = 300.
                        If InStr(",CAR,CES,CJM,", "," + mTRABAJADOR.TipoTrabajador.Trim + ",") Then
                            .Total = gPARAMS02.SalarioMinimoDf * 0.1 * vDivasAsis
                        End If
                        ' Any other worker type still has its existing Total capped here.
                        If .Total >= vpremio_limite Then
                            .Total = vpremio_limite
                        End If
                    End If
                    ' Concept 41 is entirely taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund (concept 42). It computes a contribution from the daily salary and fund days,
    ''' caps it by a period limit, and caps the exempt part by what remains of the monthly exempt
    ''' limit. EX42 and PSGR are then updated, with special handling for settlement mode "F",
    ''' payroll type 6 and company "001".
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim vVAC As Double = 0
        Dim vDiasTrab As Double = 0
        Dim vDiasAus As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim vAportacionFAEMP As Double
                            vAportacionFAEMP = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim vSalarioMin As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Vacation days count toward the limit and the fund days, except in
                            ' mode "F", where they are dropped.
                            vVAC = mCONCEPTOS.Item("DVAC").Total
                            If MOD_CALCULO = "F" Then
                                vVAC = 0
                            End If
                            Dim VLimiteGlogbal As Double
                            ' 30 × 10 × 0.13 = 39 times the daily base for a month. The next line
                            ' prorates it per day: with a base of 100 this is 3900 / 30 = 130 per
                            ' day, so 15 days give 1950.
                            VLimiteGlogbal = vAportacionFAEMP * 30 * 10 * 0.13
                            VLimiteGlogbal = VLimiteGlogbal / 30 * (mCONCEPTOS.Item("DNOM").Total + vVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

                            Dim VLimite As Double
                            ' The monthly exempt ceiling, minus what EX42 has already exempted
                            ' this month and floored at 0. For example, 3900 − 3000 already exempt
                            ' leaves 900.
                            VLimite = vSalarioMin * 30 * 10 * 0.13
                            VLimite = VLimite - .Item("EX42").AcumuladoMensual
                            VLimite = IIf(VLimite <= 0, 0, VLimite)

                            Dim vDIAS = mPERIODO.Dias

                            Dim vTotFaeExe As Double
                            ' A captured amount is treated as fully exempt and skips both limits.
                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    vTotFaeExe = mCONCEPTOS.Item("42").Total
                                Else
                                    vTotFaeExe = 0
                                    mCONCEPTOS.Item("42").Total = vTotFaeExe
                                End If
                                ' In settlement mode, an item not flagged IsFiniquito is cleared
                                ' and uncaptured, so the fund is paid as 0.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    vTotFaeExe = 0
                                    mCONCEPTOS.Item("42").Cap1 = vTotFaeExe
                                    mCONCEPTOS.Item("42").Cap2 = vTotFaeExe
                                    mCONCEPTOS.Item("42").Cap3 = vTotFaeExe
                                    mCONCEPTOS.Item("42").Total = vTotFaeExe
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                mCONCEPTOS.Item("42").Exento = vTotFaeExe
                            Else

                                ' Departments and positions in the comma-delimited exclusion lists
                                ' exit before anything is written, so 42, EX42 and PSGR keep their
                                ' earlier values.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                    Exit Function
                                End If
                                Dim vDiasFae = mCONCEPTOS.Item("DVIG").Total + vVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                vDiasTrab = vVAC + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                vDiasAus = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                                ' Fund days = DVIG + (vacation + DIASC + DPEND + SEPD) − (DAUS −
                                ' DIASO). Unexcused absences reduce the days, and a negative
                                ' result is floored at 0.
                                vDiasFae = mCONCEPTOS.Item("DVIG").Total + vDiasTrab - vDiasAus
                                If vDiasFae <= 0 Then
                                    vDiasFae = 0
                                End If
                                Dim vFondoTope As Double
                                ' A worker type starting with "S" uses FondoAhorroSp; every other
                                ' type uses FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    vFondoTope = gPARAMS02.FondoAhorroSp
                                Else
                                    vFondoTope = gPARAMS02.FondoAhorroCp
                                End If
                                ' For example, a salary of 500, 15 days and a factor of 0.13 give
                                ' 975.
                                vTotFaeExe = mTRABAJADOR.SueldoDiario * vDiasFae * vFondoTope

                                ' Cap1 holds the computed fund days rather than an amount, so the
                                ' item records the basis of the calculation.
                                mCONCEPTOS.Item("42").Cap1 = vDiasFae
                                mCONCEPTOS.Item("42").Total = vTotFaeExe

                                'Aqui termina aportacion del trabajador
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    vTotFaeExe = 0
                                    mCONCEPTOS.Item("42").Cap1 = vTotFaeExe
                                    mCONCEPTOS.Item("42").Cap2 = vTotFaeExe
                                    mCONCEPTOS.Item("42").Cap3 = vTotFaeExe
                                    mCONCEPTOS.Item("42").Total = vTotFaeExe
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                ' The period limit applies first, then the exempt split. With 975
                                ' against limits of 1950 and 900, Total is 975, Exento 900 and the
                                ' taxable part 75.
                                If vTotFaeExe > VLimiteGlogbal Then
                                    vTotFaeExe = VLimiteGlogbal
                                End If
                                If vTotFaeExe > VLimite Then
                                    mCONCEPTOS.Item("42").Exento = VLimite
                                Else
                                    mCONCEPTOS.Item("42").Exento = vTotFaeExe
                                End If
                            End If

                            ' This overwrites the uncapped Total set earlier with the capped
                            ' value, so Total never exceeds the period limit on the computed path.
                            mCONCEPTOS.Item("42").Total = vTotFaeExe
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            ' Only the taxable difference is added to PSGR, so calling this twice
                            ' in one calculation would add it twice.
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)

                            ' Payroll type 6 zeroes concept 42 and EX42 after PSGR has
                            ' been increased, so the taxable part is taken back out of PSGR first.
                            If mPERIODO.TipoNomina = 6 Then
                                mCONCEPTOS.Item("PSGR").Total -= (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            End If
                            ' For company "001", the extra-data table is searched by employee key.
                            ' Single quotes are doubled so the key cannot break the Select filter.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                'Mod TIKET: 2021121510002399
                                Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                                Dim vLimitROP As Boolean = False
                                ' A missing row or a DBNull COMP_EJECUTIVA value leaves the flag
                                ' False.
                                If dr.Length > 0 Then vLimitROP = IIf(Not IsDBNull(dr(0)("COMP_EJECUTIVA")), dr(0)("COMP_EJECUTIVA"), False)
                                ' Flagged employees with a positive concept 13 have the savings
                                ' fund amount subtracted from 13, and 13 becomes fully taxable.
                                If vLimitROP AndAlso mCONCEPTOS.Item("13").Total > 0 Then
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
            ' Unlike the other methods, the error is passed on to the caller after it is shown.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Employee savings fund refund (concept 44). It takes the captured amount or, if not captured,
    ''' the balance of fund account 54. It is recorded with Exento and Gravado both 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2 or Cap3 is used, and all zero gives 0.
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
                    ' If balance 54 does not exist, Total keeps its previous value.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Both parts are zeroed rather than split, so the refund adds nothing to any
                ' taxable accumulator.
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company savings fund refund (concept 44A). It mirrors p_44 but draws on balance 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2 or Cap3 is used, otherwise 0.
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
                    ' A missing 54A balance leaves Total unchanged.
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
    ''' Settles the savings fund by rolling 44, 44A and 28 into concept 44Z. The three source items
    ''' are then zeroed so the amount is not paid twice.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, the first nonzero of Cap1, Cap2 or Cap3 is used. If all three are
                ' zero, Total keeps its previous value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' This needs 44 and 44A already computed. For example, 1000 + 1000 + 50 gives
                    ' 2050. A second uncaptured call would yield 0, because the sources are
                    ' cleared below.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The sources are cleared whether or not 44Z was captured.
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
    ''' Grocery vouchers (concept 45). It computes vouchers from the daily salary and days worked,
    ''' capped per period. The exempt part is capped by the monthly exempt limit left after EX49.
    ''' The exempt amount is copied into 49 and EX49, and the taxable part is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR

                    With mCONCEPTOS
                        With mANUALES
                            Dim vDiasTrabajados As Double
                            ' Days worked = DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO), so only
                            ' absences not covered by DIASO reduce them.
                            vDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            vDiasTrabajados -= (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)
                            ' An employee hired inside the period is counted in calendar days from
                            ' hire date to period end, inclusive. For example, hiring on the 10th
                            ' with a period ending on the 15th gives 6 days.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                vDiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            Dim vDiasTrabAcum As Double
                            vDiasTrabAcum = 0
                            vDiasTrabAcum = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                            vDiasTrabAcum -= (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)
                            Dim vDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim vSalarioMin As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim vSalarioMinADyE As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The 30.4 multiplier caps the computed vouchers at about a month of
                            ' the daily base. A base of 100 gives 3040.
                            Dim vValeLimite = vSalarioMin * 30.4
                            Dim vValeLimiteAcum = vSalarioMinADyE * 30

                            ' The remaining monthly exempt room is 30 daily bases minus the EX49
                            ' already accumulated this month, floored at 0. For example, 3000 −
                            ' 2500 leaves 500.
                            vValeLimiteAcum -= .Item("EX49").AcumuladoMensual
                            vValeLimiteAcum = IIf(vValeLimiteAcum <= 0, 0, vValeLimiteAcum)

                            Dim vTotval As Double
                            Dim vTotvalExento As Double

                            vTotval = 0
                            vTotvalExento = 0

                            If mCONCEPTOS.Item("45").Capturado Then
                                ' A captured Cap1 is not capped by the per-period limit; only its
                                ' exempt part is capped.
                                vTotval = mCONCEPTOS.Item("45").Cap1
                                If (vTotval > vValeLimiteAcum) Then
                                    vTotvalExento = vValeLimiteAcum
                                Else
                                    vTotvalExento = vTotval
                                End If
                            Else
                                Dim vUnidadesValeDespensa As Double
                                ' CategoriaFactor "C" selects ValesDespensaCp; any other category
                                ' uses ValesDespensaSp.
                                vUnidadesValeDespensa = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                                ' For example, a salary of 400, 15 days and a factor of 0.1 give
                                ' 600, which is below the 3040 cap.
                                vTotval = mTRABAJADOR.SueldoDiario * vDiasTrabajados * vUnidadesValeDespensa
                                If vTotval > vValeLimite Then
                                    vTotval = vValeLimite
                                End If
                                ' With 600 in vouchers and 500 of room, 500 is exempt and 100 is
                                ' taxable.
                                If (vTotval > vValeLimiteAcum) Then
                                    vTotvalExento = vValeLimiteAcum
                                Else
                                    vTotvalExento = vTotval
                                End If

                            End If

                            ' A zero or negative amount writes nothing, so 45, 49, EX49 and PSGR
                            ' keep their earlier values.
                            If vTotval > 0 Then
                                mCONCEPTOS.Item("45").Total = vTotval
                                mCONCEPTOS.Item("45").Exento = vTotvalExento
                                mCONCEPTOS.Item("49").Total = vTotvalExento
                                mCONCEPTOS.Item("EX49").Total = vTotvalExento
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                            End If
                        End With
                    End With

                End With
            End With
        Catch ex As Exception
            ' The message includes the employee key, to identify which record failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incapacity subsidy (concept 46): Total comes from Cap1 when captured, otherwise it is kept.
    ''' The whole amount is taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("46").Capturado = True Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                ' Gravado always equals Total here.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Perception adjustment 890Z: only Total is set, from Cap1, and only when captured. Exento and
    ''' Gravado are left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Deduction adjustment 590Z: Total is taken from Cap1 when captured, and nothing else changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Net salary adjustment (concept 50): a captured Cap1 becomes Total, and the whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("50").Capturado = True Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                ' An uncaptured item keeps its Total but is still marked fully taxable.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Grocery voucher deduction (concept 53), which offsets perception 45. The result depends on
    ''' concept 45 already being computed by p_45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    ' A captured amount overwrites both 53 and 45's Total. The 45 Exento, 49, EX49
                    ' and PSGR figures from p_45 are not changed.
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' When not captured, the deduction equals the voucher perception.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

End Class
