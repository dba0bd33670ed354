' Computes a run of pay concepts for one worker and period, each method reading and rewriting
' entries of the shared concept collection by code string. Each method sets a concept's Total,
' Exento and Gravado, and some also add into running accumulators such as PGR1, PSGR, EX42, EX44
' and EX49, so calling one twice in a pass adds twice. A captured value (Capturado with Cap1, Cap2
' or Cap3) generally replaces the calculated amount. Some methods read totals written by others,
' so 45A must follow 45 and 44Z must follow 44, 44A and 28. Errors are shown in a message box and
' swallowed, and no method returns a value; every result travels through the passed collections.
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO
    

    ''' <summary>
    ''' Copies the captured Cap1 into Total only when the concept is captured; otherwise the Total
    ''' already in the collection is kept. That Total is added to PGR1 either way, and the whole
    ''' amount is taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                ' PGR1 is accumulated with +=, so it relies on being reset before the pass and on
                ' this method running once per pass.
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 41D: captured Cap1 replaces Total, the Total is added into PGR1, and nothing is
    ''' exempt.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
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
    ''' <summary>
    ''' Computes concept 42 and its exempt part, EX42, and adds the taxable remainder to PSGR. It
    ''' may also fill concept 13 for workers flagged in the extra-data table. MOD_CALCULO "F"
    ''' changes both the day count and whether the concept is paid at all.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           , ByVal MOD_CALCULO As String)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' AplicaUma is compared with the string "SI", while Exento_UMA is used
                        ' directly as a condition. So the daily base and the exemption base can
                        ' come from different parameters.
                        Dim nSalarioDiario As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim nTopeExento As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim nBaseIsn As Double
                        Dim nImporte As Double
                        Dim nDiasVacaciones As Double = mCONCEPTOS.Item("DVAC").Total
                        ' In mode "F" the DVAC days are left out of both the cap base below and
                        ' the calculated day count.
                        If MOD_CALCULO = "F" Then nDiasVacaciones = 0

                        ' Cap per period: daily base times 30 times 10 times 0.13, spread over 30
                        ' days and multiplied by the counted days. For example, a base of 100
                        ' gives 3900 a month, 130 a day, and 1950 for 15 days.
                        nBaseIsn = nSalarioDiario * 30 * 10 * 0.13
                        nBaseIsn = (nBaseIsn / 30) * (mCONCEPTOS.Item("DVIG").Total + nDiasVacaciones + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

                        ' The monthly exemption ceiling uses the same 30 × 10 × 0.13 factor as the
                        ' cap. The EX42 amount already accumulated this month is subtracted, and
                        ' the result is floored at 0. For example, 3900 - 1000 = 2900, while 3900
                        ' - 4500 becomes 0.
                        Dim nTopeIsnExento As Double = nTopeExento * 30 * 10 * 0.13
                        nTopeIsnExento -= mANUALES.Item("EX42").AcumuladoMensual
                        nTopeIsnExento = IIf(nTopeIsnExento <= 0, 0, nTopeIsnExento)
                        ' nDiasPagados is read from the period but takes no part in the
                        ' calculation below.
                        Dim nDiasPagados As Double = mPERIODO.Dias

                        ' A captured amount is taken as is. Its full value becomes exempt, with no
                        ' cap by nBaseIsn or by nTopeIsnExento.
                        If mCONCEPTOS.Item("42").Capturado = True Then

                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                nImporte = mCONCEPTOS.Item("42").Total
                            Else
                                nImporte = 0
                                mCONCEPTOS.Item("42").Total = nImporte
                            End If

                            ' In mode "F" a concept not marked IsFiniquito is zeroed, including
                            ' its captured fields, and its capture flag is cleared.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                nImporte = 0
                                mCONCEPTOS.Item("42").Cap1 = nImporte
                                mCONCEPTOS.Item("42").Cap2 = nImporte
                                mCONCEPTOS.Item("42").Cap3 = nImporte
                                mCONCEPTOS.Item("42").Total = nImporte
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            mCONCEPTOS.Item("42").Exento = nImporte
                        Else

                            ' NoPagaFondoDepto is matched as a comma-delimited list, with the key
                            ' wrapped in commas so that "1" does not match "10". An entry matches
                            ' only if the list itself has a comma before and after it.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                ' The jump leaves the method at its end. Concept 42, EX42, PSGR
                                ' and concept 13 keep whatever values they had on entry, and the
                                ' TipoNomina 6 reset is skipped too.
                                GoTo Total_LiquidoF
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                GoTo Total_LiquidoF
                            End If

                            Dim nDias As Double = mCONCEPTOS.Item("DVIG").Total + nDiasVacaciones + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total


                            Dim nDiasVac As Double = nDiasVacaciones + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            Dim nDiasAus As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            ' Counted days are DVIG, plus vacation, DIASC, DPEND and SEPD days,
                            ' minus absences net of DIASO. For example, DVIG 15 with DAUS 2 and
                            ' DIASO 1 gives 15 - (2 - 1) = 14. A negative result is floored at 0.
                            nDias = mCONCEPTOS.Item("DVIG").Total + nDiasVac - nDiasAus

                            If nDias <= 0 Then
                                nDias = 0
                            End If


                            Dim nPercent As Double

                            ' Only the first letter of TipoTrabajador matters. "S" picks
                            ' FondoAhorroSp, and every other value, including an empty one, picks
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                nPercent = gPARAMS02.FondoAhorroSp
                            Else
                                nPercent = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: SueldoDiario 500, 14 days and a rate of 0.13 give 500 × 14
                            ' × 0.13 = 910.
                            nImporte = mTRABAJADOR.SueldoDiario * nDias * nPercent

                            mCONCEPTOS.Item("42").Cap1 = nDias
                            ' This Total is provisional: the statement after the If blocks writes
                            ' back nImporte once it has been capped by nBaseIsn.
                            mCONCEPTOS.Item("42").Total = nImporte

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                nImporte = 0
                                mCONCEPTOS.Item("42").Cap1 = nImporte
                                mCONCEPTOS.Item("42").Cap2 = nImporte
                                mCONCEPTOS.Item("42").Cap3 = nImporte
                                mCONCEPTOS.Item("42").Total = nImporte
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The amount is capped by nBaseIsn, then the exempt part is capped by
                            ' the remaining monthly ceiling. For example, 910 against a cap of
                            ' 1950 stays 910, and against a ceiling of 500 gives Exento 500 with
                            ' 410 taxable.
                            If nImporte > nBaseIsn Then
                                nImporte = nBaseIsn
                            End If
                            If nImporte > nTopeIsnExento Then
                                mCONCEPTOS.Item("42").Exento = nTopeIsnExento
                            Else
                                mCONCEPTOS.Item("42").Exento = nImporte
                            End If


                        End If
                        ' Both paths end here, so the final Total is the captured amount, or the
                        ' calculated amount capped by nBaseIsn, or 0 in mode "F".
                        mCONCEPTOS.Item("42").Total = nImporte
                        mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento

                        ' Only the non-exempt part goes into PSGR. It is added before the
                        ' TipoNomina 6 reset below, so that reset does not undo it.
                        mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total

                        Dim nComEjecutiva As Boolean = False
                        Dim SelectExtras() As DataRow
                        ' Quotes in the worker key are doubled so that the DataTable.Select filter
                        ' string stays well formed.
                        SelectExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        If SelectExtras.Length > 0 Then
                            ' Only the first matching row is used, and a DBNull COMP_EJECUTIVA
                            ' counts as False.
                            nComEjecutiva = IIf(IsDBNull(SelectExtras(0).Item("COMP_EJECUTIVA")) = False, SelectExtras(0).Item("COMP_EJECUTIVA"), False)
                        End If

                        ' Concept 13 is filled only when it is still zero. It tops up to the lower
                        ' of 01*0.13 and nBaseIsn, minus the contribution. For example, 01 = 5000
                        ' gives 650; with nBaseIsn 1950 and a contribution of 910, 650 - 910 is
                        ' below zero, so 13 = 0.
                        ' The result is fully taxable.
                        If nComEjecutiva = True And mCONCEPTOS.Item("13").Total = 0 Then
                            ' Here nImporte is the final concept 42 amount, after the cap, or 0 in
                            ' mode "F".
                            If mCONCEPTOS.Item("01").Total * 0.13 < nBaseIsn Then
                                mCONCEPTOS.Item("13").Total = (mCONCEPTOS.Item("01").Total * 0.13) - nImporte
                            Else
                                mCONCEPTOS.Item("13").Total = nBaseIsn - nImporte
                            End If
                            If mCONCEPTOS.Item("13").Total < 0 Then mCONCEPTOS.Item("13").Total = 0
                            mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total
                            mCONCEPTOS.Item("13").Exento = 0

                        End If

                        ' TipoNomina 6 zeroes 42 and EX42 only after PSGR and concept 13 have
                        ' already used the amount.
                        If mPERIODO.TipoNomina = 6 Then
                            mCONCEPTOS.Item("42").Total = 0
                            mCONCEPTOS.Item("EX42").Total = 0
                            mCONCEPTOS.Item("42").Exento = 0
                            mCONCEPTOS.Item("42").Gravado = 0
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
' Target of the department and position exclusions. Reaching it skips every assignment in the
' method.
Total_LiquidoF:
    End Function
    ''' <summary>
    ''' A captured amount comes from the first non-zero of Cap1, Cap2 and Cap3, or 0. An uncaptured
    ''' Total is left unchanged. Exento and Gravado are both forced to 0 in either case, so the
    ''' amount is neither taxable nor exempt here.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, the Total is added into PGR1, and the whole amount is taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever of the two runs
    ''' later sets its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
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
    ''' <summary>
    ''' A captured amount uses the Cap1, Cap2, Cap3 precedence and leaves Exento and Gravado
    ''' untouched. Otherwise, if balance 54 exists, its Saldo becomes a fully exempt Total. With no
    ''' balance, nothing changes.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                    .Exento = .Total
                    .Gravado = 0
                    ' EX44 is added to here and also by p_44A_DevolucionFondoAhorroEmpresa, so it
                    ' ends up holding both exempt amounts.
                    mCONCEPTOS.Item("EX44").Total += .Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors concept 44, but uses balance 54A and writes concept 44A. It adds into the same EX44
    ''' accumulator.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                    .Exento = .Total
                    .Gravado = 0
                    mCONCEPTOS.Item("EX44").Total += .Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount follows the Cap1, Cap2, Cap3 precedence. Otherwise the Total is the yearly
    ''' accumulation of 54 minus half of the current 71 Total.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Division binds before subtraction. For example, an accumulation of 12000 and
                    ' a 71 Total of 2000 give 12000 - 1000 = 11000.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same precedence and formula as p_43_LiquidacionFondoAhorroTrabajador, both reading concept
    ''' 54 and concept 71, but the result is written to concept 43A.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z, then zeroes the three sources, so it must run after
    ''' they are set. A second call in the same pass would find them at 0.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 )
        Try
            With mCONCEPTOS
                ' If the concept is captured but all three captures are 0, the 44Z Total keeps its
                ' prior value, and the sources are still zeroed below.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 3000, 44A = 3000 and 28 = 250 give a 44Z Total of 6250.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0


                ' Neither part is set as taxable or exempt on 44Z. Any exemption was recorded in
                ' EX44 when 44 and 44A were computed.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 45 and its exempt share, then mirrors the exempt amount into 49 and EX49
    ''' and adds the taxable part to PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mvTrab As CLS_TRABAJADORc

        Try

            With mCONCEPTOS
                Dim mvPeriod As CLS_PERIODO = mPERIODO
                mvTrab = mTRABAJADOR
                Dim nSalarioDiario As Double
                Dim nTopeExento, nIsnDiario, nDiasEfectivos As Double
                ' Days are DVIG, DVAC, SEPD and DPEND, minus absences net of DIASO. For example,
                ' 15 - (2 - 1) = 14.
                Dim nDias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                nDias -= .Item("DAUS").Total - .Item("DIASO").Total

                ' A worker hired inside the period counts calendar days from the hire date through
                ' the period end, inclusive. For example, a hire on day 10 of a period ending on
                ' day 15 gives 5 + 1 = 6 days.
                If mvTrab.FechaIngreso >= mvPeriod.FechaInicial And mvTrab.FechaIngreso <= mvPeriod.FechaFinal Then
                    nDias = DateDiff(DateInterval.Day, mvTrab.FechaIngreso, mvPeriod.FechaFinal) + 1
                End If

                nDiasEfectivos = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                nDiasEfectivos -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual

                ' The month length is taken from the month the period starts in, and only the "S"
                ' rate below uses it.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mvPeriod.FechaInicial), Month(mvPeriod.FechaInicial))
                nSalarioDiario = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim nTopeExt As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim nLimiteGravado, nLimiteExento As Double
                Dim nImporteTotal, nImporteExento As Double
                Dim nImporteDia As Double

                ' The taxable limit is the daily base times 15 plus DPEND days. For example, a
                ' base of 100 with no DPEND days gives 1500.
                nLimiteGravado = nSalarioDiario * (15 + .Item("DPEND").Total)
                ' The monthly exemption is 30 daily bases minus the EX49 amount already
                ' accumulated this month, floored at 0. For example, 3000 - 2500 = 500.
                nTopeExento = nTopeExt * 30
                nTopeExento -= mANUALES.Item("EX49").AcumuladoMensual
                nTopeExento = IIf(nTopeExento <= 0, 0, nTopeExento)
                nImporteTotal = 0
                If .Item("45").Capturado = True Then
                    ' A captured Cap1 skips the nLimiteGravado cap and is only split against the
                    ' exemption ceiling.
                    nImporteTotal = .Item("45").Cap1
                    If nImporteTotal > nTopeExento Then
                        nImporteExento = nTopeExento
                    Else
                        nImporteExento = nImporteTotal
                    End If
                Else

                    ' The "S" type spreads 40 percent of 30 daily bases over the actual month
                    ' length. Any other type gets 40 percent of one daily base. For example, a
                    ' base of 100 in a 31-day month gives 1200 / 31 ≈ 38.71 a day; over 15 days
                    ' that is 580.65, under 1500, with 500 exempt.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Dim nPercent As Double = gPARAMS02.ValesDespensaSp
                        nImporteDia = nSalarioDiario * 30 * 0.4 / mDiasMes
                    Else
                        Dim nPercent As Double
                        nPercent = gPARAMS02.ValesDespensaCp
                        nImporteDia = (nSalarioDiario * 30) * 0.4 / 30
                    End If

                    nImporteTotal = nImporteDia * nDias

                    If nImporteTotal > nLimiteGravado Then nImporteTotal = nLimiteGravado
                    If nImporteTotal > nTopeExento Then
                        nImporteExento = nTopeExento
                    Else
                        nImporteExento = nImporteTotal
                    End If
                End If

                ' When the amount is 0 or negative, 45, 49, EX49 and PSGR keep their previous
                ' values.
                If nImporteTotal > 0 Then
                    .Item("45").Total = nImporteTotal
                    .Item("45").Exento = nImporteExento

                    .Item("49").Total = nImporteExento
                    .Item("EX49").Total = nImporteExento

                    .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + mvTrab.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tops up the vouchers of concept 45 to a full daily-base amount for type "CEN", or prorates a
    ''' captured monthly amount by the days worked. Because it reads the 45 Total, it must run after
    ''' p_45_ValesDespensa.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim nSalarioDiario As Double
                Dim nTopeExento As Double
                Dim nIsnDiario As Double
                Dim nDiasEfectivos As Double

                With mTRABAJADOR
                    With mPERIODO
                        ' The Total is reset first, so a worker who is neither captured nor of
                        ' type "CEN" ends with 0.
                        mCONCEPTOS.Item("45A").Total = 0
                        mTRABAJADOR.LoadKardexBasico()
                        Dim mDiasMes As Double = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        ' Unlike the other day counts here, DAUS is subtracted and DIASO added in
                        ' separate steps. The result is the same, for example 15 - 2 + 1 = 14.
                        Dim nDias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        nDias -= mCONCEPTOS.Item("DAUS").Total
                        nDias += mCONCEPTOS.Item("DIASO").Total

                        nDiasEfectivos = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                        nDiasEfectivos -= mANUALES.Item("DAUS").AcumuladoMensual
                        nDiasEfectivos += mANUALES.Item("DIASO").AcumuladoMensual

                        Dim nTopeExt As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCONCEPTOS.Item("45A").Capturado = True Then
                            ' Cap1 is treated as a 30-day amount and prorated. For example, 900 /
                            ' 30 × 15 = 450.
                            mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1 / 30 * nDias
                        Else
                            If mTRABAJADOR.TipoTrabajador.Trim = "CEN" Then
                                ' Daily base times days, minus what concept 45 already paid. For
                                ' example, 100 × 15 - 580.65 = 919.35.
                                mCONCEPTOS.Item("45A").Total = (nTopeExt * 30 / 30 * nDias) - mCONCEPTOS.Item("45").Total
                            End If
                        End If

                        ' The whole complement is taxable.
                        mCONCEPTOS.Item("45A").Exento = 0
                        mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when Subsidio_Incap is non-zero, and reads captures without checking Capturado.
    ''' Cap1 is days at 40 percent of SueldoDiario, Cap2 is days at the full rate, and Cap3 is a
    ''' fixed amount. For example, 500 × 0.4 × 3 days = 600.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then


                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' Setting 1 makes the amount fully taxable and setting 2 makes it fully
                        ' exempt. Any other non-zero setting computes Total but leaves Exento and
                        ' Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If

                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. If all are 0,
    ''' the existing Total stays. That Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 precedence as concept 50, with no Capturado check. The resulting Total
    ''' is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' An unchanged prior Total is still added here, so PGR1 depends on 56B having been
                ' cleared or set earlier in the pass.
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

End Class
