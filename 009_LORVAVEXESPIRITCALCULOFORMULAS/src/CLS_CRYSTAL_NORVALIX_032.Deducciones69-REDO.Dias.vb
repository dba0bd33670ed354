' Holds payroll formulas for deduction and day-count concepts. Each one receives a worker, a
' period and the concept collection, and writes its result into the Total (and sometimes Cap1) of
' a concept found by its code. Most formulas copy a manually captured amount (Cap1) into Total
' when the concept is marked Capturado. The day-count formulas instead count rows in global
' DataTables, filtered by worker key, a date window and a row type, and cap some counts. The
' rounding formula rewrites TOTA, REDO and DEDU, so it depends on those totals already being
' computed. Errors are shown in a message box and swallowed, and no formula sets a return value,
' so each returns Nothing.
Imports LORVAVEX.ESPIRIT.CORE
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.UTILS
Imports System.Math

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 77. A captured amount always wins. Otherwise only workers whose trimmed
    ''' TipoTrabajador starts with "SM" get a value, and it depends on the company key. Any other
    ''' type or company leaves Total as it was. The concept's Total is also written by
    ''' d_77_HrsNoLaboradas_ below, so the formula that runs later decides the final value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Mid(…, 1, 2) takes the first two characters; a one-character or empty type
                    ' simply fails the "SM" test.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        ' Keys are trimmed before comparing, so padded values such as "001 " still
                        ' match.
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' The result is 5% of the daily salary times the DNOM concept's Total,
                            ' which must already be computed. For example, SueldoDiario 400 and
                            ' DNOM 15 give 400 * 0.05 * 15 = 300.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' Company 004 gets a flat 284, whatever the salary or DNOM.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The exception is shown with the formula name as a prefix and is not rethrown. Any
            ' Total assigned before the failure stays in place, and the caller goes on as if the
            ' formula had finished.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through formula. When the concept is flagged as captured, the captured amount Cap1
    ''' becomes the Total; otherwise Total is left untouched, not reset to zero. The formulas for
    ''' 78A, 79, 80, 81, 82, 83, 84, 84A, 69, 73, 85, 86, 87, 90, 91, DAGU and DPTU follow the same
    ''' pattern.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept keys are strings, so "78A" is a separate item from "78".
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Concept 77 as hours not worked. Total is first reset to 0, so a run without a capture clears
    ''' any earlier value, including one set by d_77_CUOTA_SINDICAL_MUSICOS_.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is read as hours and priced at one eighth of the daily salary.
                            ' For example, SueldoDiario 400 and Cap1 3 give 50 * 3 = 150.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' Cap2 is checked after Cap1, so a nonzero Cap2 overrides the hour-based
                        ' amount. With Cap1 3 and Cap2 120 the Total is 120.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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


    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Always recomputes, with no Capturado check. Any Cap1 typed by hand is overwritten by the
    ''' value that CLS_CONCEPTO.GetSobreGiro returns for the trimmed worker key, the period's
    ''' current sequence and the period key.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                    ' Total mirrors Cap1, so both show the same looked-up amount afterwards.
                    mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds cash-paid net totals to whole units and moves the difference into REDO and DEDU. It
    ''' must run after TOTA and DEDU are final. Workers with any other pay type keep their exact
    ''' TOTA, and REDO is left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' UCase plus Trim makes the pay-type test ignore case and padding, so " efectivo"
                ' also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so a .50 midpoint goes to
                    ' the even whole number. For example, 1234.5 becomes 1234.
                    Dim tota As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is positive when TOTA rounds down and negative when it rounds
                    ' up. For example, 1234.56 gives a rounded value of 1235 and a difference of
                    ' -0.44.
                    Dim redo As Double = .Item("TOTA").Total - tota
                    ' Rounding to cents removes floating-point residue from the subtraction, such
                    ' as -0.4399999….
                    redo = Math.Round(redo, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = tota
                    ' The difference is added to DEDU, so in the example DEDU drops by 0.44 while
                    ' TOTA rises by 0.44. A second run finds TOTA already whole, sets REDO to 0
                    ' and adds nothing more to DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Counts unjustified absence days. A captured value always wins. Otherwise the count runs only
    ''' when gPARAMS02.PagoVigencia is "NO"; with any other setting, Total is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                ' Starts at 0, but it is only written back to the concept inside the counting
                ' branch.
                Dim hayAusentismos As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String, fecha_inicial As Date, fecha_final As Date
                            ' A TipoCorteAusentismo of "A" counts over the period's cutoff dates.
                            ' Any other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement date falls inside the window (bounds
                            ' inclusive), the window starts there. Absences before that movement
                            ' are then ignored. A movement on the final date leaves a one-day
                            ' window.
                            If (mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final) Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Builds a DataTable filter expression. Apostrophes in the worker key
                            ' are doubled so the quoted literal stays intact. Dates are written as
                            ' dd/MM/yyyy text, and only type 'F' rows match.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                     "(fha194>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_final, "dd/MM/yyyy") & "') and " &
                                     "(tipo ='F')"
                            ' Each matching row counts as one day, so two rows with the same date
                            ' count as two.
                            hayAusentismos = gdtFALTAS.Select(filtro).Length
                            ' Only payroll type "1" is capped. For example, 8 matching rows become
                            ' 6 for type "1" but stay 8 for type "2".
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And hayAusentismos > 6 Then
                                hayAusentismos = 6
                            End If
                            ' The count is also stored in Cap1, so Cap1 and Total agree after an
                            ' automatic calculation.
                            mCONCEPTOS.Item("DIASF").Cap1 = hayAusentismos
                            mCONCEPTOS.Item("DIASF").Total = hayAusentismos
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-permit days from gdtAUSENTISMOSc rows of type 'PP'. Unlike the absence and
    ''' incapacity counts, this one runs whenever the concept is not captured, whatever PagoVigencia
    ''' says, and the count is never capped.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim hayAusentismos As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim filtro As String, fecha_inicial As Date, fecha_final As Date
                            ' Uses the same absence cutoff parameter and last-movement adjustment
                            ' as c_DIASF_DiasFaltaInjustificada.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final) Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                     "(fha194>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_final, "dd/MM/yyyy") & "') and " &
                                     "(tipo ='PP')"
                            hayAusentismos = gdtAUSENTISMOSc.Select(filtro).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = hayAusentismos
                            mCONCEPTOS.Item("DPXP").Total = hayAusentismos
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES: rows of type 'I' with
    ''' classification 'E' in the date window. A captured value wins, and the automatic count runs
    ''' only when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim hayIncapacidades As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String, fecha_inicial As Date, fecha_final As Date
                            ' The window comes from TipoCorteIncapacidades, not the absence cutoff
                            ' setting, so incapacities and absences can use different date ranges.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final) Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This table uses the column names CLAVE_TRABAJADOR and FECHA, unlike
                            ' the cve146/fha194 columns of the absence tables.
                            filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                     "(FECHA>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha_final, "dd/MM/yyyy") & "') and " &
                                     "(tipo ='I') and (clasificacion = 'E')"
                            hayIncapacidades = gdtINCAPACIDADES.Select(filtro).Length
                            ' Periods whose category starts with "S" cap the count at 6. An empty
                            ' category matches neither this rule nor the "Q" rule, so it stays
                            ' uncapped.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And hayIncapacidades > 6 Then
                                hayIncapacidades = 6
                            End If
                            ' The cap of 15 applies only when all of these hold: the category
                            ' starts with "Q", the worker's CategoriaFactor is "C", and
                            ' PagoConfianza is true. For example, 18 rows give 15 under those
                            ' conditions, or 18 if PagoConfianza is false. "And" evaluates every
                            ' operand.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And
                                mTRABAJADOR.CategoriaFactor = "C" And
                                gPARAMS02.PagoConfianza And
                        hayIncapacidades > 15 Then
                                hayIncapacidades = 15
                            End If
                            mCONCEPTOS.Item("DINCAP").Cap1 = hayIncapacidades
                            mCONCEPTOS.Item("DINCAP").Total = hayIncapacidades
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity days, counted exactly as in c_DINCAP_DiasIncapacidadEG but for
    ''' classification 'M'. It has its own copies of the 6 and 15 limits, so changing one method
    ''' leaves the other as it is.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim hayIncapacidades As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim filtro As String, fecha_inicial As Date, fecha_final As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final) Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                     "(FECHA>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha_final, "dd/MM/yyyy") & "') and " &
                                     "(tipo ='I') and (clasificacion = 'M')"
                            hayIncapacidades = gdtINCAPACIDADES.Select(filtro).Length
                            ' With an "S" category, a maternity count of 7 or more becomes 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And hayIncapacidades > 6 Then
                                hayIncapacidades = 6
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And
                                mTRABAJADOR.CategoriaFactor = "C" And
                                gPARAMS02.PagoConfianza And
                        hayIncapacidades > 15 Then
                                hayIncapacidades = 15
                            End If
                            mCONCEPTOS.Item("DIASM").Cap1 = hayIncapacidades
                            ' As in the other counts, Cap1 and Total are written together. A later
                            ' run still recalculates unless the concept is flagged as captured.
                            mCONCEPTOS.Item("DIASM").Total = hayIncapacidades
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
