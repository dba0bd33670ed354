' Computes payroll earning concepts 41A through 44Z for one worker in one period: attendance and
' productivity bonuses, the savings fund and its interest, fuel vouchers, and savings fund refunds
' and settlements. Each method works on CLS_CONCEPTO entries in the shared concept collection,
' keyed by code. When Capturado is set, a method prefers the captured values Cap1/Cap2/Cap3;
' otherwise it derives the amount from worker fields, period flags, global parameters, balances or
' other concepts. Most bonus methods add their total into the PGR1 accumulator, and p_42 adds its
' taxable part into PSGR. p_44Z reads 44, 44A and 28 and then clears them, so it must run after
' them. Every method catches its own exceptions and shows them in a message box without
' rethrowing, so later methods still run on whatever was already written.
Imports System.Data.OleDb
Imports MinetraTotal
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO


#Region "ASISTENCIAS"

    ''' <summary>
    ''' Gives concept 41A its captured amount, preferring Cap2 when it is non-zero and falling back
    ''' to Cap1. If the concept is not captured, Total keeps its incoming value, and the company
    ''' bonus below is added on top of it. The inner With mTRABAJADOR shadows mCONCEPTOS, so members
    ''' such as .ClaveCompania resolve against the worker.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("41A").Capturado Then
                        If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                        Else
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                        End If
                    End If
                    ' The fixed bonuses depend on characters 5 to 7 of the trimmed position key.
                    ' For example, Cap1 = 200, Cap2 = 0, company "012", a month-end period and
                    ' position "1234610" give Mid = "610", so Total = 200 + 150 = 350. The three
                    ' groups of codes do not overlap, so at most one bonus applies.
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or Mid(.ClavePuesto.Trim, 5, 3) = "615" Or Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or Mid(.ClavePuesto.Trim, 5, 3) = "613" Or
                            Mid(.ClavePuesto.Trim, 5, 3) = "616" Or Mid(.ClavePuesto.Trim, 5, 3) = "601" Or
                            Mid(.ClavePuesto.Trim, 5, 3) = "607" Or Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If

                    End If

                    ' 53E is overwritten with a copy of the final 41A total, while PGR1 is only
                    ' added to. Running this method twice in one calculation would therefore count
                    ' 41A twice in PGR1.
                    mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total
                    ' The whole amount is taxable: Exento is forced to 0, so Gravado always equals
                    ' Total.
                    mCONCEPTOS.Item("41A").Exento = 0
                    mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 41B takes Cap1 as is. Otherwise, only company "005" with branch "005" copies the
    ''' captured Cap1 of concept 40B. In any other case Total keeps its incoming value before it is
    ''' added to PGR1.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    ElseIf .ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim = "005" Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total
                    mCONCEPTOS.Item("41B").Exento = 0
                    mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 41C is counted in days: Total = Cap1 × SueldoDiario, for example 2 × 400 = 800.
    ''' The same amount is mirrored into concept 40B as fully taxable.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR


                    If mCONCEPTOS.Item("41C").Capturado Then
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    ' The automatic case needs all of the following: company "002",
                    ' CategoriaFactor "S", worker type SNA or SPA, and department 304 or 1022. It
                    ' then grants one daily wage.
                    ElseIf .ClaveCompania.Trim() = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim() = "SNA" Or .TipoTrabajador.Trim() = "SPA") And (.ClaveDepartamento.Trim() = "304" Or .ClaveDepartamento.Trim() = "1022") Then
                        mCONCEPTOS.Item("41C").Total = .SueldoDiario
                        ' The day is lost unless DAUS equals DIASO and DIASR is zero. For example,
                        ' DAUS = 1, DIASO = 1 and DIASR = 0 keep the wage, while DAUS = 2, DIASO =
                        ' 1 zero it. 40B is still overwritten with the resulting 0.
                        If Not (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total = 0) Or Not mCONCEPTOS.Item("DIASR").Total = 0 Then
                            mCONCEPTOS.Item("41C").Total = 0
                        End If
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    End If

                    ' Outside both branches, 41C keeps its incoming Total, which is still added to
                    ' PGR1 and treated as fully taxable.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "PRODUCTIVIDAD"

    ''' <summary>
    ''' A captured 41D uses Cap1. Otherwise the incoming Total passes through unchanged into PGR1,
    ''' fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Same pattern as 41D: the captured Cap1 or the incoming Total is added to PGR1 and taxed in
    ''' full.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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

#Region "FONDO AHORRO"
    ''' <summary>
    ''' Computes the savings fund contribution (concept 42) and its exempt part (EX42), then adjusts
    ''' PSGR and, for company "001", concept 13. MOD_CALCULO = "F" drops vacation days and, unless
    ''' the concept is flagged IsFiniquito, zeroes the fund.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim DiasBase As Double
        Dim VrTRA, SumCant, TopeAcum, FondoPo, TopeAcum2 As Double
        Dim PyD, tDias As Double
        Dim DiasVAC, DiasPV, DiasF As Double
        Dim VrDiaria As Double
        Dim tBLANCOS As DataRow()
        Dim tEJECUTIVA As Boolean
        DiasVAC = 0
        DiasPV = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            ' Both bases pick the UMA daily value or the minimum wage, but they
                            ' use different flags: AplicaUma = "SI" for the day-based cap and
                            ' Exento_UMA for the exempt cap. The two caps can therefore rest on
                            ' different bases.
                            TopeAcum2 = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            VrDiaria = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            'INICIALIZA VARIABLES
                            'DIAS DE VACACIONES DEL PERIODO

                            DiasVAC = mCONCEPTOS.Item("DVAC").Total

                            If MOD_CALCULO = "F" Then
                                DiasVAC = 0
                            End If
                            'TRAE EL DAM

                            DiasBase = (TopeAcum2 * 30 * 10 * 0.13)
                            ' DiasBase is 13% of ten monthly bases, prorated over the paid days.
                            ' For example, a base of 100 gives 100 × 30 × 10 × 0.13 = 3900, then
                            ' 3900 / 30 = 130 per day, and 15 days give 1950.
                            DiasBase = (DiasBase / 30) * (mCONCEPTOS.Item("DNOM").Total + DiasVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

                            ' The monthly exempt cap uses the same 39× formula on VrDiaria, minus
                            ' what EX42 has already accumulated this month, floored at 0. For
                            ' example, 3900 − 3000 = 900, and 3900 − 4500 gives 0.
                            TopeAcum = VrDiaria * 30 * 10 * 0.13

                            TopeAcum -= .Item("EX42").AcumuladoMensual
                            TopeAcum = IIf(TopeAcum <= 0, 0, TopeAcum)
                            tDias = mPERIODO.Dias
                            ' The captured path takes Cap1 as both Total and Exento, with no day
                            ' cap or monthly cap applied.
                            If mCONCEPTOS.Item("42").Capturado Then

                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1 'TRAE EL FONDO DE AHORRO DEL PERIODO
                                    FondoPo = mCONCEPTOS.Item("42").Total ''TRAE EL FONDO DE AHORRO DEL PERIODO
                                Else
                                    FondoPo = 0
                                    mCONCEPTOS.Item("42").Total = FondoPo
                                End If

                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    FondoPo = 0
                                    mCONCEPTOS.Item("42").Cap1 = FondoPo
                                    mCONCEPTOS.Item("42").Cap2 = FondoPo
                                    mCONCEPTOS.Item("42").Cap3 = FondoPo
                                    mCONCEPTOS.Item("42").Total = FondoPo
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                mCONCEPTOS.Item("42").Exento = FondoPo

                            Else
                                ' The lists are matched with commas on both sides, so they must be
                                ' comma-delimited with leading and trailing commas. For example,
                                ' ",304,1022," matches department 304 but not 30. A match leaves
                                ' the function early, which skips every later step: Total, EX42,
                                ' PSGR and the concept 13 adjustment all keep their incoming
                                ' values.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") Then
                                    Exit Function
                                End If

                                'DIAS DE FONDO DE AHORRO 

                                VrTRA = mCONCEPTOS.Item("DVIG").Total + DiasVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                                PyD = DiasVAC + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                                DiasF = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                                ' Paid fund days are DVIG plus vacation, DIASC, DPEND and SEPD
                                ' days, minus absences not offset by DIASO, floored at 0. For
                                ' example, 15 + 0 + 0 + 0 + 0 − (2 − 0) = 13 days.
                                VrTRA = mCONCEPTOS.Item("DVIG").Total + PyD - DiasF
                                If VrTRA <= 0 Then
                                    VrTRA = 0
                                End If

                                ' Only the first letter of the worker type chooses the rate: "S"
                                ' uses FondoAhorroSp, and anything else uses FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    SumCant = gPARAMS02.FondoAhorroSp
                                Else
                                    SumCant = gPARAMS02.FondoAhorroCp
                                End If

                                'FONDO A PAGAR
                                FondoPo = mTRABAJADOR.SueldoDiario * VrTRA * SumCant
                                ' Cap1 stores the computed day count rather than an amount. For
                                ' example, a daily wage of 500, 13 days and an assumed rate of
                                ' 0.13 give FondoPo = 845.
                                mCONCEPTOS.Item("42").Cap1 = VrTRA
                                mCONCEPTOS.Item("42").Total = FondoPo


                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    FondoPo = 0
                                    mCONCEPTOS.Item("42").Cap1 = FondoPo
                                    mCONCEPTOS.Item("42").Cap2 = FondoPo
                                    mCONCEPTOS.Item("42").Cap3 = FondoPo
                                    mCONCEPTOS.Item("42").Total = FondoPo
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The day-based cap is applied after the finiquito reset, so a
                                ' zeroed fund stays 0. Only FondoPo is capped here; Total receives
                                ' the capped value further down.
                                If FondoPo > DiasBase Then

                                    FondoPo = DiasBase

                                End If

                                ' Exento is the smaller of the fund and the remaining monthly
                                ' allowance. For example, a fund of 845 with 900 remaining is
                                ' fully exempt, while with 500 remaining only 500 is exempt.
                                If FondoPo > TopeAcum Then
                                    mCONCEPTOS.Item("42").Exento = TopeAcum
                                Else
                                    mCONCEPTOS.Item("42").Exento = FondoPo
                                End If



                            End If

                            ' Both paths meet here: Total gets the capped or captured FondoPo, and
                            ' EX42 mirrors the exempt amount.
                            mCONCEPTOS.Item("42").Total = FondoPo

                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento

                            ' The taxable part is added to PSGR, and the payroll-type-6 reset takes
                            ' it back out with the fund it clears.
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                            If mPERIODO.TipoNomina = 6 Then
                                mCONCEPTOS.Item("PSGR").Total -= (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                ' Single quotes in the worker key are doubled so the
                                ' DataTable.Select filter string stays well formed. Only the first
                                ' matching row is read.
                                tBLANCOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                tEJECUTIVA = False
                                If tBLANCOS.Length > 0 Then
                                    ' A DBNull COMP_EJECUTIVA counts as False.
                                    tEJECUTIVA = IIf(IsDBNull(tBLANCOS(0).Item("COMP_EJECUTIVA")) = False, tBLANCOS(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                ' For executive-compensation workers in company "001", the fund is
                                ' taken out of concept 13 when 13 is positive, and 13 is then
                                ' treated as fully taxable. This step runs after the
                                ' payroll-type-6 reset, so in that case 0 is subtracted.
                                If tEJECUTIVA = True Then
                                    If mCONCEPTOS.Item("13").Total > 0 Then
                                        mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                                        mCONCEPTOS.Item("13").Exento = 0
                                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                                    End If
                                End If

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings fund takes the first non-zero captured value in the order Cap1,
    ''' Cap2, Cap3, or 0 if all are zero. When it is not captured, Total is left untouched. Exento
    ''' and Gravado are always zeroed.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim tCONC As CLS_CONCEPTO
                tCONC = mCONCEPTOS.Item("42A")
                With tCONC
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept 43 the same way as the productivity bonuses: the captured Cap1 or the
    ''' incoming Total is added to PGR1, fully taxable. p_43_LiquidacionFondoAhorroTrabajador also
    ''' writes concept 43, so whichever of the two runs later sets its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' The worker-side fund refund takes the first non-zero captured value. Otherwise it takes the
    ''' balance of 54 when that balance exists; if it does not exist, the incoming Total is kept.
    ''' The whole amount is exempt and copied into EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim tCONC As CLS_CONCEPTO
                tCONC = mCONCEPTOS.Item("44")
                With tCONC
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

                    mCONCEPTOS.Item("EX44").Total = .Total

                    .Exento = .Total
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Company-side counterpart of p_44: it follows the same capture order, but falls back to the
    ''' balance of 54A. The result is copied into EX44A as fully exempt.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim tCONC As CLS_CONCEPTO
                tCONC = mCONCEPTOS.Item("44A")
                With tCONC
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

                    mCONCEPTOS.Item("EX44A").Total = .Total

                    .Exento = .Total
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Settlement of the worker fund into concept 43. A capture takes the first non-zero Cap value.
    ''' Otherwise the amount is the annual accumulation of 54 minus half the total of 71; for
    ''' example, 10000 − 3000 / 2 = 8500. Exento and Gravado are not set here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim tCONC As CLS_CONCEPTO
                tCONC = mCONCEPTOS.Item("43")
                With tCONC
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Settlement of the company fund into 43A. It uses the same capture order and formula as
    ''' p_43_LiquidacionFondoAhorroTrabajador, but reads the annual accumulation of 54A.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim tCONC As CLS_CONCEPTO
                tCONC = mCONCEPTOS.Item("43A")
                With tCONC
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
                        ' Same formula as for concept 43, based on the company-side concept 54A.
                        .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Combines the fund refunds and concept 28 into 44Z. When 44Z is captured but all three Cap
    ''' values are zero, none of the branches assigns Total, so its incoming value remains.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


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
                    ' The sum is only correct if 44, 44A and 28 were already computed in this run.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The sources are cleared so the amounts appear only once, under 44Z. EX44 and
                ' EX44A are not cleared here. Any method that reads 44, 44A or 28 afterwards sees
                ' 0.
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

#End Region
End Class
