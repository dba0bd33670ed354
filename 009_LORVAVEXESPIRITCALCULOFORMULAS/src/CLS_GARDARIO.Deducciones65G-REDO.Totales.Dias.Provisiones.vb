' Computes per-worker payroll concept totals, reading and writing entries of the concept
' collection by code key. Most deduction methods copy a captured amount into Total. The day
' counters feed one another: DVIG subtracts the DVAC and DPXP totals, so those must be filled
' first, and DAUS and DINCAP then subtract their captured days from DVIG. Rounding reads TOTA and
' DEDU, and the social security provision reads DAUS, DINCAP and a rate table, so both belong near
' the end of a run. Each method catches its own exceptions, shows a message box and returns
' without rethrowing, leaving any totals already written in place.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO


    '65G.- REGISTRO DE UNIFORMES.
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero of Cap1, Cap2 and Cap3 wins: with Cap1 = 0, Cap2 = 150 and Cap3 = 80,
        ' Total becomes 150. If all three are zero, Total is left as it was, not reset to zero.
        ' The worker and period arguments are not read.
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same Cap1, Cap2, Cap3 priority as 65G. A concept with all captures at zero keeps its
        ' previous Total.
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    '65I.- COBRO DE HERRAMIENTAS AL TRAB)
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Acts only when the concept is flagged Capturado. Then Total takes Cap1 or is reset to 0,
        ' and Cap2 and Cap3 are ignored. An uncaptured concept keeps its previous Total, and
        ' mSALDOS is not read.
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    '65J.- COBRO DE TURIBONOS AL TRAB)
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Same rule as 65I: only Cap1 counts, and only when Capturado is set.
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    '66A.- CURSO DE INGLES
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero Cap1, Cap2, Cap3 rule as 65G, with Total untouched when all are zero.
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    '66B.- CURSO DE FRANCES
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    '66C.-DESCUENTOS DE CALZADO
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    '67.- AJUSTE AL SUELDO NETO
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Same first-nonzero capture rule. The mSALDOS argument is accepted but not read here.
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    '68.- DESC DE VENTAS
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    '69.- OTROS DESCUENTOS
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' mCONCEPTOS("79") goes through the collection's default indexer, so the With block works
        ' on that single concept.
        Try
            With mCONCEPTOS("79")
                If .Capturado Then
                    ' Cap1 is treated as hours: the daily salary divided by 8 gives an hourly
                    ' rate. With SueldoDiario 400 and Cap1 3, Total = 50 * 3 = 150. Cap2 is taken
                    ' directly as an amount. When neither is set Total becomes 0, and without
                    ' Capturado Total is not touched at all.
                    If .Cap1 <> 0 Then
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ''Si la forma de pago es efectivo redondeamos el total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 decimals rounds halves to even: 1234.5 gives 1234 and
                    ' 1235.5 gives 1236. For TOTA 1234.56, mTOTAL is 1235 and the difference,
                    ' rounded to cents, is -0.44. REDO gets -0.44, TOTA becomes 1235 and DEDU
                    ' drops by 0.44. A second run finds TOTA already whole, so REDO becomes 0 and
                    ' DEDU is unchanged.
                    Dim mTOTAL As Double = Round(.Item("TOTA").Total, 0)
                    Dim mREDO As Double = .Item("TOTA").Total - mTOTAL
                    mREDO = Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTAL
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '49.- PREVISION SOCIAL
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The nested With blocks end with mCONCEPTOS innermost, so every .Item below refers to
            ' concepts, not to the worker or period.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim idx As Object
                        Dim th_Exento As Double
                        Dim s_Minimos As Double
                        '!- Salario minimo general * dias del periodo
                        s_Minimos = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        s_Minimos = Decimal.Truncate(s_Minimos)
                        ' Adds each configured concept's Total onto 49 with +=. Those concepts
                        ' must already be computed, and 49 must start at zero or at its captured
                        ' amount; a second run adds them again.
                        For Each idx In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(idx).Total
                        Next
                        ' The exempt part is the smaller of the 49 total and the ceiling. With a
                        ' total of 5000 and a ceiling of 3733, EX49 = 3733 and the taxable part is
                        ' 1267.
                        th_Exento = IIf(.Item("49").Total <= s_Minimos, .Item("49").Total, s_Minimos)

                        With .Item("EX49")
                            .Total = th_Exento
                        End With
                        ' EXEN and PGR1 are running accumulators that other concepts also add to,
                        ' so this adds to them instead of assigning. The exempt and taxable split
                        ' is also stored on concept 49 itself.
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                        .Item("49").Exento = th_Exento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured vacation days override only when Cap1 is nonzero; a capture of zero
                    ' leaves Total as it was. Without a capture, the worker's vacation days are
                    ' used only when positive.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        Dim DiasVacaciones As Integer

                        DiasVacaciones = mTRABAJADOR.DiasVacaciones
                        If DiasVacaciones > 0 Then
                            .Item("DVAC").Total = DiasVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Declared Overridable, so a derived class can replace how paternity leave days are counted.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mAFECT_DIAS As Integer = 0
                        ' A captured value is copied from Cap1 as is, even when it is zero.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mCONDICION_AUS As String
                            Dim FechaCorteInicial, FechaCorteFinal As Date
                            ' TipoCorteAusentismo "A" counts absences within the period's cut-off
                            ' dates; any other value uses the period's own start and end dates.
                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaCorteInicial = .FechaCorteInicial
                                FechaCorteFinal = .FechaCorteFinal
                            Else
                                FechaCorteInicial = .FechaInicial
                                FechaCorteFinal = .FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts there. With a window of the 1st to the 15th and a last
                            ' movement on the 8th, only the 8th to the 15th are counted.
                            If mTRABAJADOR.FechaUltimoMov >= FechaCorteInicial And mTRABAJADOR.FechaUltimoMov <= FechaCorteFinal Then
                                FechaCorteInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Single quotes in the worker key are doubled so the DataTable filter
                            ' expression stays valid. The dates are written as quoted text in
                            ' day/month/year order.
                            mCONDICION_AUS = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                             "(fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='PP')"
                            ' Each matching row of type 'PP' counts as one day, so three rows in
                            ' the window give DPXP = 3.
                            mAFECT_DIAS = gdtAUSENTISMOSc.Select(mCONDICION_AUS).Length
                            ' The count is written into Cap1 as well as Total, but Capturado is
                            ' not set, so the next run recounts instead of taking the captured
                            ' branch.
                            mCONCEPTOS.Item("DPXP").Cap1 = mAFECT_DIAS
                            mCONCEPTOS.Item("DPXP").Total = mAFECT_DIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try
            mTRABAJADORc = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    ' Priority order: a nonzero or captured Cap1 wins, then a captured concept 50
                    ' forces 15 days, and otherwise worked days minus vacation and paternity days
                    ' are used.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    ElseIf .Item("50").Capturado Then
                        .Item("DVIG").Total = 15
                    Else
                        ' Every inner branch below assigns the same expression, DiasTrabajados -
                        ' DVAC - DPXP. For example 15 - 3 - 2 = 10.
                        If MOD_GLOBAL.gPARAMS02.PagoConfianza Then
                            If (mTRABAJADORc.TipoTrabajador.Trim = "CA" Or mTRABAJADORc.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And mTRABAJADORc.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - .Item("DVAC").Total - _
                                                                                    .Item("DPXP").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - .Item("DVAC").Total - _
                                                                                    .Item("DPXP").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - .Item("DVAC").Total - _
                                                                                     .Item("DPXP").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - .Item("DVAC").Total - _
                                                                            .Item("DPXP").Total

                        End If
                    End If
                    ' A negative result is clamped: 5 worked days minus 6 vacation and 1 paternity
                    ' day gives -2, stored as 0.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
            Exit Function
        End Try
    End Function

    '51.- DIAS AUSENTISMO
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured absence days are added to the worker's own absence count, but only
                    ' the captured Cap1 is taken off DVIG. With Cap1 2, DiasAusentismo 1 and DVIG
                    ' 10, DAUS becomes 3 and DVIG becomes 8. DVIG is not clamped again here, so it
                    ' can drop below zero.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '52.- DIAS DESCANSO
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Rest days always come from the worker record; no captured value is considered.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    '53.- DIAS INCAPACIDAD
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Like DAUS, a captured value is subtracted from DVIG, but here Total is Cap1
                ' alone. The uncaptured branch leaves DVIG untouched.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    '60.- PROVISION IMSS
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim mSMGDF, mX25SMDF, mX3SMDF As Double
                    Dim M_CFT, M_CPT, M_PDT, M_CRPT, M_RP, M_IVT, M_G_PROF, M_IVST As Double
                    ' Thresholds derive from the general minimum wage: 3 times it for the excess
                    ' quota and 25 times it as the salary cap.
                    mSMGDF = gPARAMS02.SalarioMinimoDf
                    mX25SMDF = mSMGDF * 25
                    mX3SMDF = mSMGDF * 3

                    '!- M_CFT : APORTACION PATRONAL POR CUOTA FIJA
                    '!- M_CPT : APORTACION PATRONAL CUOTA ADICIONAL O DE EXCEDENTE
                    '!- M_PDT: M_PRESTACIONES EN DINERO
                    '!- M_CRPT : CUOTA RIESGO DE TRABAJO PATRONAL
                    '!- M_RP : RIESGO DE TRABAJO DEL REGISTRO PATRONAL
                    '!- M_IVT : INVALIDEZ Y VIDA DEL TRABAJADOR
                    '!- M_G_PROF : GUARDERIAS Y PRESTACIONES SOCIALES
                    '!- M_IVST : (I+V DEL TRABAJADOR * Salario Minimo General

                    Dim mDATOS04() As DataRow, mRENGLON As DataRow
                    Dim mAFECT_DIAS, mINCAP As Integer
                    Dim vr_CuotaFija, vr_CuotaAdicional As Double
                    Dim vr_PrestacionesDinero, vr_GuarderiasProf As Double
                    Dim vr_CuotaRiesgoTrabajo, vrIVDT, vr_IVSMG As Double
                    Dim mAPINF_RCV1 As Double
                    Dim mDETERMINA_TASA As Double
                    Dim vr_CVT As Double
                    Dim VR_RETIRO As Double
                    Dim vr_APINF As Double

                    '!- PARA SACAR EL PORCENTAJE DEL SEGURO SOCIAL
                    mDATOS04 = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If mDATOS04.Length > 0 Then
                        mRENGLON = mDATOS04(0)
                        M_CFT = mRENGLON.Item("cfp")
                        M_CPT = mRENGLON.Item("cpp")
                        M_PDT = mRENGLON.Item("pdp")
                        M_CRPT = mRENGLON.Item("crpp")

                        M_IVT = mRENGLON.Item("ivp")
                        M_G_PROF = mRENGLON.Item("guard")
                        M_IVST = mRENGLON.Item("ivst")
                        ' Only retiro, cvp and APINF fall back to 0 on DBNull. The other rate
                        ' columns are assigned directly, so a null there throws and lands in the
                        ' Catch.
                        VR_RETIRO = IIf(Not IsDBNull(mRENGLON.Item("retiro")), mRENGLON.Item("retiro"), 0)
                        vr_CVT = IIf(Not IsDBNull(mRENGLON.Item("cvp")), mRENGLON.Item("cvp"), 0)
                        vr_APINF = IIf(Not IsDBNull(mRENGLON.Item("APINF")), mRENGLON.Item("APINF"), 0)
                    End If
                    mAFECT_DIAS = .Item("DAUS").Total
                    mINCAP = .Item("DINCAP").Total

                    ' The work-risk rate comes from the worker's first employer-registry row,
                    ' matched by key, and is 0 when none exists.
                    mDATOS04 = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
                    If mDATOS04.Length > 0 Then
                        mRENGLON = mDATOS04(0)
                        M_RP = mRENGLON.Item("RIESGO_TRABAJO")
                    Else
                        M_RP = 0
                    End If

                    ' The fixed quota uses the minimum wage, not the worker's salary, over the
                    ' period days minus incapacity. With SMGDF 100, 15 days, 2 incapacity days and
                    ' a rate of 20.4, the quota is 100 * 13 * 0.204 = 265.2.
                    vr_CuotaFija = mSMGDF * (mPERIODO.Dias - mINCAP) * (M_CFT / 100)
                    ' The excess quota applies only to the salary above 3 minimum wages. With a
                    ' salary of 500 against a threshold of 300, 13 days and a rate of 1.1, it is
                    ' 200 * 13 * 0.011 = 28.6.
                    If mTRABAJADOR.SueldoIntegrado > mX3SMDF Then
                        vr_CuotaAdicional = (mTRABAJADOR.SueldoIntegrado - mX3SMDF) * (mPERIODO.Dias - mINCAP) * (M_CPT / 100)
                    Else
                        vr_CuotaAdicional = 0
                    End If
                    vr_PrestacionesDinero = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mINCAP)) * (M_PDT / 100)
                    vr_GuarderiasProf = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mINCAP) * (M_CRPT / 100)
                    ' From here on the days exclude both incapacity and absence days, while the
                    ' three amounts above exclude only incapacity.
                    vr_CuotaRiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mINCAP + mAFECT_DIAS)) * (M_RP / 100)
                    ' At or above 25 minimum wages, the base switches from the salary to SMGDF *
                    ' M_IVST, capping this contribution. The same cap applies to the CV amount
                    ' below.
                    If mTRABAJADOR.SueldoIntegrado >= mX25SMDF Then
                        vrIVDT = mSMGDF * M_IVST * (mPERIODO.Dias - (mINCAP + mAFECT_DIAS)) * (M_IVT / 100)
                    Else
                        vrIVDT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mINCAP + mAFECT_DIAS)) * (M_IVT / 100)
                    End If
                    vr_IVSMG = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mINCAP + mAFECT_DIAS)) * (M_G_PROF / 100)

                    If mTRABAJADOR.SueldoIntegrado >= mX25SMDF Then
                        mAPINF_RCV1 = mSMGDF * M_IVST * (mPERIODO.Dias - (mINCAP + mAFECT_DIAS)) * (vr_CVT / 100)
                        mDETERMINA_TASA = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        mDETERMINA_TASA = vr_APINF / 100
                    Else
                        mAPINF_RCV1 = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mINCAP + mAFECT_DIAS))) * (vr_CVT / 100)
                        mDETERMINA_TASA = mTRABAJADOR.SueldoIntegrado
                        mDETERMINA_TASA = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        mDETERMINA_TASA = vr_APINF / 100
                    End If

                    ' PROIV and PROCV keep two parts separately, and PIMSP is overwritten with the
                    ' sum of all eight amounts computed above.
                    .Item("PROIV").Total = vrIVDT
                    .Item("PROCV").Total = mAPINF_RCV1
                    .Item("PIMSP").Total = vr_CuotaFija + vr_CuotaAdicional + vr_PrestacionesDinero + vr_GuarderiasProf + vr_CuotaRiesgoTrabajo _
                                            + vrIVDT + vr_IVSMG + mAPINF_RCV1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

End Class
