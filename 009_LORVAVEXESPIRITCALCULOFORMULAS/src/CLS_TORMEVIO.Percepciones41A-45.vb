' Computes a group of payroll perception concepts for one worker in one period by reading and
' writing entries of the shared mCONCEPTOS collection, keyed by concept code. Most methods follow
' one pattern: a captured amount (Capturado with Cap1 to Cap3) takes precedence over the formula;
' otherwise a rule built from the worker, the period, the gPARAMS02 parameters, monthly
' accumulations in mANUALES or saldos in mSALDOS fills Total; then Total is split into Exento and
' Gravado. Several methods add into the accumulator concepts PGR1 or PSGR with +=, so each extra
' run in the same pass adds the amount again. Day concepts such as DVIG, DAUS and DIASO must
' already hold this period's values, and p_44Z must run after whatever fills 44, 44A and 28. Each
' method catches its own exceptions and shows them in a message box, leaving the concepts as they
' were when the error hit.
Imports System.Data.SqlClient
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.MessageBox
Imports ConsoftLogic
Imports ConsoftCore

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Concept 41A. A captured value uses Cap2 when it is nonzero and otherwise Cap1. If nothing
    ''' was captured and TipoFactor is "SAO", the premium is SueldoDiario times PremioAsistenciaSp
    ''' times the days DVIG + DPEND - DAUS. For any other TipoFactor with no capture, Total keeps
    ''' whatever it already held. The result is fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41A").Capturado = True Then
                        If .Item("41A").Cap2 <> 0 Then
                            .Item("41A").Total = .Item("41A").Cap2
                        Else
                            .Item("41A").Total = .Item("41A").Cap1
                        End If
                    Else
                        If mTRABAJADOR.TipoFactor.Trim = "SAO" Then
                            ' Worked example: SueldoDiario 300, PremioAsistenciaSp 0.1, DVIG 15,
                            ' DPEND 0, DAUS 2 gives 300 * 0.1 * 13 = 390.
                            .Item("41A").Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total)
                        End If
                    End If
                    .Item("41A").Exento = 0
                    .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41B takes Cap1 when captured and otherwise keeps its loaded Total. It has no
    ''' formula, and the whole amount goes to Gravado.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C is worth a number of days of SueldoDiario. Its Total is copied into 40B,
    ''' overwriting that concept's Total, Exento and Gravado, and is added to PGR1. When 41C is
    ''' captured, Cap1 is read as a count of days.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And _
                        (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                        (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        ' The premium starts at one day's salary. It is cancelled when absences
                        ' not offset by DIASO remain, or when DIASR is nonzero. For example, DAUS
                        ' 1 and DIASO 1 with DIASR 0 keeps it, but DAUS 2 and DIASO 1 zeroes it.
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If

                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    ' This addition runs on every path, including the case where 41C met no
                    ' condition and kept an earlier Total, so that Total also goes into PGR1.
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41D takes Cap1 when captured, otherwise keeps its Total. That amount is added to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Concept 41E follows the same rules as 41D: Cap1 when captured, the amount added to PGR1, and
    ''' no exempt part.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 42, the savings fund, in two branches. A captured amount becomes fully exempt
    ''' without passing through the caps. A calculated amount is salary times counted days times a
    ''' percentage, limited by a prorated monthly cap, with its exempt part limited by what is left
    ''' of a monthly exempt cap. It then adds the taxable part to PSGR, can generate concept 13 for
    ''' workers flagged in gdtDATOsEXTRAS, and zeroes 42 in finiquito periods. MOD_CALCULO "F"
    ''' removes vacation days and, unless the concept is IsFiniquito, clears the fund.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS


                            Dim lngSD42 As Double
                            Dim lngTOPE_MENSUAL As Double
                            Dim lngTOPE_EXENTO As Double
                            Dim lngACUMULADO_EXENTO As Double

                            Dim lngFondoAhorro As Double
                            Dim lngDiasLaborablesMes As Double
                            Dim lngDiasFondo As Double
                            Dim lngDias As Double
                            Dim PorcentajeFondoAhorro As Double

                            Dim lngDiasSD42 As Double = 0
                            Dim lngDiasSDI As Double = 0

                            ' The cap base and the exempt base are chosen separately: UMA_Diario
                            ' or SalarioMinimoDf by the AplicaUma text "SI" for the first, and by
                            ' the Exento_UMA flag for the second.
                            lngSD42 = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            lngTOPE_EXENTO = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Vacation days (DVAC) count toward the fund and its cap, except in
                            ' mode "F", where they add nothing.
                            lngDiasFondo = .Item("DVAC").Total

                            If MOD_CALCULO = "F" Then lngDiasFondo = 0


                            ' 30 * 10 * 0.13 equals 39, so the full-month cap is 39 times the
                            ' daily base, then prorated over 30 by the period's days. Example:
                            ' base 100 gives 3900, and with 15 days 3900 / 30 * 15 = 1950.
                            lngTOPE_MENSUAL = lngSD42 * 30 * 10 * 0.13
                            lngTOPE_MENSUAL = lngTOPE_MENSUAL / 30 * (.Item("DVIG").Total + lngDiasFondo + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)


                            ' The exempt cap uses the same 39 multiple but is not prorated. What
                            ' EX42 has already accumulated this month is subtracted, and the
                            ' result is floored at zero. Example: base 100 gives 3900; with 3000
                            ' accumulated 900 remains, and with 4000 accumulated it is 0.
                            lngTOPE_EXENTO = lngTOPE_EXENTO * 30 * 10 * 0.13 ' Tope Exento con Porcentaje de tras y patron.

                            lngACUMULADO_EXENTO = mANUALES.Item("EX42").AcumuladoMensual
                            lngTOPE_EXENTO = lngTOPE_EXENTO - lngACUMULADO_EXENTO
                            lngTOPE_EXENTO = IIf(lngTOPE_EXENTO <= 0, 0, lngTOPE_EXENTO)
                            lngDiasLaborablesMes = mPERIODO.Dias

                            ' In the captured branch a zero Cap1 gives a zero fund, and Cap2 and
                            ' Cap3 are ignored.
                            If mCONCEPTOS.Item("42").Capturado = True Then
                                ' cuando el monto del fondo viene capturado
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    lngFondoAhorro = mCONCEPTOS.Item("42").Total
                                Else
                                    lngFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Total = lngFondoAhorro
                                End If
                                ' In mode "F", unless the concept is marked IsFiniquito, every
                                ' capture field is cleared and Capturado is reset to False, so a
                                ' later pass treats 42 as not captured.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    lngFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Cap2 = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Cap3 = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Total = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If
                                .Item("42").Exento = lngFondoAhorro

                            Else

                                ' si los departamentos o puestos no se desea que regiren el fondo de ahorro
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then Exit Function



                                lngDias = .item("DVIG").Total + lngDiasFondo + .item("SEPD").Total + .item("DPEND").Total

                                ' Counted days are DVIG plus vacation, DIASC, DPEND and SEPD,
                                ' minus absences not offset by DIASO, floored at zero. Example:
                                ' DVIG 15, DPEND 1, DAUS 3, DIASO 1 gives 15 + 1 - 2 = 14.
                                lngDiasSD42 = lngDiasFondo + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                lngDiasSDI = .Item("DAUS").Total - .Item("DIASO").Total

                                lngDias = .item("DVIG").Total + lngDiasSD42 - lngDiasSDI
                                If lngDias <= 0 Then
                                    lngDias = 0
                                End If

                                ' The percentage depends on the first character of TipoTrabajador:
                                ' "S" picks FondoAhorroSp, and anything else, including an empty
                                ' value, picks FondoAhorroCp.
                                If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    PorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp
                                Else
                                    PorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp
                                End If

                                ' Example: SueldoDiario 300, 14 days and a 0.1 percentage give
                                ' 420. Cap1 then records the 14 days used.
                                lngFondoAhorro = mTRABAJADOR.sueldoDiario * lngDias * PorcentajeFondoAhorro


                                .item("42").Cap1 = lngDias
                                .item("42").Total = lngFondoAhorro

                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    lngFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Cap2 = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Cap3 = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Total = lngFondoAhorro
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The monthly cap applies before the exempt split. The exempt part
                                ' is the smaller of the capped fund and the remaining exempt cap,
                                ' and the rest becomes taxable through PSGR below.
                                If lngFondoAhorro > lngTOPE_MENSUAL Then
                                    lngFondoAhorro = lngTOPE_MENSUAL
                                End If


                                If lngFondoAhorro > lngTOPE_EXENTO Then
                                    .Item("42").Exento = lngTOPE_EXENTO
                                Else
                                    .Item("42").Exento = lngFondoAhorro
                                End If

                            End If

                            ' Total is rewritten with the possibly capped amount, and EX42 mirrors
                            ' Exento. On the captured branch Exento equals Total, so nothing is
                            ' added to PSGR.
                            .Item("42").Total = lngFondoAhorro
                            .Item("EX42").Total = .Item("42").Exento
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)


                            ' Si el trabajador labora en una compania marcada como ejecutiva (COMP_EJECUTIVA),
                            '  se genera ayuda de despensa automatica tomando el 13% del sueldo del trabajador,
                            '  menos el fondo de ahorro, hasta el tope mensual.

                            Dim bolCOMPANIA_EJECUTIVA As Boolean = False
                            Dim drCOMPANIA_EJECUTIVA() As DataRow

                            ' The worker's key is escaped by doubling single quotes for the
                            ' DataTable.Select filter. Only the first matching row is read, and a
                            ' DBNull or missing row counts as not executive.
                            drCOMPANIA_EJECUTIVA = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            If drCOMPANIA_EJECUTIVA.Length > 0 Then
                                bolCOMPANIA_EJECUTIVA = IIf(Not IsDBNull(drCOMPANIA_EJECUTIVA(0).Item("COMP_EJECUTIVA")), drCOMPANIA_EJECUTIVA(0).Item("COMP_EJECUTIVA"), False)
                            End If


                            ' Concept 13 is generated only when it is still zero. It is 13% of
                            ' concept 01, or the monthly cap when that is smaller, minus the fund.
                            ' Example: 01 = 10000 gives 1300 under a cap of 1950, and 1300 - 420 =
                            ' 880, fully taxable.
                            If bolCOMPANIA_EJECUTIVA = True And .Item("13").Total = 0 Then
                                If .Item("01").Total * 0.13 < lngTOPE_MENSUAL Then
                                    .Item("13").Total = (.Item("01").Total * 0.13) - lngFondoAhorro
                                Else
                                    .Item("13").Total = (lngTOPE_MENSUAL - lngFondoAhorro)
                                End If
                                .Item("13").Gravado = .Item("13").Total
                                .Item("13").Exento = 0
                            End If

                            ' In a finiquito period the fund figures are zeroed at this point.
                            ' PSGR and concept 13 were already updated from the earlier values
                            ' above and are not changed here.
                            If mPERIODO.TipoNomina = eTipoPeriodo.F_Finiquito Then
                                .Item("42").Total = 0
                                .Item("EX42").Total = 0
                                .Item("42").Exento = 0
                                .Item("42").Gravado = 0
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 42A takes the first nonzero of Cap1, Cap2 and Cap3 when captured, or 0 if all are
    ''' zero. Without a capture its Total is kept. Both Exento and Gravado are set to 0 whatever the
    ''' Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Concept 43 takes Cap1 when captured, adds its Total to PGR1, and is fully taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever of the two runs
    ''' later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 takes the first nonzero capture. Otherwise it takes the saldo of code 54 when
    ''' mSALDOS returns one, and if neither applies it keeps its Total. Whatever results is fully
    ''' exempt and is mirrored into EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf Not mSALDOS.Item("54") Is Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                End If
                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44A follows the same rules as 44 but draws on saldo 54A and mirrors into EX44A. The
    ''' amount is fully exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf Not mSALDOS.Item("54A") Is Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If
                mCONCEPTOS.Item("EX44A").Total = .Total

                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 43 takes the first nonzero capture, or 0. Otherwise it is the annual accumulation of
    ''' 54 minus half of 71's Total, because division binds before subtraction. Example: 10000 - 600
    ''' / 2 = 9700. Exento and Gravado are left untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 43A uses the same capture rule and the same formula, also read from concepts 54 and
    ''' 71. Its Exento and Gravado are likewise left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, 44Z takes the first nonzero capture and keeps its prior Total if all three
    ''' are zero. When not captured it sums 44, 44A and 28, for example 5000 + 5000 + 200 = 10200.
    ''' Those three Totals are then zeroed on both paths so each amount is paid once, while their
    ''' Exento values and EX44/EX44A stay as set. 44Z itself has no exempt or taxable part.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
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
    ''' Concept 45, food vouchers: a daily amount (base times a percentage chosen by worker type)
    ''' times the days worked, limited by a monthly cap. The exempt part is limited by what remains
    ''' of a 30-day exempt cap after this month's EX49 accumulation. The exempt amount is written to
    ''' 45, 49 and EX49, and the taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim rate As Double
        Dim ValeDespensaDia As Double
        Dim ValeDespensaMonto As Double

        Dim lngValeDespensaMensual As Double
        Dim lngSD As Double
        Dim lngTOPE_EXENTO As Double
        Dim lngTOPE_MENSUAL As Double
        Dim lngACUMULADO_EXENTO As Double

        Dim lngExento As Double

        Dim lngDias As Double
        Dim lngDiasLaborablesMes As Double
        Dim PorcentajeVale As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS

                            ' The days worked are DVIG + DVAC + SEPD + DPEND minus absences not
                            ' offset by DIASO.
                            rate = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            rate = rate - (.Item("DAUS").Total - .Item("DIASO").Total)
                            ' A worker who entered inside the period is paid calendar days from
                            ' entry to FechaFinal inclusive. For example, a period ending on the
                            ' 15th with entry on the 10th gives 5 + 1 = 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                rate = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            lngDias = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            lngDias = lngDias - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)

                            lngDiasLaborablesMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), _
                                                                            Month(mPERIODO.FechaInicial))

                            lngSD = CDbl(IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' The monthly cap is the base times 15 plus DPEND days. Example: base
                            ' 100 with DPEND 1 gives 1600.
                            lngTOPE_MENSUAL = lngSD * (15 + .Item("DPEND").Total)

                            ' The exempt cap is 30 days of its base minus what EX49 has
                            ' accumulated this month, floored at zero. Example: 3000 - 2800 leaves
                            ' 200.
                            lngTOPE_EXENTO = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


                            lngTOPE_EXENTO = lngTOPE_EXENTO * 30

                            lngACUMULADO_EXENTO = mANUALES.Item("EX49").AcumuladoMensual

                            lngTOPE_EXENTO = lngTOPE_EXENTO - lngACUMULADO_EXENTO

                            lngTOPE_EXENTO = IIf(lngTOPE_EXENTO <= 0, 0, lngTOPE_EXENTO)

                            lngValeDespensaMensual = 0

                            ' A captured Cap1 is taken as the month's amount. It is not limited by
                            ' the monthly cap, and only its exempt part is limited.
                            If mCONCEPTOS.Item("45").Capturado = True Then

                                lngValeDespensaMensual = mCONCEPTOS.Item("45").Cap1

                                If lngValeDespensaMensual > lngTOPE_EXENTO Then
                                    lngExento = lngTOPE_EXENTO
                                Else
                                    lngExento = lngValeDespensaMensual
                                End If


                            Else
                                ' CER, CJL and CAQ use ValesDespensaCp, and SAO uses
                                ' ValesDespensaSp. Any other type leaves the amount at 0, so the
                                ' write-back below is skipped and concept 45 is not changed.
                                Select Case mTRABAJADOR.TipoTrabajador.Trim
                                    Case "CER"
                                        'VALE DESPENSA PARA CONTRATADO POR PERIODO
                                        PorcentajeVale = gPARAMS02.ValesDespensaCp
                                        ValeDespensaDia = lngSD * PorcentajeVale
                                        ValeDespensaMonto = ValeDespensaDia * rate

                                    Case "CJL"
                                        'VALE DESPENSA PARA CONTRATADO POR JORNAL
                                        PorcentajeVale = gPARAMS02.ValesDespensaCp
                                        ValeDespensaDia = lngSD * PorcentajeVale
                                        ValeDespensaMonto = ValeDespensaDia * rate


                                    Case "CAQ"
                                        'ayuda de despensa por PRODUCTIVIDAD 
                                        PorcentajeVale = gPARAMS02.ValesDespensaCp
                                        ValeDespensaDia = lngSD * PorcentajeVale
                                        ValeDespensaMonto = ValeDespensaDia * rate

                                    Case "SAO"
                                        'VALE DESPENSA PARA SINDICALIZADO
                                        PorcentajeVale = gPARAMS02.ValesDespensaSp
                                        ValeDespensaDia = lngSD * PorcentajeVale
                                        ValeDespensaMonto = ValeDespensaDia * rate
                                End Select


                                lngValeDespensaMensual = ValeDespensaMonto

                                ' Example: base 100 at 0.4 gives 40 per day, and 14 days give 560,
                                ' under a cap of 1600. With 200 of exempt cap left, Exento is 200
                                ' and 360 goes to PSGR.
                                If lngValeDespensaMensual > lngTOPE_MENSUAL Then
                                    lngValeDespensaMensual = lngTOPE_MENSUAL
                                End If

                                If lngValeDespensaMensual > lngTOPE_EXENTO Then
                                    lngExento = lngTOPE_EXENTO
                                Else
                                    lngExento = lngValeDespensaMensual
                                End If
                            End If


                            ' Nothing is written when the amount is zero, so earlier totals of 45,
                            ' 49 and EX49 remain. 49 and EX49 both receive the exempt amount, and
                            ' EX49 is the concept whose monthly accumulation reduces the exempt
                            ' cap above.
                            If lngValeDespensaMensual > 0 Then
                                .Item("45").Total = lngValeDespensaMensual
                                .Item("45").Exento = lngExento
                                .Item("49").Total = lngExento
                                .Item("EX49").Total = lngExento
                                .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            ' The message includes the worker's key, and the vouchers computed before the error
            ' stay in the collection.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
