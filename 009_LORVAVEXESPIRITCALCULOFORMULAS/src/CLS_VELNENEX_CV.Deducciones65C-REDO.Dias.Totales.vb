' Computes payroll concept values for CLS_VELNENEX_CV: per-worker deductions, day counts, the
' social-provision exemption and the final rounding. Every routine receives a worker, a period and
' a CLS_COLLECTION_CONCEPTOS, and writes its result into items fetched by code from that
' collection, mostly their Total and sometimes Cap1, Exento or Gravado. Routines pass data to one
' another only through those items and the globals gPARAMS02, gdtAUSENTISMOSc and gdtFALTAS, so
' call order matters. DVAC and DPXP must be computed before DVIG, DVIG before DINCAP, the day
' totals and the listed provision concepts before 49, and TOTA, CHEQ and DEDU before REDO. Every
' routine catches its own exceptions and reports them in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports CYVAREX.CORE

Partial Public Class CLS_VELNENEX_CV
    Implements FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Unlike the other 65–69 routines, a nonzero Cap1 here is multiplied by
    ''' mTRABAJADOR.SueldoDiario rather than copied; Cap2 and Cap3 are still taken as amounts.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Only the first nonzero capture is used. For example, Cap1=3 with
                ' SueldoDiario=250 gives Total=750, and Cap1=0, Cap2=120, Cap3=80 gives Total=120.
                ' If all three are zero, Total keeps whatever value it already had.
                If .item("65C").Cap1 <> 0 Then
                    .item("65C").Total = .item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .item("65C").Cap2 <> 0 Then
                    .item("65C").Total = .item("65C").Cap2
                ElseIf .item("65C").Cap3 <> 0 Then
                    .item("65C").Total = .item("65C").Cap3
                End If
            End With

        Catch ex As Exception
            ' Any exception raised while reading or writing the items is shown with the routine
            ' name and swallowed, so the calling sequence goes on with whatever had already been
            ' written.
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The Total is the first nonzero of Cap1, Cap2 and Cap3, copied unchanged. When all three are
    ''' zero, Total is left untouched rather than reset. The same rule repeats for 65E through 65H,
    ''' 66A through 66C, 67, 68 and 69.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("65D").Cap1 <> 0 Then
                    .item("65D").Total = .item("65D").Cap1
                ElseIf .item("65D").Cap2 <> 0 Then
                    .item("65D").Total = .item("65D").Cap2
                ElseIf .item("65D").Cap3 <> 0 Then
                    .item("65D").Total = .item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 65E and follows the first-nonzero capture rule; the worker and period
    ''' arguments are not read.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("65E").Cap1 <> 0 Then
                    .item("65E").Total = .item("65E").Cap1
                ElseIf .item("65E").Cap2 <> 0 Then
                    .item("65E").Total = .item("65E").Cap2
                ElseIf .item("65E").Cap3 <> 0 Then
                    .item("65E").Total = .item("65E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 65F with the first-nonzero capture rule; an all-zero capture leaves the
    ''' previous Total in place.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("65F").Cap1 <> 0 Then
                    .item("65F").Total = .item("65F").Cap1
                ElseIf .item("65F").Cap2 <> 0 Then
                    .item("65F").Total = .item("65F").Cap2
                ElseIf .item("65F").Cap3 <> 0 Then
                    .item("65F").Total = .item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 65G with the first-nonzero capture rule.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("65G").Cap1 <> 0 Then
                    .item("65G").Total = .item("65G").Cap1
                ElseIf .item("65G").Cap2 <> 0 Then
                    .item("65G").Total = .item("65G").Cap2
                ElseIf .item("65G").Cap3 <> 0 Then
                    .item("65G").Total = .item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 65H with the first-nonzero capture rule.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("65H").Cap1 <> 0 Then
                    .item("65H").Total = .item("65H").Cap1
                ElseIf .item("65H").Cap2 <> 0 Then
                    .item("65H").Total = .item("65H").Cap2
                ElseIf .item("65H").Cap3 <> 0 Then
                    .item("65H").Total = .item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only Cap1 counts here, and only when the item is flagged Capturado. A captured item with
    ''' Cap1=0 gets Total=0 explicitly, while an uncaptured item keeps its prior Total.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("65I").Capturado Then
                    If .item("65I").Cap1 <> 0 Then
                        .item("65I").Total = .item("65I").Cap1
                    Else
                        ' Zeroing here clears any earlier Total once the item is captured, which
                        ' the Cap1/Cap2/Cap3 routines do not do.
                        .item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 65J using the same Capturado-gated Cap1 rule as 65I: captured yields Cap1 or
    ''' 0, uncaptured leaves Total unchanged.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("65J").Capturado Then
                    If .item("65J").Cap1 <> 0 Then
                        .item("65J").Total = .item("65J").Cap1
                    Else
                        .item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function
    '2016-01-24
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Works on item 66 using the same Capturado-gated Cap1 rule as 65I; the period, balance
        ' and annual collections are not read.
        Try
            With mCONCEPTOS
                If .item("66").Capturado Then
                    If .item("66").Cap1 <> 0 Then
                        .item("66").Total = .item("66").Cap1
                    Else
                        .item("66").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 66A with the first-nonzero Cap1/Cap2/Cap3 rule.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("66A").Cap1 <> 0 Then
                    .item("66A").Total = .item("66A").Cap1
                ElseIf .item("66A").Cap2 <> 0 Then
                    .item("66A").Total = .item("66A").Cap2
                ElseIf .item("66A").Cap3 <> 0 Then
                    .item("66A").Total = .item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on item 66B with the first-nonzero Cap1/Cap2/Cap3 rule.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("66B").Cap1 <> 0 Then
                    .item("66B").Total = .item("66B").Cap1
                ElseIf .item("66B").Cap2 <> 0 Then
                    .item("66B").Total = .item("66B").Cap2
                ElseIf .item("66B").Cap3 <> 0 Then
                    .item("66B").Total = .item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on item 66C with the first-nonzero Cap1/Cap2/Cap3 rule.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("66C").Cap1 <> 0 Then
                    .item("66C").Total = .item("66C").Cap1
                ElseIf .item("66C").Cap2 <> 0 Then
                    .item("66C").Total = .item("66C").Cap2
                ElseIf .item("66C").Cap3 <> 0 Then
                    .item("66C").Total = .item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 67 with the first-nonzero Cap1/Cap2/Cap3 rule; the mSALDOS argument is not
    ''' read.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .item("67").Cap1 <> 0 Then
                    .item("67").Total = .item("67").Cap1
                ElseIf .item("67").Cap2 <> 0 Then
                    .item("67").Total = .item("67").Cap2
                ElseIf .item("67").Cap3 <> 0 Then
                    .item("67").Total = .item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on item 68 with the first-nonzero Cap1/Cap2/Cap3 rule.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("68").Cap1 <> 0 Then
                    .item("68").Total = .item("68").Cap1
                ElseIf .item("68").Cap2 <> 0 Then
                    .item("68").Total = .item("68").Cap2
                ElseIf .item("68").Cap3 <> 0 Then
                    .item("68").Total = .item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on item 69 with the first-nonzero Cap1/Cap2/Cap3 rule.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("69").Cap1 <> 0 Then
                    .item("69").Total = .item("69").Cap1
                ElseIf .item("69").Cap2 <> 0 Then
                    .item("69").Total = .item("69").Cap2
                ElseIf .item("69").Cap3 <> 0 Then
                    .item("69").Total = .item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net amount to whole units and moves the fractional difference into REDO, adding
    ''' it to DEDU. TOTA or CHEQ must already hold the net, and DEDU its deduction sum, before this
    ''' runs. Running it twice would add REDO to DEDU a second time.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                Dim lImporte As Double
                Dim lRedondeo As Double

                ' TipoPago is trimmed and upper-cased before comparing, so EFECTIVO matches in any
                ' case and with surrounding spaces. Every other value rounds CHEQ instead of TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    lImporte = Math.Round(.Item("TOTA").Total, 0)
                    lRedondeo = (.Item("TOTA").Total - lImporte)

                    ' Re-rounding to two decimals removes floating-point residue. For example,
                    ' 1234.56 − 1235 gives about −0.4399999, which becomes −0.44.
                    lRedondeo = Math.Round(lRedondeo, 2)
                    .Item("REDO").Total = lRedondeo
                    .Item("TOTA").Total = lImporte
                    ' With TOTA=1234.56, this leaves TOTA=1235 and REDO=−0.44, and DEDU decreases
                    ' by 0.44. The rounded net and the adjusted deductions therefore move in
                    ' opposite directions by the same amount.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Same rounding as the EFECTIVO branch, but applied to CHEQ, so TOTA is left
                    ' unrounded here.
                    lImporte = Math.Round(.Item("CHEQ").Total, 0)
                    lRedondeo = (.Item("CHEQ").Total - lImporte)

                    lRedondeo = Math.Round(lRedondeo, 2)
                    .Item("REDO").Total = lRedondeo
                    .Item("CHEQ").Total = lImporte
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When DAGU is captured, Total becomes Cap1 even if Cap1 is zero. Otherwise Total is left as
    ''' it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("DAGU").Capturado Then
                    .item("DAGU").Total = .item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same capture-or-keep rule as DAGU, applied to DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .item("DPTU").Capturado Then
                    .item("DPTU").Total = .item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the provision concepts into 49, then splits it into an exempt part capped by a daily
    ''' rate times days and a taxable remainder. It requires DVIG, DVAC, DPEND, DPXP and every
    ''' concept named in gPARAMS02.ConceptosPrevisionSocial to be computed first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lExento As Double
        Try
            With mCONCEPTOS
                ' Because lDV is Integer and Option Strict is Off, a fractional day sum is
                ' converted with round-half-to-even; for example, 14.5 becomes 14.
                Dim lDV As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                Dim lImpPS As Double
                Dim lConceptoI


                ' AplicaUma must equal exactly SI to use UMA_Diario. Any other value, including
                ' lower case, selects SalarioMinimoDf. IIf reads both parameters regardless of the
                ' condition.
                lImpPS = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * lDV
                ' The cap is truncated to whole units. For example, a rate of 100.5 over 15 days
                ' gives 1507.5, which becomes 1507.
                lImpPS = Decimal.Truncate(lImpPS)

                Dim lConceptos = gPARAMS02.ConceptosPrevisionSocial
                For lBucle = 0 To lConceptos.Length - 1
                    lConceptoI = lConceptos(lBucle)
                    ' Totals are added onto 49's existing Total rather than replacing it, so a
                    ' second call would count the listed concepts again.
                    .Item("49").Total += .Item(lConceptoI).Total
                Next

                ' The exempt part is the smaller of the accumulated total and the cap. With a
                ' total of 2000 and a cap of 1507, EX49 is 1507; with a total of 800, all 800 is
                ' exempt.
                lExento = IIf(.Item("49").Total <= lImpPS, .Item("49").Total, lImpPS)
                .Item("EX49").Total = lExento
                .Item("EXEN").Total += .Item("EX49").Total
                ' Only the part above the cap goes to PGR1: 2000 − 1507 adds 493, while a total of
                ' 800 adds 0. EXEN accumulates the exempt part in the same way.
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                .Item("49").Exento = lExento
                ' Exento and Gravado on item 49 mirror EX49 and the PGR1 increment, so they always
                ' add back to 49's Total.
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured DVAC with nonzero Cap1 wins. A captured DVAC with Cap1=0 keeps its prior Total.
    ''' Uncaptured, it takes the worker's DiasVacaciones only when that value is positive, so zero
    ''' or negative days leave Total untouched.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lDiasVacaciones As Integer

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        lDiasVacaciones = mTRABAJADOR.DiasVacaciones
                        If lDiasVacaciones > 0 Then
                            .Item("DVAC").Total = lDiasVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ' 2017-11-21 Esta funcion es heredable Se modifica en el archivo de la organizacion donde se requiera
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Uses a captured Cap1 as is. Otherwise it counts rows of type PP in gdtAUSENTISMOSc for
        ' this worker within the cut window. The result is written to both Cap1 and Total, so
        ' later readers of Cap1 see the counted value.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lPeriodo = mPERIODO
                    Dim lPPdias As Integer = 0

                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        Dim lsWhere As String
                        Dim lDinf As Date
                        Dim lDsup As Date

                        ' A TipoCorteAusentismo of A uses the cut dates; any other value uses the
                        ' period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            lDinf = lPeriodo.FechaCorteInicial
                            lDsup = lPeriodo.FechaCorteFinal
                        Else
                            lDinf = lPeriodo.FechaInicial
                            lDsup = lPeriodo.FechaFinal
                        End If

                        ' If the last movement date falls inside the chosen window, counting
                        ' starts there, so earlier days in the window are skipped. For example, a
                        ' window of 1–15 with a movement on day 6 counts from 6 to 15.
                        If mTRABAJADOR.FechaUltimoMov >= lDinf And mTRABAJADOR.FechaUltimoMov <= lDsup Then
                            lDinf = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Builds a DataTable.Select filter on the worker key cve146, the date
                        ' column fha194 between the bounds and tipo PP. The dates are written as
                        ' dd/MM/yyyy text.
                        lsWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                       " and (" & _
                       "fha194>='" & Format(lDinf, "dd/MM/yyyy") & "' and " & _
                       "fha194<='" & Format(lDsup, "dd/MM/yyyy") & "'" & _
                       ") and (tipo ='PP')"

                        ' The day count is the number of matching rows; no row contents are read.
                        lPPdias = gdtAUSENTISMOSc.Select(lsWhere).Length

                        .Item("DPXP").Cap1 = lPPdias
                        .Item("DPXP").Total = lPPdias
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Must run after DVAC and DPXP, because the uncaptured value is DiasTrabajados minus their
    ''' Totals. For example, 15 − (3 + 2) gives 10.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVIG").Capturado Then
                        If .Item("DVIG").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        End If
                    Else
                        ' Captured with Cap1=0 falls through to the clamp with the previous Total
                        ' unchanged; only the uncaptured case recomputes.
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                    End If
                    ' Negative results become 0. For example, 2 − (3 + 2) = −3 is stored as 0. The
                    ' clamp applies to both the captured and the computed paths.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With



            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DAUS is always recomputed, with no captured override, as the sum of two row counts from
    ''' gdtFALTAS over the same worker and date range.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lsWhere As String
                    Dim lAusentismo01 As Integer = 0  'FALTAS
                    Dim lAusentismo02 As Integer = 0
                    Dim lDinf As Date
                    Dim lPeriodo = mPERIODO

                    ' The check uses the period's own dates and never starts before
                    ' FechaCorteInicial, and the count below always ends at FechaCorteFinal.
                    ' When the last movement falls outside that range, counting starts at
                    ' FechaCorteInicial.
                    If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And
                       mTRABAJADOR.FechaUltimoMov >= lPeriodo.FechaCorteInicial And
                       mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                        lDinf = mTRABAJADOR.FechaUltimoMov
                    Else
                        lDinf = lPeriodo.FechaCorteInicial
                    End If


                    'PRIMERO, FALTAS
                    '---------------------------------------------------------------------------------------------------
                    lsWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                    " and (" & _
                    "fha194>='" & Format(lDinf, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(lPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "'" & _
                    ") and (tipo='F' or tipo='S' or tipo='P')"
                    ' Counts rows of type F, S or P between lDinf and FechaCorteFinal, inclusive
                    ' at both ends.
                    lAusentismo01 = gdtFALTAS.Select(lsWhere).Length

                    'SEGUNDO, PRIMA DOMINICAL
                    '---------------------------------------------------------------------------------------------------
                    lsWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                  " and (" & _
                  "fha194>='" & Format(lDinf, "dd/MM/yyyy") & "' and " & _
                  "fha194<='" & Format(lPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "'" & _
                  ") and (tipo='O' or tipo='R')"

                    ' The second count covers types O and R over the same range. Both counts add
                    ' to one DAUS total, so a row of any of the five types counts as one day.
                    lAusentismo02 = gdtFALTAS.Select(lsWhere).Length
                    .Item("DAUS").Total = lAusentismo01 + lAusentismo02

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies DiasDescanso straight into DDESC.Total with no capture check, so any captured value
    ''' is overwritten.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Must run after DVIG, because when DINCAP is taken from capture it reduces DVIG.Total by
    ''' Cap1. No lower bound is applied to DVIG at this point.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '' 2017-02-16

        Try
            With mCONCEPTOS
                ' Or evaluates both sides. A nonzero Cap1 is used even when Capturado is false,
                ' and a captured zero still takes this branch, setting Total to 0.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' With DVIG=10 and Cap1=3, DVIG becomes 7.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    ' The worker's DiasIncapacidad is stored without changing DVIG, so only
                    ' captured incapacity days reduce the worked days here.
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
