' Computes payroll concept values for one worker and period by writing into the Cap1 and Total
' fields of items in a concept collection, keyed by concept code. Most deduction methods copy a
' hand-entered Cap1 into Total. The others derive a value: hours not worked from the daily wage,
' an overdraft amount from a lookup, cash rounding that adjusts TOTA and DEDU, and day counts
' found by counting rows in the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES over
' a date window set by gPARAMS02. Every method changes the collection in place and reports any
' exception in a message box instead of throwing it. The rounding method reads TOTA and DEDU, so
' it has to run after they are final.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.LOGIC
Imports LORVAVEX.TYPE
Imports Lorvavex
Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO
    'START 82_GASTOS_MEDICOS_MENORES_
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total takes the captured Cap1 only when the concept was entered by hand. If it was not,
        ' Total keeps whatever value it already had. An exception, such as a missing "82" key, is
        ' caught and shown, and the collection is left partly updated.
        Try
            With mCONCEPTOS
                '82---------------------------------------------------------------------------------
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & mError.Message)
        End Try
    End Function
    'START 83_GASTOS_MEDICOS_MAYORES_
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same captured-amount pass-through as concept 82, here for 83. An uncaptured 83
        ' keeps its previous Total.
        Try
            With mCONCEPTOS
                '83---------------------------------------------------------------------------------
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & mError.Message)
        End Try
    End Function
    'START 84_DUPLICADO_GAFETE_
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 84 is copied from Cap1 only when captured. Nothing is reset otherwise.
        Try
            With mCONCEPTOS
                '84---------------------------------------------------------------------------------
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & mError.Message)
        End Try
    End Function
    'START 84A_LITE_SUPPORT_
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The key "84A" must exist in the collection. Otherwise Item raises an exception that the
        ' catch below turns into a message.
        Try
            With mCONCEPTOS
                '84A---------------------------------------------------------------------------------
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & mError.Message)
        End Try
    End Function
    'START 69_NotasConsumo_
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 69 uses the plain captured-amount copy. Without capture, Total is left
        ' untouched.
        Try
            With mCONCEPTOS
                '69---------------------------------------------------------------------------------
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & mError.Message)
        End Try
    End Function
    'START 73_CuotaEMME_
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 73 also uses the plain captured-amount copy from Cap1 into Total.
        Try
            With mCONCEPTOS
                '73---------------------------------------------------------------------------------
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & mError.Message)
        End Try
    End Function
    'START 77_HrsNoLaboradas_
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 77 can come from either of two inputs. Cap1 holds hours, which are priced at the
        ' daily wage over 8. Cap2 holds a direct amount that takes priority over the hours.
        Try
            With mCONCEPTOS
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                '77---------------------------------------------------------------------------------
                .Item("77").Total = 0.0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0.0 Then
                        ' The hourly rate is the daily wage over an 8-hour day. Example:
                        ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        .Item("77").Total = oTrabajador.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' This check runs after the hours branch, so a nonzero Cap2 replaces the hours
                    ' result. Example: Cap1 3 and Cap2 200 give a Total of 200, not 150.
                    If .Item("77").Cap2 <> 0.0 Then
                        .Item("77").Total = .Item("77").Cap2

                    End If

                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & mError.Message)
        End Try
    End Function
    'START 85_ReposicionTarjetaVales_
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 85 has Total copied from Cap1 when captured and is otherwise unchanged.
        Try
            With mCONCEPTOS
                '85---------------------------------------------------------------------------------
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & mError.Message)
        End Try
    End Function
    'START 86_ReposicionTarjetaNomina_
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 86 follows the same captured-only copy.
        Try
            With mCONCEPTOS
                '86---------------------------------------------------------------------------------
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & mError.Message)
        End Try
    End Function
    'START 87_FONDO_FIJO_
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 87 has Total taken from Cap1 only for captured entries.
        Try
            With mCONCEPTOS
                '87---------------------------------------------------------------------------------
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & mError.Message)
        End Try
    End Function
    'START 90_DESC_ANTICIPO_NOMINA_
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 90 is a captured-only copy. No limit or sign check is applied to Cap1.
        Try
            With mCONCEPTOS
                '90---------------------------------------------------------------------------------
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & mError.Message)
        End Try
    End Function
    'START 91_DESC_ANTICIPO_NOMINA_
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 91 follows the same captured-only copy as 90.
        Try
            With mCONCEPTOS
                '91---------------------------------------------------------------------------------
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & mError.Message)
        End Try
    End Function
    'START 99_SobreGiro_
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 99 is always looked up, whether captured or not.
        Try
            With mCONCEPTOS
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                '99---------------------------------------------------------------------------------
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(oTrabajador.Clave.Trim(), oPeriodo.SecuenciaActual, oPeriodo.Clave)
                ' Total mirrors the looked-up amount one for one.
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch mError As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & mError.Message)
        End Try
    End Function

    'START REDO_REDONDEO_
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cash rounding moves the fractional part of the net total TOTA into REDO and adds it to
        ' the deductions DEDU. The method expects TOTA and DEDU to be final. A second call sees a
        ' whole TOTA, resets REDO to 0, and leaves the earlier amount in DEDU.
        Try
            With mCONCEPTOS
                'REDO---------------------------------------------------------------------------------
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses .NET's default to-even rule at midpoints. So
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim mTotal As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative when TOTA rounded up. Example: 1234.56 rounds
                    ' to 1235, giving -0.44. 1234.37 rounds to 1234, giving 0.37.
                    Dim mRedo As Double = .Item("TOTA").Total - mTotal
                    ' The difference is rounded to cents to drop floating-point residue left by
                    ' the subtraction.
                    mRedo = Math.Round(mRedo, 2)
                    .Item("REDO").Total = mRedo
                    .Item("TOTA").Total = mTotal
                    ' Example: TOTA 1234.37 becomes 1234, REDO becomes 0.37 and DEDU rises by
                    ' 0.37. A negative REDO such as -0.44 lowers DEDU by 0.44 instead.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch mError As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & mError.Message)
        End Try
    End Function
    'START DAGU_DIAS_AGUINALDO_
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Bonus days are only ever taken from Cap1 when captured. No automatic count exists for
        ' DAGU.
        Try
            With mCONCEPTOS
                'DAGU_DIAS_AGUINALDO_-------------------------------------------------------------------------------------------
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch mError As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & mError.Message)
        End Try
    End Function
    'START DPTU_DIAS_PTU_
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Profit-sharing days are likewise only copied from a captured Cap1. Otherwise Total is
        ' left as is.
        Try
            With mCONCEPTOS
                'DPTU_DIAS_PTU_-------------------------------------------------------------------------------------------
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch mError As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & mError.Message)
        End Try
    End Function
    'DIASF_DiasFaltaInjustificada
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts unjustified-absence days as rows of type 'F' in gdtFALTAS within the period
        ' window, unless a value was captured. The count is written to both Cap1 and Total.
        Try
            With Me
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim oWHERE As String
                    Dim oEnc As Integer = 0
                    Dim oFechaInicial As Date
                    Dim oFechaFinal As Date

                    ' A captured value always wins. The table count only runs for uncaptured
                    ' entries.
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        ' When PagoVigencia is anything other than "NO" and nothing was captured,
                        ' DIASF keeps its previous Cap1 and Total.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                oFechaInicial = mPERIODO.FechaCorteInicial
                                oFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                oFechaInicial = mPERIODO.FechaInicial
                                oFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' A last movement date inside the window moves the start up to it, so
                            ' earlier days are not counted. Example: window 01/03 to 15/03 with
                            ' FechaUltimoMov 10/03 counts 10/03 to 15/03. A date outside the
                            ' window leaves the start unchanged.
                            If oTrabajador.FechaUltimoMov >= oFechaInicial And oTrabajador.FechaUltimoMov <= oFechaFinal Then
                                oFechaInicial = oTrabajador.FechaUltimoMov
                            End If
                            ' Dates are written as dd/MM/yyyy text inside the DataTable.Select
                            ' filter. Both ends are inclusive, and the worker key is trimmed
                            ' before matching cve146.
                            oWHERE = "(cve146='" & oTrabajador.Clave.Trim() & "') and (fha194>='" & Format$(oFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(oFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row counts as one day. Two rows for the same date
                            ' count as two.
                            oEnc = gdtFALTAS.Select(oWHERE).Length
                            ' Workers whose ClaveTipoNomina is "1" are capped at 6 days, so 8
                            ' matching rows give 6. Other payroll types are not capped.
                            If oTrabajador.ClaveTipoNomina.Trim() = "1" And oEnc > 6 Then
                                oEnc = 6
                            End If
                            ' Cap1 receives the computed count too, so later readers see it even
                            ' though it was not captured.
                            .Item("DIASF").Cap1 = oEnc
                            .Item("DIASF").Total = oEnc
                        End If
                    End If

                End With
            End With
        Catch mError As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & mError.Message)
        End Try
    End Function
    'DPXP_DiasPermisoPaternidad
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity-leave days as rows of type 'PP' in gdtAUSENTISMOSc. Unlike the other
        ' counters, it does not check PagoVigencia and applies no cap.
        Try
            With Me
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim oWHERE As String
                    Dim oEnc As Integer = 0
                    Dim oFechaInicial As Date
                    Dim oFechaFinal As Date

                    ' A captured Cap1 is copied straight into Total and skips the table count.
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        ' The window follows TipoCorteAusentismo: "A" means cut-off dates,
                        ' anything else means period dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            oFechaInicial = mPERIODO.FechaCorteInicial
                            oFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            oFechaInicial = mPERIODO.FechaInicial
                            oFechaFinal = mPERIODO.FechaFinal
                        End If
                        ' The start moves to the worker's last movement date when that date lies
                        ' inside the window.
                        If oTrabajador.FechaUltimoMov >= oFechaInicial And oTrabajador.FechaUltimoMov <= oFechaFinal Then
                            oFechaInicial = oTrabajador.FechaUltimoMov
                        End If
                        ' Rows must match the trimmed worker key, fall within the window
                        ' inclusive, and have type 'PP'.
                        oWHERE = "(cve146='" & oTrabajador.Clave.Trim() & "') and (fha194>='" & Format$(oFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(oFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        ' The day count is the number of matching rows, with no upper limit.
                        oEnc = gdtAUSENTISMOSc.Select(oWHERE).Length
                        .Item("DPXP").Cap1 = oEnc
                        .Item("DPXP").Total = oEnc
                    End If

                End With
            End With
        Catch mError As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & mError.Message)
        End Try
    End Function
    'c_DINCAP_DiasIncapacidadEG
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts general-illness disability days from gdtINCAPACIDADES, using rows of type 'I'
        ' with clasificacion 'E'. A captured Cap1 takes priority, and PagoVigencia must be "NO"
        ' for the count to run.
        Try
            With Me
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim oWHERE As String
                    Dim oEnc As Integer = 0
                    Dim oFechaInicial As Date
                    Dim oFechaFinal As Date

                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' Disability methods take their window rule from
                            ' TipoCorteIncapacidades, not from the absence setting.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                oFechaInicial = mPERIODO.FechaCorteInicial
                                oFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                oFechaInicial = mPERIODO.FechaInicial
                                oFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' A last movement date within the window becomes the new inclusive
                            ' start.
                            If oTrabajador.FechaUltimoMov >= oFechaInicial And oTrabajador.FechaUltimoMov <= oFechaFinal Then
                                oFechaInicial = oTrabajador.FechaUltimoMov
                            End If
                            ' This table is filtered by CLAVE_TRABAJADOR and FECHA, not by the
                            ' column names used in the absence tables.
                            oWHERE = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim() & "') and (FECHA>='" & Format$(oFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(oFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            oEnc = gdtINCAPACIDADES.Select(oWHERE).Length
                            ' A period category starting with "S" caps the count at 6. Example: 9
                            ' rows give 6. An empty Categoria matches neither cap.
                            If Mid$(oPeriodo.Categoria, 1, 1) = "S" And oEnc > 6 Then
                                oEnc = 6
                            End If
                            ' The 15-day cap needs all three conditions: a "Q" category,
                            ' CategoriaFactor "C" and PagoConfianza set. Example: 18 rows under
                            ' those conditions give 15, but 18 rows with any other CategoriaFactor
                            ' stay 18.
                            If Mid$(oPeriodo.Categoria, 1, 1) = "Q" And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And oEnc > 15 Then
                                oEnc = 15
                            End If
                            ' The capped count fills both Cap1 and Total.
                            .Item("DINCAP").Cap1 = oEnc
                            .Item("DINCAP").Total = oEnc
                        End If
                    End If

                End With
            End With
        Catch mError As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & mError.Message)
        End Try
    End Function
    'c_DIASM_DiasIncapacidadMaternidad
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts maternity disability days like DINCAP, but matches clasificacion 'M'. The same
        ' capture rule, PagoVigencia gate and caps apply.
        Try
            With Me
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim oWHERE As String
                    Dim oEnc As Integer = 0
                    Dim oFechaInicial As Date
                    Dim oFechaFinal As Date

                    If .Item("DIASM").Capturado Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The window comes from TipoCorteIncapacidades: "A" means cut-off
                            ' dates, anything else means period dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                oFechaInicial = mPERIODO.FechaCorteInicial
                                oFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                oFechaInicial = mPERIODO.FechaInicial
                                oFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' A last movement date inside the window replaces the start.
                            If oTrabajador.FechaUltimoMov >= oFechaInicial And oTrabajador.FechaUltimoMov <= oFechaFinal Then
                                oFechaInicial = oTrabajador.FechaUltimoMov
                            End If

                            ' Only type 'I' rows classified 'M' for this worker within the
                            ' inclusive window are counted.
                            oWHERE = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim() & "') and (FECHA>='" & Format$(oFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(oFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            oEnc = gdtINCAPACIDADES.Select(oWHERE).Length
                            ' The weekly-category cap of 6 and the "Q" confidence cap of 15 work
                            ' exactly as in DINCAP.
                            If Mid$(oPeriodo.Categoria, 1, 1) = "S" And oEnc > 6 Then
                                oEnc = 6
                            End If
                            If Mid$(oPeriodo.Categoria, 1, 1) = "Q" And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And oEnc > 15 Then
                                oEnc = 15
                            End If
                            ' The count is stored as both Cap1 and Total.
                            .Item("DIASM").Cap1 = oEnc
                            .Item("DIASM").Total = oEnc
                        End If
                    End If

                End With
            End With
        Catch mError As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & mError.Message)
        End Try
    End Function
    'c_DIAST_DiasIncapacidadRT
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts work-risk disability days from gdtINCAPACIDADES, using rows classified 'T'. The
        ' rules are otherwise identical to DINCAP and DIASM.
        Try
            With Me
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim oWHERE As String
                    Dim oEnc As Integer = 0
                    Dim oFechaInicial As Date
                    Dim oFechaFinal As Date

                    If .Item("DIAST").Capturado Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The window follows TipoCorteIncapacidades.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                oFechaInicial = mPERIODO.FechaCorteInicial
                                oFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                oFechaInicial = mPERIODO.FechaInicial
                                oFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' The start is moved to FechaUltimoMov when that date lies within the
                            ' window.
                            If oTrabajador.FechaUltimoMov >= oFechaInicial And oTrabajador.FechaUltimoMov <= oFechaFinal Then
                                oFechaInicial = oTrabajador.FechaUltimoMov
                            End If

                            ' The only difference from the other disability filters is
                            ' clasificacion 'T'.
                            oWHERE = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim() & "') and (FECHA>='" & Format$(oFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(oFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            oEnc = gdtINCAPACIDADES.Select(oWHERE).Length
                            ' An "S" category caps at 6. A "Q" category with CategoriaFactor "C"
                            ' and PagoConfianza caps at 15.
                            If Mid$(oPeriodo.Categoria, 1, 1) = "S" And oEnc > 6 Then
                                oEnc = 6
                            End If
                            If Mid$(oPeriodo.Categoria, 1, 1) = "Q" And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And oEnc > 15 Then
                                oEnc = 15
                            End If
                            ' The capped count goes into both Cap1 and Total.
                            .Item("DIAST").Cap1 = oEnc
                            .Item("DIAST").Total = oEnc
                        End If
                    End If

                End With
            End With
        Catch mError As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & mError.Message)
        End Try
    End Function
    'c_DIASO_DiasPermisoSolidario
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts solidarity-leave days from gdtFALTAS, using rows of type 'O'. It follows the same
        ' capture rule, PagoVigencia gate, window and cap as DIASF.
        Try
            With Me
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim oPeriodo As CLS_PERIODO = mPERIODO
                    Dim oWHERE As String
                    Dim oEnc As Integer = 0
                    Dim oFechaInicial As Date
                    Dim oFechaFinal As Date

                    If .Item("DIASO").Capturado Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The window follows TipoCorteAusentismo: "A" means cut-off dates,
                            ' anything else means period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                oFechaInicial = mPERIODO.FechaCorteInicial
                                oFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                oFechaInicial = mPERIODO.FechaInicial
                                oFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' A last movement date inside the window moves the start forward.
                            If oTrabajador.FechaUltimoMov >= oFechaInicial And oTrabajador.FechaUltimoMov <= oFechaFinal Then
                                oFechaInicial = oTrabajador.FechaUltimoMov
                            End If
                            ' The filter matches the DIASF one except for type 'O', so the two
                            ' concepts never count the same row.
                            oWHERE = "(cve146='" & oTrabajador.Clave.Trim() & "') and (fha194>='" & Format$(oFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(oFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            oEnc = gdtFALTAS.Select(oWHERE).Length
                            ' Payroll type "1" is capped at 6 days. Example: 7 rows give 6.
                            If oTrabajador.ClaveTipoNomina.Trim() = "1" And oEnc > 6 Then
                                oEnc = 6
                            End If

                            ' The count is stored in both Cap1 and Total.
                            .Item("DIASO").Cap1 = oEnc
                            .Item("DIASO").Total = oEnc
                        End If
                    End If

                End With
            End With
        Catch mError As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & mError.Message)
        End Try
    End Function

End Class
