' Computes one worker's payroll concepts for one period: attendance and productivity bonuses, the
' savings fund and its interest, refunds and liquidations of that fund, and grocery vouchers. Each
' method writes Total, Exento and Gravado on entries of the concept collection, keyed by code. A
' captured entry (Capturado with Cap1 to Cap3) normally wins; otherwise the amount comes from
' worker data, other concepts, annual accumulations, balances and gPARAMS02. Several methods add
' into the shared running sums PGR1 and EXEN, so each should run once per calculation. Order
' matters: p_44Z_LIQFAEMPTRAB_ reads and then clears 44, 44A and 28, and p_42_FondoAhorro lowers
' an already computed 13.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CORE
Imports LORVAVEX.ESPIRIT.MOD_INIT
Imports LORVAVEX.ESPIRIT.MOD_SALDOS

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' A captured entry pays Cap1 days at the daily salary; for example, Cap1 2 at 500 gives 1000.
    ''' Otherwise only workers who pass the company, category, type and department filter get one
    ''' daily salary. In both branches 40B copies 41C as fully taxable. A worker matching neither
    ''' branch keeps whatever 41C Total the collection already holds, and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        'PREMIO DOCENTE
                        'ROS535. Aunque el empleado labore medio dia o un dia completo recibe el premio de asistencia docente

                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        'ROS1161
                        If Not ((.Item("DAUS").Total - .Item("DIASO").Total) = 0) Or (.Item("DIASR").Total <> 0) Then
                            ' The premium survives only when DAUS equals DIASO and DIASR is zero.
                            ' For example, DAUS 5 and DIASO 5 keeps it, but DAUS 5 and DIASO 4
                            ' clears it.
                            .Item("41C").Total = 0 'faltas injustificadas
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' PGR1 is a running sum also fed by 41D, 41E, 43 and 45. Each call adds again,
                    ' so calling this twice in one calculation counts 41C twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                    ' With Exento forced to zero, Gravado always equals Total, so the whole
                    ' premium is taxable.
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                    'ROS535 ** FIN
                End With
            End With

        Catch ex As Exception
            ' Any exception is shown to the user and swallowed. Entries written before the failure
            ' keep their new values, and the function returns Nothing either way.
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 replaces Total; otherwise the existing Total is kept. Either way the
    ''' amount is added to PGR1 and made fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like the 41D method: a captured Cap1 sets Total, then the amount goes into PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'ROS712 INI PREMIO PRODUCTIVIDAD VENTAS
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
        'ROS712 FIN PREMIO PRODUCTIVIDAD VENTAS
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" drops vacation days and zeroes the fund unless the concept is flagged
    ''' IsFiniquito. A captured amount is taken as is. A computed amount is daily salary times net
    ''' worked days times a percentage, capped by lvFA_MAX. Both paths end with the whole amount
    ''' exempt and added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim lvDIASTRABAJADOS As Double
        Dim lvDIASVACACIONES As Double
        Dim lvDIASCALCULO As Double
        Dim lvFA_MAX As Double
        Dim lvTOTAL As Double
        Dim lvPORCENTAJE As Double
        Dim lvFACTORFA As Double
        Dim lvDIAS As Double
        Dim lvDIASFALTAS As Double

        lvDIASCALCULO = 0
        lvDIASFALTAS = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The zone minimum wage is the base for the cap below.
                        lvFACTORFA = gPARAMS02.SalarioMinimoZona
                        lvDIASVACACIONES = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            lvDIASVACACIONES = 0
                        End If
                        ' Worked example: a factor of 100 gives 100*30*10*0.13 = 3900 a month.
                        ' Dividing by 30 gives 130 per day, and 15 counted days give a cap of
                        ' 1950.
                        lvFA_MAX = lvFACTORFA * 30 * 10 * 0.13
                        lvFA_MAX = (lvFA_MAX / 30) * (.Item("DNOM").Total + lvDIASVACACIONES + .Item("SEPD").Total + .Item("DPEND").Total)

                        lvDIAS = mPERIODO.Dias
                        ' In the captured path, Cap1 is used only when nonzero, and lvFA_MAX is
                        ' not applied to it.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                lvTOTAL = mCONCEPTOS.Item("42").Total
                            Else
                                lvTOTAL = 0
                                mCONCEPTOS.Item("42").Total = lvTOTAL
                            End If
                            ' In settlement mode, an entry not flagged IsFiniquito has all
                            ' captures cleared and Capturado reset, so the capture no longer
                            ' applies.
                            If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                lvTOTAL = 0
                                mCONCEPTOS.Item("42").Cap1 = lvTOTAL
                                mCONCEPTOS.Item("42").Cap2 = lvTOTAL
                                mCONCEPTOS.Item("42").Cap3 = lvTOTAL
                                mCONCEPTOS.Item("42").Total = lvTOTAL
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' In the captured path the whole amount is exempt, so Gravado becomes
                            ' zero.
                            .Item("42").Exento = lvTOTAL
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else
                            ' A key skips the fund only when it is a whole entry of the list; an
                            ' empty key never matches. Exiting here leaves
                            ' 42, EX42 and EXEN as they were.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            ' Uses the same whole-entry match against the position list. Spaces
                            ' are removed from the list and the key is trimmed. For example, "10,
                            ' 20" becomes ",10,20,", so key "20" matches but "2" does not.
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            lvDIASTRABAJADOS = .Item("DVIG").Total + lvDIASVACACIONES + .Item("SEPD").Total + .Item("DPEND").Total
                            lvDIASCALCULO = lvDIASVACACIONES + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            ' Absences are DAUS plus DINCAP, less DIASO.
                            lvDIASFALTAS = .Item("DAUS").Total + .Item("DINCAP").Total - .Item("DIASO").Total

                            'LGS950 INICIO
                            lvDIASTRABAJADOS = .Item("DVIG").Total + lvDIASCALCULO - lvDIASFALTAS
                            ' The floor at zero keeps large absences from producing a negative
                            ' fund. Example: DVIG 15 with no other counted days, DAUS 2 and DINCAP
                            ' 1 gives 15 - 3 = 12 days.
                            If lvDIASTRABAJADOS <= 0 Then
                                lvDIASTRABAJADOS = 0
                            End If
                            ' Only the first letter of the trimmed worker type chooses the rate.
                            ' An empty type gives "" and therefore takes FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                lvPORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                lvPORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: daily salary 400, 12 days and a rate of 0.1 give 480.
                            lvTOTAL = mTRABAJADOR.SueldoDiario * lvDIASTRABAJADOS * lvPORCENTAJE
                            ' Cap1 keeps the day count used, so the entry shows its basis.
                            mCONCEPTOS.Item("42").Cap1 = lvDIASTRABAJADOS
                            mCONCEPTOS.Item("42").Total = lvTOTAL

                            If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                lvTOTAL = 0
                                mCONCEPTOS.Item("42").Cap1 = lvTOTAL
                                mCONCEPTOS.Item("42").Cap2 = lvTOTAL
                                mCONCEPTOS.Item("42").Cap3 = lvTOTAL
                                mCONCEPTOS.Item("42").Total = lvTOTAL
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The cap is applied after Total was written; Total is overwritten
                            ' with the capped value just below. With the earlier numbers, 480
                            ' stays under 1950.
                            If lvTOTAL > lvFA_MAX Then lvTOTAL = lvFA_MAX
                        End If
                        ' Both paths now write the same way: Total, EX42 and Exento all equal
                        ' lvTOTAL, so Gravado is zero, and EXEN grows by the fund.
                        .Item("42").Total = lvTOTAL
                        .Item("EX42").Total = lvTOTAL
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX42").Total
                        .Item("42").Exento = lvTOTAL
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                        ' Payroll type 6 pays no fund, so 42, EX42 and 42's split are cleared.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0

                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        'GLOVAL0850
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so the key stays a valid
                            ' literal in the DataTable filter. Only the first matching row is
                            ' read.
                            Dim RowDatosExtras() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim xEjecutivo As Boolean = False
                            If RowDatosExtras.Length > 0 Then
                                ' A missing row or a DBNull COMP_EJECUTIVA counts as False. Any
                                ' other value is converted to Boolean because Option Strict is
                                ' Off.
                                xEjecutivo = IIf(Not IsDBNull(RowDatosExtras(0).Item("COMP_EJECUTIVA")) = True, RowDatosExtras(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            If xEjecutivo = True Then
                                ' For these workers a positive 13 is reduced by the fund and made
                                ' fully taxable. Example: 13 of 5000 with a fund of 480 leaves
                                ' 4520. This runs after the type 6 clearing, so with 42 zeroed, 13
                                ' is unchanged.
                                If .Item("13").Total > 0 Then
                                    .Item("13").Total = .Item("13").Total - .Item("42").Total   'GLOVAL0850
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
    ''' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, or 0; for example, Cap1 0
    ''' and Cap2 75 give 75. An uncaptured entry keeps its Total. Exento and Gravado are both zeroed
    ''' whatever the Total, and PGR1 and EXEN are not touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LGS885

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
    ''' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so the value left here
    ''' depends on which runs last. This method adds Total to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry takes the first nonzero capture, or 0. Otherwise the balance of 54 is used
    ''' when mSALDOS holds it. Exento and Gravado are zeroed in every case.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LGS886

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
                ElseIf Not (mSALDOS.Item("54") Is Nothing) Then
                    ' When balance 54 is absent, Total keeps its previous value.
                    .Total = mSALDOS.Item("54").Saldo
                End If

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as the worker refund, but reads capture 44A and balance 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LGS887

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
                ElseIf Not (mSALDOS.Item("54A") Is Nothing) Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured entry takes the first nonzero capture, or 0. Otherwise the result is the annual
    ''' accumulation of 54 minus half of 71. Exento, Gravado and PGR1 are left untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LGS888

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
                    ' Example: annual accumulation 12000 minus 2000/2 from concept 71 gives
                    ' 11000. p_43A_LiquidacionFondoAhorroEmpresa uses concept 54A instead.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LGS889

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
                    ' Both liquidations subtract half of 71, so together they remove 71 once. For
                    ' example, 71 of 2000 takes 1000 from each.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other capture chains there is no Else, so all-zero captures leave 44Z as it was.
    ''' Without a capture, 44Z is the sum of 44, 44A and 28; for example, 3000 + 3000 + 200 = 6200.
    ''' It must run after the 44 and 44A methods.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'LGS865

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
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three sources are cleared in both branches, so a second uncaptured call
                ' would set 44Z to 0.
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
    ''' The month's days and the accumulated days decide the voucher amount. A captured Cap1 is used
    ''' without a cap. Computed amounts follow category and company rules and are capped at the zone
    ''' minimum wage times (15 + DPEND). The exempt part goes to EX49 and EXEN, and only the
    ''' remainder goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lvPORCENTAJE As Double
        Dim lvTOTAL As Double
        Dim lvDIASMES As Double
        Dim lvDIASACUMULADOS As Double
        Dim lvLIMITE As Double
        Dim lvEXENTOS As Double

        Dim lvACUM_DIAS As Double
        Dim lvLIMITE_DIARIO_1 As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Example: DVIG 15 with DAUS 1 and no other days gives 14.
                    lvDIASMES = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    lvDIASMES = lvDIASMES - .Item("DAUS").Total

                    ' The same day sum, read from the monthly accumulations in mANUALES;
                    ' lvACUM_DIAS adds the current period to it.
                    lvDIASACUMULADOS = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    lvDIASACUMULADOS = lvDIASACUMULADOS - mANUALES.Item("DAUS").AcumuladoMensual
                    lvACUM_DIAS = lvDIASMES + lvDIASACUMULADOS

                    ' Calendar days of the month of the period's start date, 28 to 31, used as the
                    ' divisor for monthly amounts.
                    lvLIMITE_DIARIO_1 = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                    ' Example: a factor of 100 and DPEND 0 give a cap of 1500.
                    lvLIMITE = gPARAMS02.SalarioMinimoZona * (15 + .Item("DPEND").Total)
                    lvTOTAL = 0

                    'GSS627
                    If .Item("45").Capturado Then
                        ' A captured Cap1 of zero yields 0. Captured values skip the cap, which
                        ' sits inside the Else.
                        If .Item("45").Cap1 <> 0 Then
                            lvTOTAL = .Item("45").Cap1
                        Else
                            lvTOTAL = 0
                        End If
                    Else
                        ' Category "S" workers outside the five listed companies get a percentage
                        ' of salary. The listed companies get fixed amounts prorated by days. A
                        ' listed company with no matching rule, such as 002 or 003 before month
                        ' end, gets 0.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If (mTRABAJADOR.ClaveCompania.Trim <> "009") And
                               (mTRABAJADOR.ClaveCompania.Trim <> "012") And
                               (mTRABAJADOR.ClaveCompania.Trim <> "002") And
                               (mTRABAJADOR.ClaveCompania.Trim <> "003") And
                               (mTRABAJADOR.ClaveCompania.Trim <> "006") Then
                                lvPORCENTAJE = gPARAMS02.ValesDespensaSp
                                'ROS564
                                lvTOTAL = mTRABAJADOR.SueldoDiario * lvDIASMES * lvPORCENTAJE
                            Else
                                If (mTRABAJADOR.ClaveCompania.Trim = "009") And (mTRABAJADOR.TipoFactor.Trim = "SPB") Then
                                    ' Example: 135 over a 30-day month for 15 days gives 67.5.
                                    lvTOTAL = 135 / lvLIMITE_DIARIO_1 * lvDIASMES
                                End If

                                If (mTRABAJADOR.ClaveCompania.Trim = "009") And (mTRABAJADOR.TipoFactor.Trim = "SNB") Then
                                    lvTOTAL = 350 / lvLIMITE_DIARIO_1 * lvDIASMES
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                    ' Prorates the parameter amount by the period's days and
                                    ' counts DIASO days as well.
                                    lvTOTAL = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * (lvDIASMES + .Item("DIASO").Total)
                                End If

                                If (mTRABAJADOR.ClaveCompania.Trim = "006") And (mPERIODO.IsMesFin = True) Then
                                    ' The DIASO days are prorated together with the
                                    ' accumulated days. Example: (250-100)/30*(20 + 2) =
                                    ' 110.
                                    lvTOTAL = (250 - mANUALES.Item("45").AcumuladoMensual) / lvLIMITE_DIARIO_1 * (lvACUM_DIAS + .Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                                End If

                                ' SPA needs at least 21 accumulated days, but SNA needs more than
                                ' 21. So with exactly 21 days, SPA gets 440 and SNA gets 0.
                                If (mTRABAJADOR.ClaveCompania.Trim = "002") And (mPERIODO.IsMesFin = True) And (mTRABAJADOR.TipoFactor.Trim = "SPA") And (lvACUM_DIAS >= 21) Then
                                    lvTOTAL = 440
                                End If

                                If (mTRABAJADOR.ClaveCompania.Trim = "002") And (mPERIODO.IsMesFin = True) And (mTRABAJADOR.TipoFactor.Trim = "SNA") And (lvACUM_DIAS > 21) Then
                                    lvTOTAL = 470
                                End If

                                If (mTRABAJADOR.ClaveCompania.Trim = "003") And (mPERIODO.IsMesFin = True) Then
                                    ' Example: 530 over a 31-day month for 20 accumulated days
                                    ' gives about 341.94.
                                    lvTOTAL = 530 / lvLIMITE_DIARIO_1 * lvACUM_DIAS
                                End If
                            End If

                        Else
                            ' Outside 009 the percentage applies to days including DIASO. Company
                            ' 009 uses a fixed 0.08 without DIASO; for example, a salary of 300
                            ' over 14 days gives 336.
                            If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                lvPORCENTAJE = gPARAMS02.ValesDespensaCp
                                lvTOTAL = mTRABAJADOR.SueldoDiario * (lvDIASMES + .Item("DIASO").Total) * lvPORCENTAJE
                                'ROS1124 10/11/2022
                            ElseIf mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                lvTOTAL = mTRABAJADOR.SueldoDiario * 0.08 * lvDIASMES
                            End If

                        End If

                        ' The cap applies only to computed amounts, before Total is written.
                        If lvTOTAL > lvLIMITE Then lvTOTAL = lvLIMITE
                    End If

                    .Item("45").Total = lvTOTAL

                    ' lvLIMITE is reused as the exemption limit, now based on the month's days
                    ' only. Example: a factor of 100 and 14 days give 1400.
                    lvLIMITE = gPARAMS02.SalarioMinimoZona * lvDIASMES 'CAL412

                    ' With a Total of 1500 and a limit of 1400, 1400 is exempt and 100 is taxable.
                    lvEXENTOS = IIf(.Item("45").Total <= lvLIMITE, .Item("45").Total, lvLIMITE)

                    .Item("EX49").Total = lvEXENTOS

                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    ' PGR1 gains only the taxable part here, while the 41C, 41D, 41E and 43
                    ' methods add their full Totals.
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)

                    ' The exempt part is stored on concept 45. Gravado is taken from 45's own
                    ' Total, set above.
                    .Item("45").Exento = lvEXENTOS
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End With
            End With

        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
