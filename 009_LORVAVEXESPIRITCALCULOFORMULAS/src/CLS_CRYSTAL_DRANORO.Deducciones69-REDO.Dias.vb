' Payroll formulas for a set of deduction concepts and day-count concepts, each working on one
' worker and one period. Every method reads and writes entries of the shared concept collection by
' key, mainly their Capturado flag and their Cap1, Cap2 and Total values. Most methods only copy a
' manually captured Cap1 into Total, while a few compute: union dues and unpaid hours from the
' daily salary, an overdraft amount fetched per worker and period, cash rounding of the net total,
' and absence or incapacity days counted from global DataTables over a date window. Some formulas
' read totals set by other concepts (DNOM, TOTA, DEDU), so those must be computed first. Each
' method catches its own exceptions and shows them in a message box, so a failing formula leaves
' its totals as they were and the caller carries on.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCTIONS
Imports LORVAVEX.ESPIRIT.MOD_PROCESA_14122022


Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 77 from the worker type and company key, unless a value was captured by
    ''' hand. Only workers whose trimmed type starts with "SM" get a computed amount.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                ' A captured concept always wins: Cap1 becomes Total and no formula runs.
                If (.Item("77").Capturado) Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    'CUOTA SINDICAL
                    If (Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM") Then
                        ' For companies 001 and 002 the due is 5% of the daily salary times the
                        ' DNOM total, which must already be computed for this worker. For example,
                        ' a daily salary of 500 with DNOM at 7 gives 500 × 0.05 × 7 = 175.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                            .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                        End If
                        ' Company 004 gets a fixed amount instead. Any other company, or any
                        ' worker type not starting with "SM", leaves Total as it was, because
                        ' nothing here resets it to zero.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is reported with the method name and then swallowed, so payroll processing
            ' continues with whatever Total held before the failure.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS

                ' This concept has no formula. If it was not captured, Total is left as the
                ' collection already holds it.
                If (.Item("78").Capturado) Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS

                If (.Item("78A").Capturado) Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pass-through concept: the captured Cap1 is the amount. The same pattern repeats for concepts
    ''' 80 through 84A below.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("79").Capturado) Then
                    .Item("79").Total = .Item("79").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("80").Capturado) Then
                    .Item("80").Total = .Item("80").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("81").Capturado) Then
                    .Item("81").Total = .Item("81").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("82").Capturado) Then
                    .Item("82").Total = .Item("82").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("83").Capturado) Then
                    .Item("83").Total = .Item("83").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("84").Capturado) Then
                    .Item("84").Total = .Item("84").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-only rule as the neighbouring deductions. Nothing here reads the
    ''' worker or the period.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        'trabajador san francisco musicos
        '------------------------------------------------------------
        Try
            With mCONCEPTOS
                If (.Item("84A").Capturado) Then
                    .Item("84A").Total = .Item("84A").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 69 and 73 are driven only by capture. A non-captured concept keeps its prior Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("69").Capturado) Then
                    .Item("69").Total = .Item("69").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("73").Capturado) Then
                    .Item("73").Total = .Item("73").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept 77, so whichever of the two concept-77 methods runs last decides the
    ''' stored Total. This one turns captured hours, or a captured amount, into a deduction.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Clearing Total first means that a concept which was not captured, or was
                ' captured with both values at zero, ends at 0 and not at a stale amount.
                .Item("77").Total = 0
                If (.Item("77").Capturado) Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Cap1 holds hours, priced at one eighth of the daily salary each. For
                        ' example, a daily salary of 400 with 3 hours gives 400 / 8 × 3 = 150.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' When Cap2 is non-zero it is taken as a direct amount and overrides the hours
                    ' result. For example, Cap1 = 3 and Cap2 = 200 give a Total of 200.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 85, 86, 87, 90 and 91 follow the capture-only rule: Total equals Cap1 when captured
    ''' and is untouched otherwise.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("85").Capturado) Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("86").Capturado) Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("87").Capturado) Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("90").Capturado) Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("91").Capturado) Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the capture-driven concepts, this one ignores Capturado and always fetches its
    ''' amount.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The amount is looked up by the trimmed worker key, the period's current sequence
                ' and the period key. Cap1 is overwritten on each run, so any value typed in by
                ' hand is replaced.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total of cash-paid workers to whole units and books the cents removed as the
    ''' REDO deduction. It must run after TOTA and DEDU are final.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison ignores case and surrounding spaces. Any other payment type skips
                ' rounding, so REDO is not written at all.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with 0 digits uses the .NET default to-even rule at exact halves,
                    ' so 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim dblTota As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the original total minus the rounded total, so it can be negative.
                    ' For example, 1234.56 rounds to 1235, giving a REDO of -0.44, while 1234.40
                    ' rounds to 1234, giving 0.40.
                    Dim dblRedo As Double = .Item("TOTA").Total - dblTota
                    ' The second rounding removes floating-point noise from the subtraction,
                    ' keeping REDO at exactly two decimals.
                    dblRedo = Math.Round(dblRedo, 2)
                    .Item("REDO").Total = dblRedo
                    .Item("TOTA").Total = dblTota
                    ' The amount removed from TOTA is added to DEDU, so TOTA falls by exactly what
                    ' DEDU rises. With REDO at -0.44, DEDU drops by 0.44 while TOTA goes up by
                    ' 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day concepts DAGU and DPTU have no formula here. They take their value only from capture.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("DAGU").Capturado) Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("DPTU").Capturado) Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for the worker, unless the count was captured. Each matching
    ''' row in gdtFALTAS counts as one day.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------- 
        'DIAS DE AUSENTISMOS I----INJUSTIFICADOS
        '---------------------------------------------------------------------
        Try
            With mCONCEPTOS
                Dim intReg As Integer = 0
                Dim strFiltro As String

                If (.Item("DIASF").Capturado) Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' The count is computed only when gPARAMS02.PagoVigencia is "NO". Otherwise
                    ' DIASF is left unchanged, neither counted nor reset.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim dteErrorADDFechaInicial As Date
                        Dim dteErrorADDFechaFinal As Date
                        ' Cut type "A" counts absences between the period's cut dates. Any other
                        ' value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dteErrorADDFechaInicial = mPERIODO.FechaCorteInicial
                            dteErrorADDFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            dteErrorADDFechaInicial = mPERIODO.FechaInicial
                            dteErrorADDFechaFinal = mPERIODO.FechaFinal
                        End If
                        ' If the worker's last movement falls inside the window, counting starts
                        ' on that date, so absences before it are not counted. For example, a
                        ' window from 01/03 to 15/03 with a last movement on 05/03 counts only
                        ' from 05/03 to 15/03.
                        If mTRABAJADOR.FechaUltimoMov >= dteErrorADDFechaInicial And mTRABAJADOR.FechaUltimoMov <= dteErrorADDFechaFinal Then
                            dteErrorADDFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Apostrophes in the worker key are doubled so that the DataTable filter
                        ' string stays a valid quoted literal. The dates are inserted as
                        ' dd/MM/yyyy text, and only rows of type 'F' are counted.
                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(fha194>='" & Format(dteErrorADDFechaInicial, "dd/MM/yyyy") & "' and " &
                                "fha194<='" & Format(dteErrorADDFechaFinal, "dd/MM/yyyy") & "') and " &
                                "(tipo ='F')"

                        intReg = gdtFALTAS.Select(strFiltro).Length
                        ' For payroll type "1" the count is capped at 6. For example, 8 matching
                        ' rows store 6, and other payroll types keep the full count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intReg > 6 Then intReg = 6
                        ' Cap1 and Total both get the computed count, so later formulas can read
                        ' either one.
                        .Item("DIASF").Cap1 = intReg
                        .Item("DIASF").Total = intReg
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity-leave days from gdtAUSENTISMOSc, using rows of type 'PP'. Unlike the other
    ''' day counts here, it does not check PagoVigencia and applies no cap.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim intReg As Integer = 0
                Dim strFiltro As String

                If (.Item("DPXP").Capturado) Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim dteErrorADDFechaInicial As Date
                    Dim dteErrorADDFechaFinal As Date
                    ' The same window rule as for unjustified absences: absence cut dates when the
                    ' cut type is "A", period dates otherwise. The start moves up to the last
                    ' movement date when that date lies inside the window.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dteErrorADDFechaInicial = mPERIODO.FechaCorteInicial
                        dteErrorADDFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        dteErrorADDFechaInicial = mPERIODO.FechaInicial
                        dteErrorADDFechaFinal = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= dteErrorADDFechaInicial And mTRABAJADOR.FechaUltimoMov <= dteErrorADDFechaFinal Then
                        dteErrorADDFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(dteErrorADDFechaInicial, "dd/MM/yyyy") & "' and " &
                            "fha194<='" & Format(dteErrorADDFechaFinal, "dd/MM/yyyy") & "') and " &
                            "(tipo ='PP')"

                    intReg = gdtAUSENTISMOSc.Select(strFiltro).Length
                    .Item("DPXP").Cap1 = intReg
                    .Item("DPXP").Total = intReg

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES, whose column names differ from
    ''' the absence tables. Its window follows TipoCorteIncapacidades, not the absence cut type.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------- 
        'DIAS DE INCAPACIAD ENFERMEDAD GENEERAL
        '---------------------------------------------------------------------
        Try
            With mCONCEPTOS
                Dim intReg As Integer = 0
                Dim strFiltro As String

                If (.Item("DINCAP").Capturado) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim dteErrorADDFechaInicial As Date
                        Dim dteErrorADDFechaFinal As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dteErrorADDFechaInicial = mPERIODO.FechaCorteInicial
                            dteErrorADDFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            dteErrorADDFechaInicial = mPERIODO.FechaInicial
                            dteErrorADDFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dteErrorADDFechaInicial And mTRABAJADOR.FechaUltimoMov <= dteErrorADDFechaFinal Then
                            dteErrorADDFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only rows of type 'I' with classification 'E' match. The worker key has
                        ' apostrophes doubled as in the other filters.
                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(FECHA>='" & Format(dteErrorADDFechaInicial, "dd/MM/yyyy") & "' and " &
                                "FECHA<='" & Format(dteErrorADDFechaFinal, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'E')"

                        intReg = gdtINCAPACIDADES.Select(strFiltro).Length

                        ' Periods whose category starts with "S" cap the count at 6 days.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And intReg > 6 Then intReg = 6
                        ' Periods whose category starts with "Q" are capped at 15 days only for
                        ' workers with CategoriaFactor "C" while PagoConfianza is on. For example,
                        ' 18 rows give 15, and any other "Q" worker keeps 18.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                            If intReg > 15 Then
                                intReg = 15
                            End If
                        End If
                        .Item("DINCAP").Cap1 = intReg
                        .Item("DINCAP").Total = intReg
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the general-illness count, with the same window, start shift and caps. It matches
    ''' classification 'M' and stores the result in DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------- 
        'DIAS DE INCAPACIAD MATERNIDAD
        '---------------------------------------------------------------------
        Try
            With mCONCEPTOS
                Dim intReg As Integer = 0
                Dim strFiltro As String

                If (.Item("DIASM").Capturado) Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim dteErrorADDFechaInicial As Date
                        Dim dteErrorADDFechaFinal As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dteErrorADDFechaInicial = mPERIODO.FechaCorteInicial
                            dteErrorADDFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            dteErrorADDFechaInicial = mPERIODO.FechaInicial
                            dteErrorADDFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dteErrorADDFechaInicial And mTRABAJADOR.FechaUltimoMov <= dteErrorADDFechaFinal Then
                            dteErrorADDFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(FECHA>='" & Format(dteErrorADDFechaInicial, "dd/MM/yyyy") & "' and " &
                                "FECHA<='" & Format(dteErrorADDFechaFinal, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'M')"
                        intReg = gdtINCAPACIDADES.Select(strFiltro).Length

                        ' The same category caps apply: 6 days for "S" periods, and 15 days for
                        ' "Q" periods under the CategoriaFactor and PagoConfianza condition.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And intReg > 6 Then intReg = 6
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                            If intReg > 15 Then
                                intReg = 15
                            End If
                        End If
                        .Item("DIASM").Cap1 = intReg
                        .Item("DIASM").Total = intReg
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
