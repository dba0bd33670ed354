' Computes payroll concept totals for one worker and one period. It covers a group of capture-only
' deductions, an overdraft deduction, cash-payment rounding, day counts for absences, paternity
' leave, disability and maternity, and three provision pass-throughs. Each method takes the
' worker, the period and the concept collection, reads and writes Cap1, Cap2 and Total on items
' looked up by key, and assigns no return value, so every result lives only in the collection. The
' day-count methods read the global parameters in gPARAMS02 and the global tables gdtFALTAS,
' gdtAUSENTISMOSc and gdtINCAPACIDADES, so those must be loaded before they run. The rounding
' method reads the already computed TOTA and DEDU totals. All methods except the three provision
' delegates catch their own exceptions and show them in a message box instead of passing them on.
Partial Public Class CLS_CRYSTAL_CUN2

    Implements I_FORMULARIO

    ''' <summary>
    ''' Capture-only pattern shared by most deductions below. When the concept was captured, its
    ''' Total becomes the entered Cap1, so Cap1 = 350.00 gives Total = 350.00. When it was not
    ''' captured, Total is not touched and keeps whatever an earlier step put there.
    ''' </summary>
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception raised here is shown in a message box and swallowed, so the caller goes on
        ' with the remaining concepts.
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy of Cap1 into Total, for key 79.
    ''' </summary>
    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 80.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 81. An uncaptured 81 keeps its earlier Total.
    ''' </summary>
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 82.
    ''' </summary>
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 83.
    ''' </summary>
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 84.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 84A, which is a separate collection key from 84.
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 69.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 73.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the plain copies, concept 77 can be entered either as an hour count (Cap1) or as a
    ''' direct amount (Cap2), and its Total is always rebuilt from zero.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' The reset means an uncaptured concept, or one captured with both Cap1 and Cap2
                ' at zero, ends at 0 instead of keeping a stale Total.
                .Item("77").Total = 0

                If .Item("77").Capturado Then
                    ' Cap1 is an hour count priced at SueldoDiario / 8. For example, SueldoDiario
                    ' 400 and Cap1 3 gives 50 * 3 = 150.
                    If .Item("77").Cap1 <> 0 Then
                        .Item("77").Total = (oTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' A nonzero Cap2 is assigned second, so it replaces the hour-based result.
                    ' Cap1 3 with Cap2 200 ends at 200.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 85.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 87.
    ''' </summary>
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 90.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy, for key 91.
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 99 ignores Capturado and is recomputed on every call. Cap1 is overwritten with the
    ''' value GetSobreGiro returns for the trimmed worker key, the period's SecuenciaActual and the
    ''' period key, so any manually captured amount is discarded.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(oTRABAJADOR.Clave.Trim(), oPERIODO.SecuenciaActual, oPERIODO.Clave)
                ' Total mirrors the fetched Cap1, so both fields hold the same amount.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net total of a cash-paid worker to whole units and books the removed fraction as
    ''' concept REDO. It reads TOTA and DEDU, so their totals must already be computed when it is
    ''' called.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a worker whose TipoPago, trimmed and upper-cased, equals EFECTIVO is
                ' rounded. For anyone else REDO is left untouched and TOTA keeps its cents.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds half to even, so 1234.50 becomes 1234 while
                    ' 1235.50 becomes 1236.
                    Dim vTotal As Double = System.Math.Round(.Item("TOTA").Total, 0)
                    ' Resultado is the fraction removed. For TOTA 1234.56, vTotal is 1235 and
                    ' Resultado is -0.44; for 1234.30 it is +0.30. Rounding it to two places
                    ' clears floating-point residue left by the subtraction.
                    Dim Resultado As Double = .Item("TOTA").Total - vTotal
                    Resultado = System.Math.Round(Resultado, 2)
                    .Item("REDO").Total = Resultado
                    ' With the 1234.56 example, TOTA becomes 1235 and DEDU drops by 0.44. A second
                    ' call finds TOTA already whole, sets REDO to 0 and adds 0 to DEDU.
                    .Item("TOTA").Total = vTotal
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only copy for DAGU. When it is not captured, its Total is left as it was.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only copy for DPTU, with the same rule as DAGU.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the MOD_FUNCIONES routine of the same name, also passing the annual-concepts
    ''' collection mANUALES. There is no Try here, so any exception from the routine reaches the
    ''' caller.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function
    ''' <summary>
    ''' Same delegation pattern with mANUALES, for the PINFP provision routine.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function
    ''' <summary>
    ''' Same delegation pattern with mANUALES, for the SAR provision routine.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Sets DIASF to the number of recorded unjustified-absence rows for the worker inside the
    ''' period window, unless a value was captured. It is Overridable, so a derived class can
    ''' replace the counting rule.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vD As Integer = 0
                        ' A captured value always wins and no table lookup is done.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FIL As String
                            Dim ldFechaInicial As Date
                            Dim ldFechaFinal As Date
                            ' TipoCorteAusentismo A selects the period's cut-off dates
                            ' FechaCorteInicial and FechaCorteFinal; any other value uses
                            ' FechaInicial and FechaFinal. These dotted names resolve to mPERIODO,
                            ' the innermost With.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ldFechaInicial = .FechaCorteInicial
                                ldFechaFinal = .FechaCorteFinal
                            Else
                                ldFechaInicial = .FechaInicial
                                ldFechaFinal = .FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts on that date, so absences before it are not charged. For a
                            ' window from day 1 to day 15 with FechaUltimoMov on day 10, days 10
                            ' through 15 inclusive are counted.
                            If (mTRABAJADOR.FechaUltimoMov >= ldFechaInicial And mTRABAJADOR.FechaUltimoMov <= ldFechaFinal) Then
                                ldFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Builds a DataTable.Select expression. Single quotes in the worker
                            ' key are doubled so the string literal stays valid, dates are written
                            ' as dd/MM/yyyy, and only rows of type F match.
                            FIL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(ldFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row adds one, so two rows on the same date count as
                            ' two days. No rows gives 0.
                            vD = gdtFALTAS.Select(FIL).Length
                            ' For ClaveTipoNomina 1 the count is capped at 6, so 8 matching rows
                            ' become 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vD > 6 Then
                                vD = 6
                            End If
                            ' The computed count is written to Cap1 as well as Total, so Cap1
                            ' holds the same number a captured value would.
                            mCONCEPTOS.Item("DIASF").Cap1 = vD
                            mCONCEPTOS.Item("DIASF").Total = vD
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-permit rows of type PP from gdtAUSENTISMOSc into DPXP, unless a value was
    ''' captured. The window rules match DIASF.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vD As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim FIL As String
                            Dim ldFechaInicial As Date
                            Dim ldFechaFinal As Date
                            ' This method uses the absence cut-off setting TipoCorteAusentismo,
                            ' not the disability one.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ldFechaInicial = .FechaCorteInicial
                                ldFechaFinal = .FechaCorteFinal
                            Else
                                ldFechaInicial = .FechaInicial
                                ldFechaFinal = .FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= ldFechaInicial And mTRABAJADOR.FechaUltimoMov <= ldFechaFinal) Then
                                ldFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same filter shape as DIASF but on type PP. The count is stored
                            ' without any cap, so 10 rows give 10.
                            FIL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(ldFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            vD = gdtAUSENTISMOSc.Select(FIL).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = vD
                            mCONCEPTOS.Item("DPXP").Total = vD
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability rows with clasificacion E from gdtINCAPACIDADES into DINCAP, unless a
    ''' value was captured. The count is capped by category.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vD As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FIL As String
                            Dim ldFechaInicial As Date
                            Dim ldFechaFinal As Date
                            ' This method reads TipoCorteIncapacidades rather than the absence
                            ' setting, so disability and absence counts can use different windows.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                ldFechaInicial = .FechaCorteInicial
                                ldFechaFinal = .FechaCorteFinal
                            Else
                                ldFechaInicial = .FechaInicial
                                ldFechaFinal = .FechaFinal
                            End If

                            ' Counting starts at the last movement when that date falls within the
                            ' window, as in DIASF.
                            If (mTRABAJADOR.FechaUltimoMov >= ldFechaInicial And mTRABAJADOR.FechaUltimoMov <= ldFechaFinal) Then
                                ldFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            FIL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(ldFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(ldFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            vD = gdtINCAPACIDADES.Select(FIL).Length
                            ' When Categoria starts with S, the count is capped at 6.
                            If Mid(.Categoria, 1, 1) = "S" And vD > 6 Then
                                vD = 6
                            End If
                            ' When Categoria starts with Q, CategoriaFactor is C and PagoConfianza
                            ' is true, the count is capped at 15, so 20 rows become 15. Both caps
                            ' test the same first character, so at most one of them applies.
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vD > 15 Then
                                vD = 15
                            End If
                            ' As in the other counts, Cap1 and Total both receive the capped
                            ' value.
                            mCONCEPTOS.Item("DINCAP").Cap1 = vD
                            mCONCEPTOS.Item("DINCAP").Total = vD
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps, windows and caps as DINCAP, but counts clasificacion M rows into
    ''' DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vD As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FIL As String
                            Dim ldFechaInicial As Date
                            Dim ldFechaFinal As Date
                            ' The window comes from TipoCorteIncapacidades, as in DINCAP.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                ldFechaInicial = .FechaCorteInicial
                                ldFechaFinal = .FechaCorteFinal
                            Else
                                ldFechaInicial = .FechaInicial
                                ldFechaFinal = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= ldFechaInicial And mTRABAJADOR.FechaUltimoMov <= ldFechaFinal) Then
                                ldFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This filter differs from the DINCAP one only in requiring
                            ' clasificacion M.
                            FIL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(ldFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(ldFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            vD = gdtINCAPACIDADES.Select(FIL).Length
                            ' The S cap of 6 and the Q cap of 15 below apply exactly as in DINCAP.
                            If Mid(.Categoria, 1, 1) = "S" And vD > 6 Then
                                vD = 6
                            End If
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vD > 15 Then
                                vD = 15
                            End If
                            mCONCEPTOS.Item("DIASM").Cap1 = vD
                            mCONCEPTOS.Item("DIASM").Total = vD
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
