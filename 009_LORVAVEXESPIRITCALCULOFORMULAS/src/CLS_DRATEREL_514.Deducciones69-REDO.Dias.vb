' Computes deduction amounts and day counts for one worker and period by reading and writing
' entries of a shared concept collection keyed by concept code. Most deductions copy the captured
' amount Cap1 into Total when the entry is marked as captured. Hours-not-worked and overdraft
' derive their amount, and the rounding step rewrites the net total TOTA and the deductions total
' DEDU, so it must run after both have been accumulated. The day-count methods take a captured
' value when present; otherwise they count the worker's rows in global DataTables over a date
' window from the period, moved forward to the worker's last movement date, then cap the count.
' Every method traps its own exceptions, reports them in a message box instead of propagating
' them, and returns no value to the caller.
Option Explicit On
Imports System.Math
Imports System.Data
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the entry is not captured, Total is left as it was rather than reset, so an earlier
    ''' value survives. The same copy-if-captured rule repeats for the simple deductions below. An
    ''' exception while reading the entry is only shown in a message box, and the caller carries on
    ''' with this concept unchanged.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule as concept 82, applied to concept 83; the worker and period
    ''' arguments are not used.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 84 follows the same captured-copy rule, with no derived amount when it is not
    ''' captured.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 84A.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns captured hours into a charge using an hourly rate of SueldoDiario divided by 8, or
    ''' takes a direct amount from Cap2.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset before the capture flag is checked, so an uncaptured entry, or one
                    ' with both Cap1 and Cap2 at zero, ends with a Total of 0 instead of keeping
                    ' an earlier value.
                    mCONCEPTOS.Item("77").Total = 0

                    If mCONCEPTOS.Item("77").Capturado Then

                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 holds hours. For example, SueldoDiario 400 and Cap1 3 give 400
                            ' / 8 = 50 per hour and a Total of 150. SueldoDiario resolves to
                            ' mTRABAJADOR, the innermost With.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If

                        ' Checked after the hours, so a non-zero Cap2 replaces the hours-based
                        ' amount when both are captured.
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

    ''' <summary>
    ''' Same captured-copy rule for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule for concept 91.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the capture flag. Cap1 is always overwritten with the value from
    ''' CLS_CONCEPTO.GetSobreGiro for the trimmed worker key, the period's current sequence and the
    ''' period key, and Total mirrors it, so a manually captured value does not survive this call.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when the worker's payment type, trimmed and upper-cased, is EFECTIVO; for any
    ''' other type REDO, TOTA and DEDU are left untouched. It reads TOTA and DEDU, so it has to run
    ''' after both are final.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to the nearest even whole number, so
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim Total As Double = Round(.Item("TOTA").Total, 0)
                    Dim Redondeo As Double = .Item("TOTA").Total - Total
                    ' Rounding the difference to two decimals drops floating-point residue from
                    ' the subtraction. For example, TOTA 1234.56 rounds to 1235, giving REDO
                    ' -0.44.
                    Redondeo = Round(Redondeo, 2)
                    .Item("REDO").Total = Redondeo
                    .Item("TOTA").Total = Total
                    ' Adding the signed difference to DEDU keeps the deductions in step with the
                    ' rounded total: in the example DEDU drops by 0.44 while TOTA rises by 0.44. A
                    ' second call on an already whole TOTA sets REDO to 0 and adds nothing more,
                    ' but the adjustment from the first call stays in DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The DAGU entry follows the captured-copy rule; nothing is derived when it is not captured.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("DAGU").Capturado Then mCONCEPTOS.Item("DAGU").Total = mCONCEPTOS.Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The DPTU entry follows the captured-copy rule; nothing is derived when it is not captured.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("DPTU").Capturado Then mCONCEPTOS.Item("DPTU").Total = mCONCEPTOS.Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DIASF value wins. Otherwise the count is derived only when gPARAMS02.PagoVigencia
    ''' is "NO"; for any other setting Cap1 and Total keep whatever they held. The method is
    ''' Overridable, so a derived class may supply its own rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cuantos As Integer = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Pagar solo los dias que estuvo dentro de la vigencia
                                Dim mFIN As Date, mINI As Date, cSQL As String
                                ' Setting "A" selects the period's cut-off dates, and any other
                                ' value selects the period's own start and end. The unqualified
                                ' dates resolve to mPERIODO because it is the innermost With.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mINI = .FechaCorteInicial : mFIN = .FechaCorteFinal
                                Else
                                    mINI = .FechaInicial : mFIN = .FechaFinal
                                End If
                                ' Both bounds are inclusive. If the worker's last movement falls
                                ' inside the window, the start moves to it and earlier absences
                                ' are not counted. For example, a window from the 1st to the 15th
                                ' with a last movement on the 10th counts only the 10th to the
                                ' 15th. A last movement outside the window leaves the window
                                ' whole.
                                If mTRABAJADOR.FechaUltimoMov >= mINI And mTRABAJADOR.FechaUltimoMov <= mFIN Then
                                    mINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The worker key is trimmed and its single quotes are doubled so
                                ' it stays a literal inside the DataTable filter expression; the
                                ' dates are written day first in the filter text.
                                cSQL = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mINI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFIN, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' The result is the number of matching rows, so each row counts as
                                ' one day and two rows on the same date count twice.
                                Cuantos = gdtFALTAS.Select(cSQL).Length

                                ' Workers on payroll type "1" are capped at 6 days, so 8 matching
                                ' rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cuantos > 6 Then Cuantos = 6

                                ' Both Cap1 and Total receive the count, so Cap1 shows the derived
                                ' value even though the entry was not captured.
                                mCONCEPTOS.Item("DIASF").Cap1 = Cuantos
                                mCONCEPTOS.Item("DIASF").Total = Cuantos
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other day counts, this one does not check PagoVigencia. When DPXP is not captured
    ''' it always counts rows of type PP in gdtAUSENTISMOSc, using the same window rules and no
    ''' upper limit.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cuantos As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mFIN As Date, mINI As Date, cSQL As String
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mINI = .FechaCorteInicial : mFIN = .FechaCorteFinal
                            Else
                                mINI = .FechaInicial : mFIN = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mINI And mTRABAJADOR.FechaUltimoMov <= mFIN Then
                                mINI = mTRABAJADOR.FechaUltimoMov
                            End If
                            cSQL = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mINI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFIN, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Cuantos = gdtAUSENTISMOSc.Select(cSQL).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = Cuantos
                            mCONCEPTOS.Item("DPXP").Total = Cuantos
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cuantos As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Pagar solo los dias que estuvo dentro de la vigencia
                                Dim mFIN As Date, mINI As Date, cSQL As String
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mINI = .FechaCorteInicial : mFIN = .FechaCorteFinal
                                Else
                                    mINI = .FechaInicial : mFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mINI And mTRABAJADOR.FechaUltimoMov <= mFIN Then
                                    mINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Matches on the CLAVE_TRABAJADOR and FECHA columns rather than
                                ' the cve146 and fha194 columns used for the absence tables.
                                cSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                Cuantos = gdtINCAPACIDADES.Select(cSQL).Length

                                ' The caps depend on the first letter of the period category. S
                                ' limits the count to 6 days. Q limits it to 15 only when the
                                ' worker's CategoriaFactor is "C" and gPARAMS02.PagoConfianza is
                                ' true. Any other case keeps the raw count, so 20 rows on a Q
                                ' period for a worker with another factor stay 20.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cuantos > 6 Then Cuantos = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Cuantos > 15 Then Cuantos = 15

                                mCONCEPTOS.Item("DINCAP").Cap1 = Cuantos
                                mCONCEPTOS.Item("DINCAP").Total = Cuantos
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow, window setting and caps as c_DINCAP_DiasIncapacidadEG, but counts rows with
    ''' clasificacion M into DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cuantos As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then


                                'Pagar solo los dias que estuvo dentro de la vigencia

                                Dim mFIN As Date, mINI As Date, cSQL As String

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mINI = .FechaCorteInicial : mFIN = .FechaCorteFinal
                                Else
                                    mINI = .FechaInicial : mFIN = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mINI And mTRABAJADOR.FechaUltimoMov <= mFIN Then
                                    mINI = mTRABAJADOR.FechaUltimoMov
                                End If

                                cSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                Cuantos = gdtINCAPACIDADES.Select(cSQL).Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cuantos > 6 Then Cuantos = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Cuantos > 15 Then Cuantos = 15

                                mCONCEPTOS.Item("DIASM").Cap1 = Cuantos
                                mCONCEPTOS.Item("DIASM").Total = Cuantos
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow, window setting and caps as c_DINCAP_DiasIncapacidadEG, but counts rows with
    ''' clasificacion T into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cuantos As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Pagar solo los dias que estuvo dentro de la vigencia
                                Dim mFIN As Date, mINI As Date, cSQL As String
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mINI = .FechaCorteInicial : mFIN = .FechaCorteFinal
                                Else
                                    mINI = .FechaInicial : mFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mINI And mTRABAJADOR.FechaUltimoMov <= mFIN Then
                                    mINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                cSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                Cuantos = gdtINCAPACIDADES.Select(cSQL).Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cuantos > 6 Then Cuantos = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Cuantos > 15 Then Cuantos = 15

                                mCONCEPTOS.Item("DIAST").Cap1 = Cuantos
                                mCONCEPTOS.Item("DIAST").Total = Cuantos
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors c_DIASF_DiasFaltaInjustificada, including the PagoVigencia check, the absence window
    ''' setting and the 6-day cap for payroll type "1", but counts gdtFALTAS rows of type O into
    ''' DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cuantos As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Pagar solo los dias que estuvo dentro de la vigencia
                                Dim mFIN As Date, mINI As Date, cSQL As String
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mINI = .FechaCorteInicial : mFIN = .FechaCorteFinal
                                Else
                                    mINI = .FechaInicial : mFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mINI And mTRABAJADOR.FechaUltimoMov <= mFIN Then
                                    mINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                cSQL = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mINI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFIN, "dd/MM/yyyy") & "') and (tipo ='O')"
                                Cuantos = gdtFALTAS.Select(cSQL).Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cuantos > 6 Then Cuantos = 6

                                mCONCEPTOS.Item("DIASO").Cap1 = Cuantos
                                mCONCEPTOS.Item("DIASO").Total = Cuantos
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
End Class
