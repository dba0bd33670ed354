' Computes payroll concept values for one worker and one period and writes them into the shared
' CLS_COLLECTION_CONCEPTOS, with one method per concept key. Most methods copy the captured amount
' Cap1 into Total when the concept is flagged Capturado; otherwise they leave it unchanged. The
' others derive values from the worker's daily salary, from other concepts' totals (DNOM, TOTA,
' DEDU), or by counting rows in the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES
' within a date window chosen by gPARAMS02 settings. None of the functions returns a value; every
' result goes into the collection. Any exception is shown in a message box prefixed with the
' method name and then swallowed, so the concept keeps whatever it held before the failure.
Imports LORVAVEX.Data
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO


#Region " formulas "
    ''' <summary>
    ''' Writes concept "77". A captured amount takes precedence. Otherwise only workers whose
    ''' trimmed TipoTrabajador starts with "SM" are charged. Companies "001" and "002" pay 5% of the
    ''' daily salary times the days in DNOM; for example, SueldoDiario 400 and DNOM 15 give 400 ×
    ''' 0.05 × 15 = 300. Company "004" pays a flat 284, and any other company leaves Total
    ''' untouched. DNOM must already be computed when this runs.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("77").Capturado = True) Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Mid with start 1 and length 2 takes the first two characters of the trimmed
                    ' type, so "SM" and "SMX" both match, but "S" alone does not.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                            .Item("77").Total = (mTRABAJADOR.SueldoDiario * 0.05) * .Item("DNOM").Total
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-only pattern as the concepts below: with Capturado false nothing
    ''' is assigned, so Total keeps the value the collection held before the call rather than being
    ''' reset to zero.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 into concept "78A"; keys with letter suffixes are separate entries
    ''' from their numeric base key "78".
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured amount for concept "82"; an uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured amount for concept "69" only when it is flagged Capturado.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Also writes concept "77", the same key used by d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of
    ''' the two runs later decides the final Total. Unlike the plain copy methods, this one resets
    ''' Total to zero first, so an uncaptured concept ends at 0.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("77").Total = 0
                If .Item("77").Capturado = True Then
                    ' Cap1 is read as hours; the hourly rate is the daily salary divided by 8. For
                    ' example, SueldoDiario 400 gives 50 per hour, and Cap1 = 3 gives 150.
                    If .Item("77").Cap1 <> 0 Then
                        .Item("77").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1)
                    End If
                    ' Cap2 is checked after Cap1, so a nonzero Cap2 overrides the hour-based
                    ' amount with a direct figure. For example, Cap1 = 3 and Cap2 = 200 give 200.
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
    ''' Copies the captured amount for concept "85"; the logic is the same as for "86" below.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured amount for concept "90"; concept "91" below is a separate key with its
    ''' own captured value.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado entirely. Cap1 is overwritten on every run with the value from
    ''' CLS_CONCEPTO.GetSobreGiro, keyed by the trimmed worker key, the period's current sequence
    ''' and the period key, and Total mirrors it. Any manual capture is therefore replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to workers whose trimmed TipoPago equals "EFECTIVO", case-insensitively. It
    ''' must run after TOTA and DEDU are final, because it rounds the net total and moves the
    ''' fraction into the deductions. For other payment types, REDO, TOTA and DEDU are not touched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim TOTAL1 As Double
                    Dim REDO1 As Double
                    ' Math.Round with zero decimals uses banker's rounding, so an exact .50 goes
                    ' to the even whole number: 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    TOTAL1 = Round(.Item("TOTA").Total, 0)
                    ' REDO is the amount removed from TOTA and can be negative. For example,
                    ' 1234.40 gives TOTAL1 1234 and REDO 0.40, while 1234.56 gives TOTAL1 1235 and
                    ' REDO −0.44.
                    REDO1 = .Item("TOTA").Total - TOTAL1
                    ' Subtracting doubles leaves binary residue such as −0.4399999…, so the
                    ' difference is rounded to cents before it is stored.
                    REDO1 = Round(REDO1, 2)
                    .Item("REDO").Total = REDO1
                    .Item("TOTA").Total = TOTAL1
                    ' Adding REDO to DEDU keeps the totals consistent: TOTA drops by REDO exactly
                    ' as DEDU rises by it, and a negative REDO lowers DEDU. A second run adds 0,
                    ' because TOTA is already whole.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Day concepts for aguinaldo (DAGU) and PTU (DPTU) are only filled from captured values; when
    ''' not captured, the existing Total stays.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts unjustified absence days. A captured value wins. Otherwise the days are computed only
    ''' when gPARAMS02.PagoVigencia is "NO"; under any other setting DIASF keeps its previous
    ''' values. The computed count is written to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPer As CLS_PERIODO = mPERIODO
            Dim FaltaJus As Integer = 0
            If oCon.Item("DIASF").Capturado Then
                oCon.Item("DIASF").Total = oCon.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim oQuery As String = ""
                    Dim FI As Date
                    Dim FF As Date
                    ' "A" selects the period's cutoff dates as the window; any other setting uses
                    ' the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = oPer.FechaCorteInicial
                        FF = oPer.FechaCorteFinal
                    Else
                        FI = oPer.FechaInicial
                        FF = oPer.FechaFinal
                    End If
                    ' When the worker's last movement falls inside the window, the window starts
                    ' there instead, so earlier records are not counted. For example, a window of
                    ' 01/03–15/03 with a last movement on 10/03 counts only 10/03–15/03.
                    If oTrab.FechaUltimoMov >= FI And oTrab.FechaUltimoMov <= FF Then
                        FI = oTrab.FechaUltimoMov
                    End If
                    ' Builds a DataTable.Select filter on worker key cve146, the date column
                    ' fha194 within inclusive bounds, and tipo 'F'. Single quotes in the key are
                    ' doubled so they stay inside the string literal.
                    oQuery = "(cve146='" & Replace(oTrab.Clave.Trim, "'", "''") & "') and (fha194>='" & _
                    Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & _
                    "') and (tipo ='F')"
                    ' The number of matching rows becomes the absence count.
                    FaltaJus = gdtFALTAS.Select(oQuery).Length

                    ' For payroll type "1" the count is capped at 6. For example, 8 matching rows
                    ' give 6.
                    If oTrab.ClaveTipoNomina.Trim = "1" And FaltaJus > 6 Then
                        FaltaJus = 6
                    End If

                    oCon.Item("DIASF").Cap1 = FaltaJus
                    oCon.Item("DIASF").Total = FaltaJus

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days with the same window logic as DIASF, but this method does not
    ''' check PagoVigencia, reads rows with tipo 'PP' from gdtAUSENTISMOSc, and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPer As CLS_PERIODO = mPERIODO
            Dim DiasP As Integer = 0
            If oCon.Item("DPXP").Capturado Then
                oCon.Item("DPXP").Total = oCon.Item("DPXP").Cap1
            Else
                Dim oQuery As String = ""
                Dim FI As Date
                Dim FF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FI = oPer.FechaCorteInicial
                    FF = oPer.FechaCorteFinal
                Else
                    FI = oPer.FechaInicial
                    FF = oPer.FechaFinal
                End If
                If oTrab.FechaUltimoMov >= FI And oTrab.FechaUltimoMov <= FF Then
                    FI = oTrab.FechaUltimoMov
                End If
                oQuery = "(cve146='" & Replace(oTrab.Clave.Trim, "'", "''") & "') and (fha194>='" & _
                Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & _
                "') and (tipo ='PP')"
                DiasP = gdtAUSENTISMOSc.Select(oQuery).Length
                oCon.Item("DPXP").Cap1 = DiasP
                oCon.Item("DPXP").Total = DiasP
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts general-illness incapacity days (clasificacion 'E', tipo 'I') from gdtINCAPACIDADES.
    ''' It runs only when PagoVigencia is "NO" and no value was captured. The window comes from
    ''' TipoCorteIncapacidades, not the absence setting, and the filter uses the columns
    ''' CLAVE_TRABAJADOR and FECHA.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPer As CLS_PERIODO = mPERIODO
            Dim IncTotal As Integer = 0
            If oCon.Item("DINCAP").Capturado Then
                oCon.Item("DINCAP").Total = oCon.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim oQuery As String = ""
                    Dim FI As Date
                    Dim FF As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FI = oPer.FechaCorteInicial
                        FF = oPer.FechaCorteFinal
                    Else
                        FI = oPer.FechaInicial
                        FF = oPer.FechaFinal
                    End If
                    If oTrab.FechaUltimoMov >= FI And oTrab.FechaUltimoMov <= FF Then
                        FI = oTrab.FechaUltimoMov
                    End If
                    oQuery = "(CLAVE_TRABAJADOR='" & Replace(oTrab.Clave.Trim, "'", "''") & "') and (FECHA>='" & _
                    Format(FI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & _
                    "') and (tipo ='I') and (clasificacion = 'E')"
                    IncTotal = gdtINCAPACIDADES.Select(oQuery).Length

                    'CORECCION PARA LA CATEGORIA ESPECIAL DONDE PUEDE TENER MAS DE 6 INCAPACIDADES PARA AFECTRSE Y DESARROLLO
                    If Mid(oPer.Categoria, 1, 1) = "S" And IncTotal > 6 Then
                        ' A period category starting with "S" caps the count at 6. This cap and
                        ' the 15-day cap below can never both apply, because they test different
                        ' first letters.
                        IncTotal = 6
                    End If

                    'AUMENTANDO EL TOPE DE INCAPACIDAD PARA LA CATEGORIA DE CONFIANZA
                    If Mid(oPer.Categoria, 1, 1) = "Q" And oTrab.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza = True And IncTotal > 15 Then
                        ' The 15-day cap applies only when the category starts with "Q", the
                        ' worker's CategoriaFactor is "C" and PagoConfianza is on. For example, 20
                        ' rows give 15 with PagoConfianza true but remain 20 with it false.
                        IncTotal = 15
                    End If
                    ' Storing the count in Cap1 as well as Total leaves the computed figure
                    ' visible in the captured field even though Capturado was false.
                    oCon.Item("DINCAP").Cap1 = IncTotal
                    oCon.Item("DINCAP").Total = IncTotal
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors c_DINCAP_DiasIncapacidadEG step for step, including the window choice and both caps,
    ''' but counts maternity incapacities (clasificacion 'M') and writes concept DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPer As CLS_PERIODO = mPERIODO
            Dim IncTotal As Integer = 0
            If oCon.Item("DIASM").Capturado Then
                oCon.Item("DIASM").Total = oCon.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim oQuery As String = ""
                    Dim FI As Date
                    Dim FF As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FI = oPer.FechaCorteInicial
                        FF = oPer.FechaCorteFinal
                    Else
                        FI = oPer.FechaInicial
                        FF = oPer.FechaFinal
                    End If
                    If oTrab.FechaUltimoMov >= FI And oTrab.FechaUltimoMov <= FF Then
                        FI = oTrab.FechaUltimoMov
                    End If
                    oQuery = "(CLAVE_TRABAJADOR='" & Replace(oTrab.Clave.Trim, "'", "''") & "') and (FECHA>='" & _
                    Format(FI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & _
                    "') and (tipo ='I') and (clasificacion = 'M')"
                    ' Rows in gdtINCAPACIDADES that match the worker, the date range, tipo 'I' and
                    ' clasificacion 'M' are counted as maternity days.
                    IncTotal = gdtINCAPACIDADES.Select(oQuery).Length

                    'CORECCION PARA LA CATEGORIA ESPECIAL DONDE PUEDE TENER MAS DE 6 INCAPACIDADES PARA AFECTRSE Y DESARROLLO
                    If Mid(oPer.Categoria, 1, 1) = "S" And IncTotal > 6 Then
                        IncTotal = 6
                    End If

                    'AUMENTANDO EL TOPE DE INCAPACIDAD PARA LA CATEGORIA DE CONFIANZA
                    If Mid(oPer.Categoria, 1, 1) = "Q" And oTrab.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza = True And IncTotal > 15 Then
                        IncTotal = 15
                    End If
                    oCon.Item("DIASM").Cap1 = IncTotal
                    oCon.Item("DIASM").Total = IncTotal
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region


End Class
