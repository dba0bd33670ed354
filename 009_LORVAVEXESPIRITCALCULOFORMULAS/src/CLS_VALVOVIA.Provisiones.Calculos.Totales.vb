' Computes payroll provisions, fixed amounts and totals for one worker and period by reading and
' writing the Total of named concepts in a shared concept collection. None of the methods returns
' a value; results pass only through that collection. The aguinaldo, vacation and vacation-premium
' provisions look up the worker type and seniority in dbTIPOSINTEGRACION. INFONAVIT and SAR apply
' a fixed rate to the integrated wage over the period days minus a day count. Each _R method
' mirrors its partner on concepts whose keys end in R, and the summing and net-pay methods read
' totals left by the others, so they must run after them.
Imports ConsoftCore.Bases
Imports ConsoftCore.Bases.Atributos
Imports ConsoftCore.Negocios
Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO

#Region "REGION PROVISIONES INFONAVIT"
    ''' <summary>
    ''' Provision de CINFONAVIT
    ''' </summary>
    ''' <param name="mTRABAJADOR">TRABAJADOR</param>
    ''' <param name="mPERIODO">PERIODO</param>
    ''' <param name="mCONCEPTOS">COLECCION DE CONCEPTOS</param>
    Public Function c_PINFP_R_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' CInt rounds the stored Double to the nearest whole number, with halves going to
                ' the even number (2.5 becomes 2).
                Dim pago_dias As Integer = CInt(.Item("DAUSR").Total)
                ' Five percent of the integrated wage per counted day. Example: SueldoIntegrado
                ' 500, Dias 15 and a DAUSR total of 3 give 500 × 12 × 0.05 = 300.
                .Item("PINFPR").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - pago_dias) * 0.05
                ' Forces a zero when the subtracted day count reaches or exceeds the period days.
                ' IIf evaluates both branches and returns Object, which is converted back on
                ' assignment.
                .Item("PINFPR").Total = IIf(.Item("PINFPR").Total <= 0, 0, .Item("PINFPR").Total)

            End With
        Catch ex As Exception
            ' The exception is not rethrown, so the caller sees a normal return, and any total
            ' already written above stays in place.
            MessageBox.Show("c_PINFP_R_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "REGION PROVISION DE AGUINALDO"

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' AniosCumplidos counts full years worked up to the period end, not calendar year boundaries.
                ' Adding 1 makes the first year 1. For example, hired in December with the period
                ' ending the next January gives 0 + 1 = 1.
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Stays 0 when no table row matches, so a worker type or seniority missing from
                ' the table yields a zero provision.
                Dim dias_aguinaldo As Double = 0

                ' The filter compares antiguedad as quoted text built from the integer. The worker
                ' type is trimmed so that padding does not block a match, and only the first
                ' matching row is used.
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                ' Annual days are prorated by the days counted in DNOM plus DPEND. Example: 15
                ' days, DNOM 15, DPEND 0 and SueldoDiario 400 give 15 / 365 × 15 × 400 ≈ 246.58.
                ' The / operator divides in floating point, so the fraction is not truncated.
                If rows.Length > 0 Then dias_aguinaldo = CInt(rows(0).Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                .Item("PROAG").Total = dias_aguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "REGION PAGO DE AGUINALDO"

    ''' <summary>
    ''' Same calculation as the PROAG provision but written to AGUI, so for the same inputs both
    ''' concepts hold the same amount.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_aguinaldo As Double = 0

                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                If rows.Length > 0 Then dias_aguinaldo = CInt(rows(0).Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                .Item("AGUI").Total = dias_aguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Mirror of the AGUI calculation. It prorates by DNOMR plus DPENDR and writes AGUIR.
    ''' </summary>
    Public Function c_AGUI_R_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_aguinaldo As Double = 0

                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                If rows.Length > 0 Then dias_aguinaldo = CInt(rows(0).Item("dias_aguinaldo")) / 365 * (.Item("DNOMR").Total + .Item("DPENDR").Total) * mTRABAJADOR.SueldoDiario

                .Item("AGUIR").Total = dias_aguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_R_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "REGION PROVISION DE VACACIONES"

    ''' <summary>
    ''' Prorates the table's annual dias_vacaciones by the counted days times the daily wage, in the
    ''' same way as the aguinaldo provision.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_vacaciones As Double = 0

                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                If rows.Length > 0 Then dias_vacaciones = CInt(rows(0).Item("dias_vacaciones")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                .Item("PVAC").Total = dias_vacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirror of PVAC over DNOMR and DPENDR, written to PVACR.
    ''' </summary>
    Public Function c_PVAC_R_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_vacaciones As Double = 0

                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                If rows.Length > 0 Then dias_vacaciones = CInt(rows(0).Item("dias_vacaciones")) / 365 * (.Item("DNOMR").Total + .Item("DPENDR").Total) * mTRABAJADOR.SueldoDiario

                .Item("PVACR").Total = dias_vacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_R_PROVISION_VACACIONES_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "PROVISION_DE_PRIMA_VACACIONES"
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim monto_prima_vac As Double = 0

                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                If rows.Length > 0 Then
                    ' These are implicit conversions from the row's Object values. A DBNull in
                    ' either column throws, and PROPV then keeps whatever value it held before
                    ' this call.
                    Dim vacaciones As Integer = rows(0).Item("dias_vacaciones")
                    Dim porcentaje As Double = rows(0).Item("porcentaje_prima")
                    ' The vacation provision scaled by the premium percentage. Example: 12 days,
                    ' 25 percent, 15 counted days and SueldoDiario 400 give 12 / 365 × 15 × 400 ×
                    ' 0.25 ≈ 49.32.
                    monto_prima_vac = vacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje / 100)
                End If
                .Item("PROPV").Total = monto_prima_vac
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirror of PROPV over the R day counts, written to PROPVR.
    ''' </summary>
    Public Function c_PROPV_R_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antigüedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim monto_prima_vac As Double = 0

                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antigüedad & "'")
                If rows.Length > 0 Then
                    Dim vacaciones As Integer = rows(0).Item("dias_vacaciones")
                    Dim porcentaje As Double = rows(0).Item("porcentaje_prima")
                    monto_prima_vac = vacaciones / 365 * (.Item("DNOMR").Total + .Item("DPENDR").Total) * mTRABAJADOR.SueldoDiario * (porcentaje / 100)
                End If
                .Item("PROPVR").Total = monto_prima_vac
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_R_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "NOMINA_REGION SAR"
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reads the day count from DAUS, while the R version reads DAUSR.
                Dim pago_dias As Integer = CInt(.Item("DAUS").Total)
                ' Two percent of the integrated wage per counted day. Example: SueldoIntegrado
                ' 500, Dias 15 and DAUS 0 give 500 × 15 × 0.02 = 150.
                Dim sar As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - pago_dias) * 0.02
                ' A negative result, from more counted days than period days, becomes zero.
                sar = IIf(sar <= 0, 0, sar)
                .Item("SAR").Total = sar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same two percent rule over DAUSR, written to SARR.
    ''' </summary>
    Public Function c_SAR_R_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pago_dias As Integer = CInt(.Item("DAUSR").Total)
                Dim sar As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - pago_dias) * 0.02
                sar = IIf(sar <= 0, 0, sar)
                .Item("SARR").Total = sar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_R_PROVISION_SAR_ : " + ex.Message)
        End Try

    End Function
#End Region

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Select Case True runs the first case whose condition is True. With a single
                ' case, a worker who does not match leaves AYDE at whatever value it already held.
                Select Case True
                    ' Requires an active worker of type SAB in company 003 and branch 043, each
                    ' compared after trimming. The inner And evaluates both sides.
                    Case mTRABAJADOR.Activo AndAlso mTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.ClaveSucursal.Trim = "043")
                        ' A fixed amount, independent of the period and of the worker's wage.
                        .Item("AYDE").Total = 210
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try
    End Function

    Public Function c_AYDE_R_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case True
                    ' Matches active workers of type SABS. For them AYDER is set to zero, and
                    ' every other worker keeps its existing AYDER.
                    Case mTRABAJADOR.Activo AndAlso mTRABAJADOR.TipoTrabajador.Trim = "SABS"
                        .Item("AYDER").Total = 0
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_R_Deportes_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses neither the worker nor the period; it only scans the concept collection.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            ' Both accumulators are reset first so that a repeated call in the same calculation
            ' does not add onto the previous sums.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each C In mCONCEPTOS
                ' PERC collects each perception flagged Totaliza. It reads the Total that each
                ' concept already holds, so perception concepts must be calculated before this
                ' runs.
                If C.TipoConcepto.Trim = "P" And C.Totaliza = True Then mCONCEPTOS.Item("PERC").Total += C.Total
                ' NOGR separately sums perceptions of class AJUSTE whether or not they are flagged
                ' Totaliza, so one concept can count in both sums.
                If C.TipoConcepto.Trim = "P" And C.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += C.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try

    End Function

    Public Function c_PERC_R_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            ' Reset before summing, as in the non-R version. No counterpart of NOGR is built here.
            mCONCEPTOS.Item("PERCR").Total = 0
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim = "P" And C.Totaliza = True And C.Total <> 0 Then mCONCEPTOS.Item("PERCR").Total += C.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_R_PERCEPCIONES_ : " + ex.Message)
        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each C In mCONCEPTOS
                ' Deductions flagged Totaliza are summed into DEDU, which the net-pay methods
                ' combine with PERC.
                If C.TipoConcepto.Trim = "D" And C.Totaliza = True And C.Total <> 0 Then mCONCEPTOS.Item("DEDU").Total += C.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try

    End Function

    Public Function c_DEDU_R_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            ' Same sum into DEDUR, which the R net-pay method reads.
            mCONCEPTOS.Item("DEDUR").Total = 0
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim = "D" And C.Totaliza = True And C.Total <> 0 Then mCONCEPTOS.Item("DEDUR").Total += C.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_DEDU_R_DEDUCCIONES_ : " + ex.Message)
        End Try

    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay from the two sums. Example: PERC 5000 and DEDU 1200 give 3800.
                Dim neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The payment type is trimmed and upper-cased, and card and cheque both land in
                ' CHEQ. A type matching none of the three leaves CHEQ and TOTA as they were.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = neto
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = neto
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, MOD_CALCULO As String)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                Dim oPERIODO = mPERIODO
                ' Same net as the first version. MOD_CALCULO is the only extra input, and it
                ' affects only concept 65.
                Dim neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft step runs only when deductions exist. With DEDU at zero, SGIRO
                ' keeps its prior value.
                If .Item("DEDU").Total <> 0 Then
                    ' Passes the net, possibly negative, together with the worker key, the current
                    ' sequence and the period key.
                    CLS_CONCEPTO.CreaSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, neto, oPERIODO.Clave.Trim)
                    If neto < 0 Then
                        ' SGIRO holds the shortfall as a positive number: a net of -300 stores
                        ' 300.
                        Dim sGiro As Double = neto * (-1)
                        .Item("SGIRO").Total = sGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' All three payment concepts are zeroed first, so at most one carries the net. An
                ' unrecognized payment type leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' Unlike the first net-pay method, card payments go to TARJ rather than CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = neto
                End If

                ' Only in mode N, concept 65 gets the part of the net above REMA: a net of 3800
                ' with REMA 3000 gives 800. When the net does not exceed REMA, 65 is left
                ' unchanged.
                If MOD_CALCULO = "N" Then
                    If neto > .Item("REMA").Total Then
                        .Item("65").Total = neto - .Item("REMA").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_R_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' AfectaRemanenteExtras runs at the end of every pass that raises no exception, with the
        ' company, the worker, the net and the flag A, whatever the payment type. An exception
        ' earlier in the block skips it.
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                Dim oPERIODO = mPERIODO
                ' Net from the R sums, so c_PERC_R_ and c_DEDU_R_ must run first.
                Dim neto As Double = .Item("PERCR").Total - .Item("DEDUR").Total
                If .Item("DEDUR").Total <> 0 Then
                    ' Same overdraft call as the non-R version but with the R net. A negative net
                    ' is stored as a positive amount in SGIROR.
                    CLS_CONCEPTO.CreaSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, neto, oPERIODO.Clave.Trim)
                    If neto < 0 Then
                        Dim sGiro As Double = neto * (-1)
                        .Item("SGIROR").Total = sGiro
                    Else
                        .Item("SGIROR").Total = 0
                    End If
                End If

                ' Card and cheque share CHEQR here, as in the first CHEQ method, and no separate
                ' card concept is written.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQR").Total = neto
                    .Item("TOTAR").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTAR").Total = neto
                    .Item("CHEQR").Total = 0
                End If
                'RETROACTIVO
                CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, neto, "A")
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_R_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function

End Class
