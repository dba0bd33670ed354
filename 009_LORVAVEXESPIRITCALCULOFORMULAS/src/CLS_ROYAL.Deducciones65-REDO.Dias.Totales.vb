' Computes one worker's deduction and day-count concepts for a pay period by reading and writing
' entries in a concept collection keyed by strings such as "65", "DVIG" or "TOTA". Each method
' receives the worker, the period and that collection. Most methods copy a captured amount into
' the entry's Total. A few derive the value from global parameters, the worker's record or the
' absence table gdtAUSENTISMOSc. The methods share state only through the collection and the
' globals, so call order matters: DVIG reads DVAC and DPXP, concept 49 reads DVIG, DVAC, DPEND and
' DPXP, and the rounding method reads TOTA or CHEQ and adds into DEDU. Each of these must run
' after the concepts it reads. An error inside a method is caught and shown in a message box, and
' any writes made before the error stay in place.
Imports Procnasa.LORVAVEX

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

#Region "-- DEDUCCIONES --"

    ''' <summary>
    ''' A captured concept wins: a nonzero Cap1 becomes the Total and a zero Cap1 clears it.
    ''' Otherwise the Total is a daily base times 0.2 times the period's days. This applies only
    ''' when the worker's Referencia is not blank; a blank Referencia leaves the Total as it was.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' The AplicaUma flag picks the daily base, and any value other than exactly
                    ' "SI" selects SalarioMinimoDf. IIf evaluates both arguments before choosing,
                    ' so both parameters are read either way.
                    Dim vSalario As Double = IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        ' Example: a daily base of 100 and a 14-day period give 100 × 0.2 × 14 =
                        ' 280.
                        .Item("65").Total = vSalario * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the concept was captured: Cap1 is copied into Total, and a zero Cap1 gives a
    ''' zero Total. When not captured, the Total is left as loaded.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is the first nonzero of Cap1, Cap2 and Cap3, so Cap1 = 0, Cap2 = 50 and Cap3 = 80
    ''' give 50. When all three are zero the Total keeps its previous value rather than being reset.
    ''' Capturado is not consulted.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbours, Cap1 here is a day count multiplied by the worker's daily salary,
    ''' while Cap2 and Cap3 are amounts copied as they are. For example, Cap1 = 2 with SueldoDiario
    ''' 350 gives 700. When all three are zero the Total is unchanged.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 as 65B; all zero leaves the Total
    ''' untouched.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero captured amount becomes the Total; with none, the previous Total stays.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero captured amount becomes the Total; with none, the previous Total stays.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero captured amount becomes the Total; with none, the previous Total stays.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' First nonzero captured amount becomes the Total; with none, the previous Total stays.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Same captured-only rule as 65A: when captured, Cap1 (zero included) becomes the Total;
    ''' otherwise the Total is not touched.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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

    ''' <summary>
    ''' Same captured-only rule as 65A: when captured, Cap1 becomes the Total; otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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

    ''' <summary>
    ''' Captured-only rule with the test written the other way round: a zero Cap1 gives a zero
    ''' Total, anything else is copied. Uncaptured leaves the Total unchanged.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 = 0 Then
                        .Item("66").Total = 0

                    Else
                        .Item("66").Total = .Item("66").Cap1

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zero keeps the earlier value.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zero keeps the earlier value.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zero keeps the earlier value.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zero keeps the earlier value. The
    ''' extra balances argument is not read here.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zero keeps the earlier value.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the Total; all zero keeps the earlier value.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Rounds the payable amount to a whole unit and records the cut-off cents in REDO. The same
    ''' cents are then added into DEDU. TOTA is rounded for cash payment and CHEQ for any other
    ''' payment type, so this must run after those totals and DEDU are complete.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim vTotal, vRedondeo As Double
                ' TipoPago is trimmed and upper-cased before comparing, so " efectivo " still
                ' matches. Any other value, blank included, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero decimals uses round-half-to-even, so 1234.5 becomes
                    ' 1234 and 1235.5 becomes 1236.
                    vTotal = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is original minus rounded. So 1234.56 rounds to 1235 with
                    ' REDO = -0.44, and 1234.30 rounds to 1234 with REDO = 0.30. It is rounded to
                    ' two decimals to drop floating-point residue.
                    vRedondeo = .Item("TOTA").Total - vTotal
                    vRedondeo = Math.Round(vRedondeo, 2)
                    .Item("REDO").Total = vRedondeo
                    ' TOTA now holds the whole number. A second run would therefore find nothing
                    ' to round and record a REDO of 0.
                    .Item("TOTA").Total = vTotal
                    ' DEDU moves by the same signed amount: a 0.30 round-down adds 0.30, and a
                    ' -0.44 round-up subtracts 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Same steps as the cash branch, applied to CHEQ instead of TOTA.
                    vTotal = Math.Round(.Item("CHEQ").Total, 0)
                    vRedondeo = .Item("CHEQ").Total - vTotal
                    vRedondeo = Math.Round(vRedondeo, 2)
                    .Item("REDO").Total = vRedondeo
                    .Item("CHEQ").Total = vTotal
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "-- DIAS --"

    ''' <summary>
    ''' When captured, Cap1 is copied as it is, including zero. Otherwise the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is copied as it is, including zero. Otherwise the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the concepts listed in gPARAMS02.ConceptosPrevisionSocial into concept 49 and caps the
    ''' exempt part at a daily base times the counted days. The exempt part goes to EX49 and EXEN,
    ''' and the remainder to PGR1. It depends on the DVIG, DVAC, DPEND and DPXP totals being
    ''' computed first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim TotalEx As Double
                Dim conc As Object

                Dim xdev As Integer
                ' Assigning the Double sum to an Integer rounds to the nearest whole number, half
                ' to even, so a total of 14.5 days becomes 14.
                xdev = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total

                Dim Tope As Double
                ' The daily base follows the same AplicaUma rule as concept 65; for example, a
                ' base of 100 over 15 days gives a cap of 1500.
                Tope = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * xdev
                ' Math.Truncate drops the fraction towards zero, so 1503.75 becomes 1503.
                Tope = Math.Truncate(CDec(Tope))
                ' Each listed key's Total is added onto whatever concept 49 already holds, since
                ' the sum is not reset here. Every entry in the list must exist in the collection,
                ' or the lookup throws and the message box is shown.
                For Each conc In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(conc).Total
                Next
                ' The exempt amount is the lesser of the sum and the cap: 1800 against 1500 gives
                ' 1500, and 1200 gives 1200.
                TotalEx = IIf(.Item("49").Total <= Tope, .Item("49").Total, Tope)
                .Item("EX49").Total = TotalEx
                ' EXEN and PGR1 are added to, not replaced, so amounts other concepts have already
                ' put there are kept.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                ' Exento and Gravado split the total: with 1800 and a 1500 cap, Exento is 1500 and
                ' Gravado is 300.
                .Item("49").Exento = TotalEx
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 sets the vacation days. A captured zero leaves the Total as it was.
    ''' When not captured, the worker's DiasVacaciones is used, but only if it is positive.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nVac As Integer
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        nVac = mTRABAJADOR.DiasVacaciones ' Tomar valor de Oficinas Centrales
                        If nVac > 0 Then
                            .Item("DVAC").Total = nVac
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts qualifying absence rows for the worker within a date window unless a value was
    ''' captured. The count is written to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0

                    'Permiso Paternidad
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        Dim sCondicion As String
                        Dim FechaInicialPeriodo, FechaFinalPeriodo As DateTime
                        ' A TipoCorteAusentismo of "A" uses the period's cut-off dates, and any
                        ' other value uses its start and end dates. When FechaUltimoMov falls
                        ' inside that window, the window then starts at it.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicialPeriodo = mPERIODO.FechaCorteInicial
                            FechaFinalPeriodo = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicialPeriodo = mPERIODO.FechaInicial
                            FechaFinalPeriodo = mPERIODO.FechaFinal
                        End If

                        'Inicia en el corriente
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicialPeriodo And mTRABAJADOR.FechaUltimoMov <= FechaFinalPeriodo Then FechaInicialPeriodo = mTRABAJADOR.FechaUltimoMov

                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays well formed. The dates are written as dd/MM/yyyy, and
                        ' only rows whose tipo is 'PP' match.
                        sCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicialPeriodo, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalPeriodo, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        ' Each matching row counts as one day, so three rows in the window give 3.
                        ' Two rows on the same date count as two days.
                        Dias = gdtAUSENTISMOSc.Select(sCondicion).Length
                        ' Storing the count in Cap1 keeps the computed value alongside the Total,
                        ' the same field a captured value would occupy.
                        .Item("DPXP").Cap1 = Dias
                        .Item("DPXP").Total = Dias
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days are the captured Cap1, or a base count minus the DVAC and DPXP totals. DVAC and
    ''' DPXP must therefore be computed before this method.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVIG").Capturado Then
                        ' A captured zero is ignored, so the Total keeps its previous value.
                        If .Item("DVIG").Cap1 <> 0 Then .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        ' When concept 50 is captured, the base is a fixed 15 days; for example,
                        ' DVAC 3 and DPXP 2 give 15 - 5 = 10.
                        If .Item("50").Capturado Then
                            'DA BAJA AL TRABAJADOR
                            .Item("DVIG").Total = 15 - (.Item("DVAC").Total + .Item("DPXP").Total)
                        Else
                            ' Otherwise the base is the worker's DiasTrabajados; for example, 14 -
                            ' (5 + 0) = 9.
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                    End If

                    ' The Total is clamped at zero: 15 - 18 would give -3 and becomes 0. This also
                    ' applies to a negative captured value.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's key so the failing record can be found.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Simpler variant: a captured Cap1 (zero included) is copied. Otherwise the Total is
    ''' DiasTrabajados as it is, with no vacation or DPXP days subtracted and no clamp at zero.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("DVIG")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    Dim DiasTrabajados As Double = mTRABAJADOR.DiasTrabajados
                    .Total = DiasTrabajados
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
