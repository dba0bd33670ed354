' Computes payroll concept values for one worker: the deduction concepts 65B through 69, the REDO
' rounding concept, and the day counts that later formulas use. Every method reads and writes
' entries of the shared mCONCEPTOS collection, keyed by concept code, and writes its result into a
' concept's Total rather than returning it. Captured values (Cap1 to Cap3, Capturado) usually take
' priority, and otherwise values come from worker fields, the global gPARAMS02 parameters or the
' absence table. Several methods read Totals that others write, so the caller must run DIAS and
' DPXP before DVIG, DVIG before DAUS and DINCAP, the day concepts and the listed social-welfare
' concepts before 49, and must have TOTA, CHEQ and DEDU set before REDO. Every method catches any
' exception, shows it in a message box with the method name, and returns normally, so Totals
' written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Minetra.Genericas.CLS_Genericas

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

#Region "REGION DE QUINCENAS  065 - 069"

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        ' Takes the first nonzero capture in the order Cap1, Cap2, Cap3 as the Total. For example,
        ' Cap1 = 0, Cap2 = 150 and Cap3 = 80 give Total = 150. When all three are zero the Total
        ' is left unchanged, so it is not reset to zero.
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
            ' The error is only displayed and not rethrown, so the payroll run goes on with
            ' whatever Total 65B already held.
            MessageBox.Show("d_65B_GAFETES_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        ' Uses the same first-nonzero order as 65B, except that Cap1 is treated as a day count and
        ' Cap2 and Cap3 as ready amounts.
        Try

            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    ' Converts captured days into money at the worker's daily wage. For example,
                    ' Cap1 = 3 and SueldoDiario = 250 give Total = 750.
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    ' Cap2 and Cap3 are copied as they are, without multiplying by the wage, so
                    ' they must already be money amounts.
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Only zero is skipped, so a negative Cap1 such as -50 wins over a positive Cap2
                ' and becomes the Total.
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Cap2 is consulted only when Cap1 is exactly zero, and Cap3 only when both Cap1
                ' and Cap2 are zero.
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the same priority rule for concept 65F; a run with no captures keeps the
                ' Total the collection already carried.
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " + ex.Message)
        End Try
    End Function
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero rule for concept 65G, with no dependence on the worker or
                ' the period.
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " + ex.Message)
        End Try
    End Function
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero rule for concept 65H.
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    )
        ' Unlike the 65B-style methods, this one reads only Cap1 and acts only when the concept is
        ' flagged as captured.
        Try

            With mCONCEPTOS
                ' When 65I is not captured, the Total is left untouched. When it is captured, Cap2
                ' and Cap3 are ignored even if nonzero.
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        ' A capture with Cap1 = 0 clears any earlier Total to zero instead of
                        ' keeping it.
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    )
        Try

            With mCONCEPTOS
                ' Follows the same captured-only rule as 65I: Cap1 when nonzero, otherwise zero,
                ' and no change when 65J is not captured.
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " + ex.Message)
        End Try
    End Function
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero capture rule for concept 66A.
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero capture rule for concept 66B.
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero capture rule for concept 66C.
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " + ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Coleccion de conceptos</param>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    )
        Try

            With mCONCEPTOS
                ' Receives a balances collection like 65I and 65J, but the Total still comes only
                ' from the first nonzero capture of concept 67.
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " + ex.Message)
        End Try
    End Function
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero capture rule for concept 68.
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " + ex.Message)
        End Try
    End Function
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try

            With mCONCEPTOS
                ' Uses the first-nonzero capture rule for concept 69, the last of the deduction
                ' concepts in this group.
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " + ex.Message)
        End Try
    End Function

#End Region


#Region "REGION REDONDEOS"

    ''' <summary>
    '''    REDONDAO  DEL TOTAL DE SUELO.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                )
        ' Needs TOTA (cash pay) or CHEQ (cheque or transfer pay) and DEDU to hold their final
        ' values first, because the rounding difference is taken from one of them and added to
        ' DEDU.
        Try
            ' The payment type is trimmed and upper-cased before the comparison, so any value
            ' other than EFECTIVO, including an empty one, takes the cheque branch.
            With mCONCEPTOS
                ' si el pago es en efectivo se redondea el total
                ' si el pago  es en cheque o transferencia se redondea
                ' el monto del cheque.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' ..............  REDONDEO DEL TOTAL    .................
                    Dim mREDO As Double
                    Dim mTOTA As Double
                    ' Math.Round with no mode rounds halves to even. For example, 1234.50 becomes
                    ' 1234 and 1235.50 becomes 1236.
                    mTOTA = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is positive when rounding went down and negative when it went
                    ' up. For example, 1234.56 rounds to 1235 and gives -0.44.
                    mREDO = .Item("TOTA").Total - mTOTA
                    ' Rounding the difference to cents removes binary floating-point residue left
                    ' by the subtraction.
                    mREDO = Math.Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTA
                    ' Adding REDO to DEDU balances the change in net pay. With -0.44, DEDU drops
                    ' by 0.44 while TOTA grows by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' HACE EL REDONDEO DEL CHEQUE
                    ' ...................................................................
                    Dim mREDO As Double
                    Dim mCHEQ As Double
                    ' The same whole-unit rounding is applied to the cheque amount, leaving TOTA
                    ' as it was.
                    mCHEQ = Math.Round(.Item("CHEQ").Total, 0)
                    mREDO = .Item("CHEQ").Total - mCHEQ
                    mREDO = Math.Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("CHEQ").Total = mCHEQ
                    ' For example, CHEQ = 980.30 becomes 980, REDO becomes 0.30, and DEDU
                    ' increases by 0.30.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "REGION DE FORMULAS DE DIAS   060 - 065A"

    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try
            With mCONCEPTOS
                ' Only a captured value is used, so when the concept is not captured the Total of
                ' DAGU keeps its previous value.
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try
            With mCONCEPTOS
                ' Only a captured value is used, so an uncaptured DPTU keeps its previous Total.
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function


    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          )
        Try
            Dim mEX49 As Double
            Dim mCONCEPTO As Object
            Dim mMONTO_EXE As Double
            With mCONCEPTOS
                Dim mCONTA_DIAS As Integer
                ' Counts the days that qualify for the exemption: worked days, vacation days,
                ' DPEND and paternity days. All four Totals must be computed before this method
                ' runs.
                mCONTA_DIAS = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total
                ' calcula los dias que aplican para este concepto
                mMONTO_EXE = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mCONTA_DIAS
                ' Drops the cents from the ceiling. For example, a daily rate of 100.50 over 15
                ' days gives 1507.5, which becomes 1507.
                mMONTO_EXE = Decimal.Truncate(CDec(mMONTO_EXE)) ' trunca el monto

                ' OBTIENE EL TOTAL DE LOS CONCEPTOS DE PREVISION SOCIAL  '
                For Each mCONCEPTO In Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    ' Adds onto the Total that 49 already holds, so any amount present before the
                    ' call is included in the sum.
                    .Item("49").Total += .Item(mCONCEPTO).Total
                Next

                ' The exempt part is the smaller of the total and the ceiling. For example, a
                ' total of 2000 and a ceiling of 1507 give 1507.
                mEX49 = IIf(.Item("49").Total <= mMONTO_EXE, .Item("49").Total, mMONTO_EXE)
                .Item("EX49").Total = mEX49
                ' Adds the exempt part to the overall exempt total EXEN. The excess over the
                ' ceiling, 493 in the same example, is added to PGR1 on the next statement.
                .Item("EXEN").Total += .Item("EX49").Total
                ' agrega el excedente a asimilados
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                ' Exento and Gravado always add up to the 49 Total, matching the EX49 and PGR1
                ' split above.
                .Item("49").Exento = mEX49
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    '''<summary>
    ''' CALCULA EL NUMERO DE DIAS DE VACACIONES A PAGAR.
    ''' VACACIONES NORMALES O PRIMA VACACIONAL
    '''</summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          )
        ' The vacation day count is later read by c_DVIG_DIAS_TRABAJADOR_ and
        ' c_49_PREVISION_SOCIAL_.
        Try
            Dim mDIAS_PRIMA As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    ' SI YA FUE CAPTURADO
                    If .Item("DIAS").Capturado Then
                        ' A captured zero does not overwrite the Total, and the method still
                        ' exits, so the worker's vacation days are not consulted.
                        If .Item("DIAS").Cap1 <> 0 Then
                            .Item("DIAS").Total = .Item("DIAS").Cap1
                        End If
                        Exit Function
                    End If
                    ' An uncaptured concept falls back to the worker's vacation days.
                    mDIAS_PRIMA = mTRABAJADOR.DiasVacaciones
                    ' When there are zero or fewer vacation days, the Total keeps its prior value.
                    If mDIAS_PRIMA <= 0 Then Exit Function
                    .Item("DIAS").Total = mDIAS_PRIMA
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-leave days, either from the capture or from matching rows in the absence
    ''' table. It is Overridable, so a derived formula class can replace it.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                               ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                               )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mFHA_CORTE_INICIAL As Date
                        Dim mFHA_CORTE_FINAL As Date
                        Dim mCLAVE As String
                        Dim nDAX_ISAFp As Integer = 0
                        ' A captured value is copied as it is and the absence table is not
                        ' queried.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' DIAS DE FALTA.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ' When the cut type is A, absences are counted inside the period's
                                ' cut window; otherwise they are counted inside the period's own
                                ' start and end dates.
                                mFHA_CORTE_INICIAL = .FechaCorteInicial
                                mFHA_CORTE_FINAL = .FechaCorteFinal
                            Else
                                mFHA_CORTE_INICIAL = .FechaInicial
                                mFHA_CORTE_FINAL = .FechaFinal
                            End If

                            ' A last movement date inside the window moves the start to that date.
                            ' For example, a 1-to-15 window with a movement on the 6th counts from
                            ' the 6th on.
                            If mTRABAJADOR.FechaUltimoMov >= mFHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFHA_CORTE_FINAL Then
                                mFHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Builds a row filter for the worker's key, absence dates within the
                            ' window inclusive at both ends, and absence type PP. The dates are
                            ' written as dd/MM/yyyy text.
                            mCLAVE = "(cve146='" + mTRABAJADOR.Clave.Trim + _
                                                "') and (fha194>='" + Format(mFHA_CORTE_INICIAL, "dd/MM/yyyy") + "' and fha194<='" + Format(mFHA_CORTE_FINAL, "dd/MM/yyyy") + "') and (tipo ='PP')"
                            ' Each matching absence row counts as one day.
                            nDAX_ISAFp = MOD_TABLAS.gdtAUSENTISMOSc.Select(mCLAVE).Length
                            ' The count is stored in Cap1 as well as Total.
                            mCONCEPTOS.Item("DPXP").Cap1 = nDAX_ISAFp
                            mCONCEPTOS.Item("DPXP").Total = nDAX_ISAFp
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function


    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        ' Computes worked days and keeps the result at zero or above. DIAS and DPXP must already
        ' hold their Totals for this period.
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    ' A captured zero or any nonzero Cap1 is used as the Total directly, without
                    ' subtracting vacation or paternity days.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    ElseIf gPARAMS02.PagoConfianza Then
                        If (mTRAB.TipoTrabajador.Trim = "CA" Or mTRAB.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                            If mPERIODO.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                                ' Worked days minus vacation and paternity days. For example, 15 -
                                ' (3 + 2) = 10.
                                .Item("DVIG").Total = mTRAB.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                            Else
                                .Item("DVIG").Total = mTRAB.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                            End If
                        Else
                            .Item("DVIG").Total = mTRAB.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                        End If
                    Else
                        .Item("DVIG").Total = mTRAB.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                    End If

                    ' Negative results become zero. For example, 15 - (12 + 5) = -2 becomes 0.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            ' The worker's key is included in the message so the failing record can be found.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When DAUS is captured, the captured days are added on top of the worker's absence days, and
    ''' only the captured part is taken off DVIG, so DVIG must be computed first.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' SI LA AUSENCIA FUE CAPTURADO... NO BUSCAR LA AUSENCIA.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        ' For example, Cap1 = 2 and DiasAusentismo = 1 give DAUS = 3, while DVIG
                        ' goes from 10 to 8.
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        ' The zero floor from c_DVIG_DIAS_TRABAJADOR_ is not reapplied here, so
                        ' DVIG can drop below zero.
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        'CALCULO NORMAL...........
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Always overwritten from the worker's rest days. Captures are not consulted
                    ' and DVIG is not changed.
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function


    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' SI LA INCAPACIDAD FUE CAPTURADO... NO BUSCAR LA INCAPACIDAD.
                    If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                        ' A captured value replaces the worker's incapacity days instead of adding
                        ' to them, unlike DAUS.
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        ' The captured days are removed from DVIG with no zero floor. For example,
                        ' DVIG = 10 and Cap1 = 4 leave 6.
                        .Item("DVIG").Total -= .Item("DINCAP").Cap1
                    Else
                        ' The uncaptured path takes the worker's incapacity days and leaves DVIG
                        ' unchanged.
                        .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function

#End Region


End Class
