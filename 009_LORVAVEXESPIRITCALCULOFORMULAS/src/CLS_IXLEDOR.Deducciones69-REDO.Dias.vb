' Calculates payroll deductions, absence-day counts and cash rounding for one worker, as part of
' CLS_IXLEDOR. Each function takes the worker, the period and the concept collection, and writes
' results into concepts selected by key, mainly their Total and sometimes Cap1. Most deductions
' copy a captured amount from Cap1 into Total; the rest derive values from salary fields, a
' CLS_CONCEPTO lookup or row counts in global DataTables filtered by worker, date window and type.
' Some functions read totals that other concepts must already hold (DNOM, TOTA, DEDU), so the
' caller's order of calls matters. Exceptions are shown in a message box and swallowed, so the run
' continues with whatever totals had been set.
Imports LORVAVEX.ESPIRIT

Imports LORVAVEX.ESPIRIT.DATOS


Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO




    ''' <summary>
    ''' Union dues for one group of workers. A captured value wins outright. Otherwise only worker
    ''' types whose first two characters are "SM" are changed, and the company key picks the rule. A
    ''' type or company that matches no branch leaves Total as it was. The function returns no
    ''' value; results live in the collection.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Mid returns fewer characters when the trimmed type is shorter, so a
                    ' one-letter type such as "S" never matches "SM".
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                            ' Five percent of the daily salary for each unit in the DNOM total, so
                            ' DNOM must be computed before this runs. Example: SueldoDiario 500
                            ' and DNOM 15 give 500 × 0.05 × 15 = 375.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            ' Company 004 pays a flat 284 per run, whatever the salary or days.
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown with the function name as a prefix and is not rethrown. Any Total
            ' assigned before the failure stays in the collection.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Captured-copy pattern, shared by most deductions below: if the concept was captured, Cap1
    ''' becomes Total unchanged. If it was not captured, Total keeps its previous value and is not
    ''' reset to zero.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule, applied to key "78A" on its own, separately from "78".
    ''' </summary>
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Same captured-copy rule for key "80"; no salary or period data is used, though both are
    ''' passed in.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        Finally
        End Try
    End Function


    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Captured-copy rule for key "84A", separate from "84".
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        Finally
        End Try
    End Function
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        Finally
        End Try
    End Function
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Shares key "77" with d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the two runs later
    ''' decides the final Total.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Resetting first makes an uncaptured concept, or one captured with both values
                ' zero, end at 0 rather than keep an earlier amount.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Cap1 is treated as hours at one eighth of the daily salary each.
                        ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    If .Item("77").Cap2 <> 0 Then
                        ' Cap2 is taken as a direct amount. Because it is assigned after the
                        ' hourly figure, a nonzero Cap2 overrides whatever Cap1 produced.
                        .Item("77").Total = .Item("77").Cap2
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        Finally
        End Try
    End Function
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        Finally
        End Try
    End Function
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        Finally
        End Try
    End Function

    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Works on key "91" only, independently of d_90_DESC_ANTICIPO_NOMINA_ and its key "90".
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Unlike the copy functions, this ignores Capturado and recomputes every time.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The lookup is keyed by the trimmed worker key, the period's current sequence and
                ' the period key. Its result goes into Cap1 as well as Total, replacing any
                ' captured value.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Cash rounding, applied only when the trimmed payment type is "EFECTIVO" in any letter case.
    ''' It needs the final TOTA and DEDU totals, so it belongs after they are calculated.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim vTOTA As Double
                    Dim vREDO As Double
                    ' Math.Round with zero digits rounds halves to the even integer. For example,
                    ' 1234.5 gives 1234 and 1235.5 gives 1236.
                    vTOTA = Math.Round(.Item("TOTA").Total, 0)
                    vREDO = .Item("TOTA").Total - vTOTA
                    ' Rounding to two decimals strips the binary noise left by the subtraction.
                    ' Example: 1234.56 − 1235 yields roughly −0.4399999 before this line and −0.44
                    ' after.
                    vREDO = Math.Round(vREDO, 2)
                    .Item("REDO").Total = vREDO
                    .Item("TOTA").Total = vTOTA
                    ' The signed remainder is added to DEDU. TOTA 1234.40 becomes 1234 and adds
                    ' 0.40 to DEDU; TOTA 1234.56 becomes 1235 and lowers DEDU by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Captured-copy rule for the DAGU day count; there is no fallback calculation.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Captured-copy rule for the DPTU day count; an uncaptured concept is left unchanged.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days. A captured Cap1 wins. Otherwise the count is made only when
    ''' PagoVigencia is "NO"; under any other value DIASF is not touched.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vNUM_DIAS_FALTA As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vSQL As String
                        Dim fINI, fFIN As Date
                        ' TipoCorteAusentismo "A" selects the period's cut-off window. Any other
                        ' value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fINI = mPERIODO.FechaCorteInicial
                            fFIN = mPERIODO.FechaCorteFinal
                        Else
                            fINI = mPERIODO.FechaInicial
                            fFIN = mPERIODO.FechaFinal
                        End If
                        'ajust por fecha de baja
                        If mTRABAJADOR.FechaUltimoMov >= fINI And mTRABAJADOR.FechaUltimoMov <= fFIN Then fINI = mTRABAJADOR.FechaUltimoMov
                        ' Builds a DataTable.Select filter with both date bounds inclusive. The
                        ' start may already have moved to the worker's last movement date if that
                        ' date lies inside the window. Example: with a window from day 1 to day 15
                        ' and a last movement on day 10, only days 10 through 15 are counted.
                        ' Single quotes in the worker key are doubled so they stay inside the
                        ' string literal.
                        vSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fINI, "dd/MM/yyyy") & "' and fha194<='" & Format(fFIN, "dd/MM/yyyy") & "') and (tipo ='F')"
                        ' Each matching row counts as one absence day, so duplicate rows for the
                        ' same date count twice.
                        vNUM_DIAS_FALTA = gdtFALTAS.Select(vSQL).Length
                        ' For payroll type "1" the count is capped at 6. Example: 8 matching rows
                        ' store 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vNUM_DIAS_FALTA > 6 Then vNUM_DIAS_FALTA = 6
                        ' The count is written to Cap1 as well as Total, so later reads of Cap1
                        ' see the computed figure.
                        .Item("DIASF").Cap1 = vNUM_DIAS_FALTA
                        .Item("DIASF").Total = vNUM_DIAS_FALTA
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Paternity-leave days, counted like DIASF but without the PagoVigencia gate and without any
    ''' cap. The rows come from gdtAUSENTISMOSc with type "PP".
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vNUM_DIAS_PERM_PAT As Integer = 0
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim vSQL As String
                    Dim fINI, fFIN As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fINI = mPERIODO.FechaCorteInicial
                        fFIN = mPERIODO.FechaCorteFinal
                    Else
                        fINI = mPERIODO.FechaInicial
                        fFIN = mPERIODO.FechaFinal
                    End If
                    'ajust por fecha de baja
                    If mTRABAJADOR.FechaUltimoMov >= fINI And mTRABAJADOR.FechaUltimoMov <= fFIN Then fINI = mTRABAJADOR.FechaUltimoMov
                    vSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fINI, "dd/MM/yyyy") & "' and fha194<='" & Format(fFIN, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    ' The number of matching rows becomes the day count directly, so an empty
                    ' result stores 0 in both Cap1 and Total.
                    vNUM_DIAS_PERM_PAT = gdtAUSENTISMOSc.Select(vSQL).Length
                    .Item("DPXP").Cap1 = vNUM_DIAS_PERM_PAT
                    .Item("DPXP").Total = vNUM_DIAS_PERM_PAT
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' General-illness disability days. The count is gated by PagoVigencia and windowed by
    ''' TipoCorteIncapacidades instead of the absence cut-off setting. Rows come from
    ''' gdtINCAPACIDADES with type "I" and classification "E".
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vNUM_DIAS_INCAP As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vSQL As String
                        Dim fINI, fFIN As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fINI = mPERIODO.FechaCorteInicial
                            fFIN = mPERIODO.FechaCorteFinal
                        Else
                            fINI = mPERIODO.FechaInicial
                            fFIN = mPERIODO.FechaFinal
                        End If
                        'ajust por fecha de baja
                        If mTRABAJADOR.FechaUltimoMov >= fINI And mTRABAJADOR.FechaUltimoMov <= fFIN Then fINI = mTRABAJADOR.FechaUltimoMov
                        ' This table uses CLAVE_TRABAJADOR and FECHA as its key and date columns,
                        ' unlike the absence tables. The quoting and inclusive bounds are the
                        ' same.
                        vSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        vNUM_DIAS_INCAP = gdtINCAPACIDADES.Select(vSQL).Length
                        ' A period category starting with "S" caps the count at 6.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And vNUM_DIAS_INCAP > 6 Then vNUM_DIAS_INCAP = 6
                        ' A period category starting with "Q" caps the count at 15, but only for
                        ' workers whose CategoriaFactor is "C" while PagoConfianza is true.
                        ' Example: 20 rows give 15 for such a worker and stay 20 for anyone else.
                        ' And evaluates every operand, not short-circuiting.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vNUM_DIAS_INCAP > 15 Then vNUM_DIAS_INCAP = 15
                        .Item("DINCAP").Cap1 = vNUM_DIAS_INCAP
                        .Item("DINCAP").Total = vNUM_DIAS_INCAP
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        Finally
        End Try
    End Function
#Region "NUEVOS"
    ''' <summary>
    ''' Maternity disability days, computed exactly like DINCAP except that rows with classification
    ''' "M" are counted instead of "E".
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vNUM_DIAS_INCAP As Integer = 0
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vSQL As String
                        Dim fINI, fFIN As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fINI = mPERIODO.FechaCorteInicial
                            fFIN = mPERIODO.FechaCorteFinal
                        Else
                            fINI = mPERIODO.FechaInicial
                            fFIN = mPERIODO.FechaFinal
                        End If
                        'ajust por fecha de baja
                        If mTRABAJADOR.FechaUltimoMov >= fINI And mTRABAJADOR.FechaUltimoMov <= fFIN Then fINI = mTRABAJADOR.FechaUltimoMov
                        vSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        vNUM_DIAS_INCAP = gdtINCAPACIDADES.Select(vSQL).Length
                        ' Uses the same category caps as DINCAP: 6 for "S" periods, and 15 for "Q"
                        ' periods with a "C" worker while PagoConfianza is true.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And vNUM_DIAS_INCAP > 6 Then vNUM_DIAS_INCAP = 6
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vNUM_DIAS_INCAP > 15 Then vNUM_DIAS_INCAP = 15
                        .Item("DIASM").Cap1 = vNUM_DIAS_INCAP
                        .Item("DIASM").Total = vNUM_DIAS_INCAP
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        Finally
        End Try
    End Function

#End Region
End Class
