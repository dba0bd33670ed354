' Computes payroll concepts for one worker and period by writing Total, and sometimes Cap1, on
' entries of the concept collection, each looked up by its string code. Most deductions copy a
' manually captured amount into Total when the concept is flagged Capturado. The day-count
' concepts either take the captured value or count matching rows in global DataTables. Those rows
' must fall in a date window chosen by global parameters and can be narrowed by the worker's last
' movement date; some counts are then capped. The cash rounding step reads TOTA and DEDU, so it
' has to run after those totals exist. Every method catches its own exceptions and shows them in a
' MessageBox instead of letting them propagate.
Imports System.Windows.Forms

Imports CapaNegocio
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Copies the captured amount Cap1 into Total only when concept 80 is flagged Capturado.
    ''' Otherwise Total keeps whatever it already held, because nothing here clears it. The worker
    ''' and period arguments are not read. Like the other methods, it has no return type or Return
    ''' statement, so it returns Nothing, and callers get no signal when the catch block fires.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 81 follows the same rule: Total becomes Cap1 only when Capturado is set, with no
    ''' reset otherwise.
    ''' </summary>
    Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 82 passes the captured amount through unchanged. Cap1 is not checked for sign or
    ''' range before it becomes Total.
    ''' </summary>
    Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 83 uses the same captured-amount copy as concept 82.
    ''' </summary>
    Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 84 copies Cap1 to Total under the Capturado guard; a concept that was never captured
    ''' keeps its previous Total.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' As the code "84A" shows, concept keys are strings, not numbers. This concept's captured Cap1
    ''' becomes its Total under the same Capturado guard.
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 applies the same captured-amount copy. The worker and period are passed only to
    ''' keep the common signature.
    ''' </summary>
    Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 copies Cap1 to Total when captured and otherwise leaves Total as it was.
    ''' </summary>
    Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the plain captured deductions, concept 77 can derive its amount from hours using the
    ''' worker's daily salary. It also clears Total first, so an uncaptured concept always ends at
    ''' zero.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Resetting before the checks means a run where Capturado is off, or where
                    ' both Cap1 and Cap2 are zero, leaves Total at 0 rather than at a stale value.
                    mCONCEPTOS.Item("77").Total = 0

                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as hours, with the daily salary split over 8 hours. For
                        ' example, SueldoDiario 400 with Cap1 = 3 gives 400 / 8 * 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' This check runs second, so a nonzero Cap2 replaces any hour-based amount
                        ' from Cap1 and is taken as a direct amount.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 85 copies the captured Cap1 into Total only when Capturado is set.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 86 uses the same captured-amount rule as concept 85.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 87 copies Cap1 to Total under the Capturado guard, with no other input.
    ''' </summary>
    Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 90 passes the captured amount straight into Total.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 91 follows the same pattern as concept 90, keyed by "91".
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The overdraft concept ignores Capturado and is always recomputed. Each call overwrites both
    ''' Cap1 and Total with the value from the lookup below, so a hand-entered value does not
    ''' survive.
    ''' </summary>
    Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The lookup is keyed by the trimmed worker key plus the period's current sequence
                ' and period key. Its result is stored in Cap1 so that later readers of Cap1 see
                ' the same figure as Total.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay of cash-paid workers to whole units and books the difference as concept
    ''' REDO, adding it to the DEDU total. Workers paid any other way leave REDO, TOTA and DEDU
    ''' unchanged.
    ''' </summary>
    Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The payment type is trimmed and upper-cased before the comparison, so "efectivo
                ' " also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero decimals uses the default midpoint-to-even rule. For
                    ' example, 1234.56 becomes 1235, while 1234.5 becomes 1234 and 1235.5 becomes
                    ' 1236.
                    Dim A1 = Math.Round(.Item("TOTA").Total, 0)
                    ' The residual is the original total minus the rounded one. For example,
                    ' 1234.56 - 1235 = -0.44 and 1234.40 - 1234 = 0.40. It is then rounded to 2
                    ' decimals to drop floating-point noise.
                    Dim A2 = .Item("TOTA").Total - A1
                    A2 = Math.Round(A2, 2)
                    .Item("REDO").Total = A2
                    .Item("TOTA").Total = A1
                    ' DEDU goes up by the residual, which can be negative. With TOTA at 1234.56,
                    ' DEDU falls by 0.44 while TOTA becomes 1235, so the rounding is reflected on
                    ' the deduction side.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAGU copies the captured day count into Total when Capturado is set; nothing is computed
    ''' otherwise.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' DPTU follows the same captured-only rule as DAGU.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Counts unjustified absence days. A captured value wins. Otherwise the days are counted from
    ''' gdtFALTAS, but only when PagoVigencia is "NO"; in any other case Total is left untouched.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mValor As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        Dim mcriterio As String
                        Dim mFechaI As Date
                        Dim mFechaF As Date

                        ' Parameter value "A" selects the period's cutoff dates as the window. Any
                        ' other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaI = mPERIODO.FechaCorteInicial
                            mFechaF = mPERIODO.FechaCorteFinal
                        Else
                            mFechaI = mPERIODO.FechaInicial
                            mFechaF = mPERIODO.FechaFinal
                        End If
                        With mTRABAJADOR
                            ' If the worker's last movement date falls inside the window, the
                            ' window starts at that date. For example, a window of 01/03–15/03
                            ' with a movement on 10/03 counts only 10/03–15/03, so earlier
                            ' absences are ignored.
                            If .FechaUltimoMov >= mFechaI And .FechaUltimoMov <= mFechaF Then
                                mFechaI = .FechaUltimoMov
                            End If
                        End With

                        ' The filter string for DataTable.Select matches the trimmed worker key,
                        ' an inclusive date range with both ends written as dd/MM/yyyy literals,
                        ' and absence type 'F'.
                        mcriterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='F')"

                        ' Each matching row counts as one day, so two rows for the same date would
                        ' count as two.
                        Dim mTotalRow = gdtFALTAS.Select(mcriterio)
                        mValor = mTotalRow.Length

                        ' For payroll type "1" the count is capped at 6. For example, 8 matching
                        ' rows give 6; any other payroll type keeps the raw count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mValor > 6 Then mValor = 6

                        ' The computed count is written to both Cap1 and Total, so later formulas
                        ' that read Cap1 see the same day count.
                        .Item("DIASF").Cap1 = mValor
                        .Item("DIASF").Total = mValor
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days from gdtAUSENTISMOSc with type 'PP'. Unlike the other day
    ''' counts, it has no PagoVigencia condition and no cap, so it recomputes whenever the concept
    ''' is not captured.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mValor As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        Dim mcriterio As String
                        Dim mFechaI As Date
                        Dim mFechaF As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaI = mPERIODO.FechaCorteInicial
                            mFechaF = mPERIODO.FechaCorteFinal
                        Else
                            mFechaI = mPERIODO.FechaInicial
                            mFechaF = mPERIODO.FechaFinal
                        End If

                        With mTRABAJADOR
                            If .FechaUltimoMov >= mFechaI And .FechaUltimoMov <= mFechaF Then mFechaI = .FechaUltimoMov
                        End With

                        mcriterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and " &
                                "(tipo ='PP')"

                        ' The window and last-movement adjustment match the absence count above.
                        ' Only the table and type code differ, and the number of rows found is
                        ' used as is.
                        Dim mTotalRow = gdtAUSENTISMOSc.Select(mcriterio)
                        mValor = mTotalRow.Length
                        .Item("DPXP").Cap1 = mValor
                        .Item("DPXP").Total = mValor
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness disability days from gdtINCAPACIDADES, whose columns are
    ''' CLAVE_TRABAJADOR and FECHA rather than the absence tables' cve146 and fha194. It runs only
    ''' when the concept is not captured and PagoVigencia is "NO".
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mValor As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        Dim mcriterio As String
                        Dim mFechaI As Date
                        Dim mFechaF As Date

                        ' Disability counts choose their window with TipoCorteIncapacidades, a
                        ' parameter separate from the one used for absences.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaI = mPERIODO.FechaCorteInicial
                            mFechaF = mPERIODO.FechaCorteFinal
                        Else
                            mFechaI = mPERIODO.FechaInicial
                            mFechaF = mPERIODO.FechaFinal
                        End If

                        With mTRABAJADOR
                            If .FechaUltimoMov >= mFechaI And .FechaUltimoMov <= mFechaF Then mFechaI = .FechaUltimoMov
                        End With

                        ' Rows must have type 'I' and classification 'E'; the maternity and
                        ' work-risk counts below differ only in this classification letter.
                        mcriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(FECHA>='" & Format(mFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaF, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='I') and (clasificacion = 'E')"

                        Dim mTotalRow = gdtINCAPACIDADES.Select(mcriterio)
                        mValor = mTotalRow.Length

                        ' A period whose category starts with "S" caps the count at 6.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mValor > 6 Then mValor = 6
                        ' For a "Q" period, the cap is 15, but only for a worker with
                        ' CategoriaFactor "C" and only when PagoConfianza is on. For example, 17
                        ' rows give 15 for such a worker and stay 17 for any other.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mValor > 15 Then mValor = 15

                        .Item("DINCAP").Cap1 = mValor
                        .Item("DINCAP").Total = mValor
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Maternity disability uses the same window, clipping and caps as the general-illness count,
    ''' with classification 'M'.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mValor As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASM").Capturado Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        Dim mcriterio As String
                        Dim mFechaI As Date
                        Dim mFechaF As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaI = mPERIODO.FechaCorteInicial
                            mFechaF = mPERIODO.FechaCorteFinal
                        Else
                            mFechaI = mPERIODO.FechaInicial
                            mFechaF = mPERIODO.FechaFinal
                        End If

                        With mTRABAJADOR
                            If .FechaUltimoMov >= mFechaI And .FechaUltimoMov <= mFechaF Then mFechaI = .FechaUltimoMov
                        End With

                        mcriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(FECHA>='" & Format(mFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaF, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='I') and (clasificacion = 'M')"

                        Dim mTotalRow = gdtINCAPACIDADES.Select(mcriterio)
                        mValor = mTotalRow.Length
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mValor > 6 Then mValor = 6
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mValor > 15 Then mValor = 15

                        .Item("DIASM").Cap1 = mValor
                        .Item("DIASM").Total = mValor
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk disability repeats the same logic with classification 'T', writing the capped
    ''' count to Cap1 and Total of DIAST.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mValor As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIAST").Capturado Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        Dim mcriterio As String
                        Dim mFechaI As Date
                        Dim mFechaF As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaI = mPERIODO.FechaCorteInicial
                            mFechaF = mPERIODO.FechaCorteFinal
                        Else
                            mFechaI = mPERIODO.FechaInicial
                            mFechaF = mPERIODO.FechaFinal
                        End If

                        With mTRABAJADOR
                            If .FechaUltimoMov >= mFechaI And .FechaUltimoMov <= mFechaF Then mFechaI = .FechaUltimoMov
                        End With

                        mcriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(FECHA>='" & Format(mFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaF, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='I') and (clasificacion = 'T')"

                        Dim mTotalRow = gdtINCAPACIDADES.Select(mcriterio)
                        mValor = mTotalRow.Length
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mValor > 6 Then mValor = 6
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mValor > 15 Then mValor = 15

                        .Item("DIAST").Cap1 = mValor
                        .Item("DIAST").Total = mValor
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts solidarity-leave days from gdtFALTAS with type 'O', using the same window,
    ''' last-movement clipping and PagoVigencia condition as the unjustified absence count.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mValor As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASO").Capturado Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then

                        Dim mcriterio As String
                        Dim mFechaI As Date
                        Dim mFechaF As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaI = mPERIODO.FechaCorteInicial
                            mFechaF = mPERIODO.FechaCorteFinal
                        Else
                            mFechaI = mPERIODO.FechaInicial
                            mFechaF = mPERIODO.FechaFinal
                        End If

                        With mTRABAJADOR
                            If .FechaUltimoMov >= mFechaI And .FechaUltimoMov <= mFechaF Then
                                mFechaI = .FechaUltimoMov
                            End If
                        End With

                        mcriterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='O')"

                        Dim mTotalRow = gdtFALTAS.Select(mcriterio)
                        mValor = mTotalRow.Length

                        ' As with unjustified absences, payroll type "1" caps the count at 6 and
                        ' other types keep the raw number of rows.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mValor > 6 Then mValor = 6

                        .Item("DIASO").Cap1 = mValor
                        .Item("DIASO").Total = mValor

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

End Class
