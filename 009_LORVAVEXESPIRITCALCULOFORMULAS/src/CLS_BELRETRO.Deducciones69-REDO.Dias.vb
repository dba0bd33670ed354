' Payroll formula methods for deductions and day counters. Each takes a worker, a period and a
' concept collection, and writes its result into the collection entry whose code it handles, so
' every method returns Nothing. Most deductions copy a captured amount into Total. A few compute
' one: unpaid hours from the daily salary, an overdraft fetched through CLS_CONCEPTO.GetSobreGiro,
' and a cash rounding that moves cents from TOTA into REDO and DEDU. The day counters count rows
' in the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES within a date window chosen
' by gPARAMS02 settings. Every error is caught and shown in a message box instead of being raised,
' so a failing formula leaves its concept as it was.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_BELRETRO

    Implements I_FORMULARIO

#Region "Format de la formula 77"
    ''' <summary>
    ''' Captured pass-through. When the concept is flagged Capturado, Total takes Cap1 unchanged,
    ''' for example Cap1 250 gives Total 250. When it is not flagged, Total is neither reset nor
    ''' recalculated, so whatever value it already held remains. A missing "77" entry in the
    ''' collection ends in the catch block below.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                End If
            End With
        Catch ex As Exception
            ' The message carries the method name so the user can tell which formula failed. The
            ' calculation that called this method carries on.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula 78"
    ''' <summary>
    ''' Same captured pass-through as concept 77, applied to concept "78"; an uncaptured concept
    ''' keeps its previous Total.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 78A"
    ''' <summary>
    ''' Concept keys are strings, so "78A" is a separate entry from "78" and gets its own Capturado
    ''' flag and Cap1.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 79"
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 80"
    ''' <summary>
    ''' Captured pass-through for concept "80"; there is no check on the sign or size of Cap1, so
    ''' any captured amount becomes the Total as is.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 81"
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 82"
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 83"
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 84"
    ''' <summary>
    ''' Captured pass-through for concept "84"; Total is written only when Capturado is true.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 84A"
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 69"
    ''' <summary>
    ''' Captured pass-through for concept "69"; an uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 73 Cuota EMME"
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 77 Horas no laboradas"
    ''' <summary>
    ''' Unpaid hours deduction on concept "77", the same key that d_77_CUOTA_SINDICAL_MUSICOS_
    ''' writes. Whichever of the two runs later sets the Total that remains. Cap1 holds a number of
    ''' hours and Cap2 a direct amount.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Resetting first means an uncaptured concept, or one captured with both fields at
                ' zero, ends with Total 0 instead of a value left from an earlier run.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' The hourly rate is the daily salary over an 8-hour day. For example,
                        ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' A nonzero Cap2 is checked after Cap1 and so replaces the hours-based amount.
                    ' With Cap1 3 and Cap2 120, Total ends as 120.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula 85"
    ''' <summary>
    ''' Captured pass-through for concept "85"; Total changes only when the concept is captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 86"
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 87 FONDO FIJO"
    ''' <summary>
    ''' Captured pass-through for concept "87"; Total changes only when the concept is captured.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 90 DESC ANTICIPO NOMINA"
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 91 DESC ANTICIPO NOMINA"
    ''' <summary>
    ''' Captured pass-through for concept "91"; it keeps its own Capturado flag and Cap1, apart from
    ''' concept "90".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "Format de la formula 99 SobreGiro"
    ''' <summary>
    ''' The overdraft does not depend on Capturado. Each run overwrites Cap1 with the value from
    ''' GetSobreGiro, keyed by the trimmed worker key, the period's current sequence and the period
    ''' key. Any amount typed into Cap1 is therefore replaced, and Total always mirrors the fetched
    ''' value.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula REDO_REDONDEO"
    ''' <summary>
    ''' Cash rounding for workers whose pay type, trimmed and upper-cased, is EFECTIVO; other pay
    ''' types leave TOTA, REDO and DEDU untouched. TOTA and DEDU must already hold their final
    ''' amounts when this runs, because it splits the net total into a whole amount plus a residue.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 decimals uses the .NET default to-even rule for midpoints.
                    ' So 1234.5 becomes 1234, 1235.5 becomes 1236, and 1234.56 becomes 1235.
                    Dim VALOR As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim TOTA As Double = .Item("TOTA").Total - VALOR
                    ' Rounding the difference to 2 decimals removes binary floating-point noise
                    ' from the subtraction, so 1234.30 - 1234 is stored as 0.30. With TOTA 1234.56
                    ' the residue is -0.44.
                    TOTA = Math.Round(TOTA, 2)
                    .Item("REDO").Total = TOTA
                    .Item("TOTA").Total = VALOR
                    ' The residue is added to DEDU, keeping deductions in step with the lowered or
                    ' raised net. For TOTA 1234.30, REDO is 0.30, TOTA becomes 1234 and DEDU grows
                    ' by 0.30. For TOTA 1234.56, REDO is -0.44, TOTA becomes 1235 and DEDU drops
                    ' by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula DIASF_DiasFaltaInjustificada"
    ''' <summary>
    ''' Days of unjustified absence. A captured Cap1 takes priority. Otherwise the days are counted
    ''' only when gPARAMS02.PagoVigencia is exactly "NO". With any other setting and no capture,
    ''' both Cap1 and Total keep their previous values. mDias stays 0 on the captured path.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mCondicion As String
                    Dim mFechaInicial, mFechaFinal As Date
                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    ' When the worker's last movement date falls inside the window, the window
                    ' starts there, so absences before it are not counted. With a window from the
                    ' 1st to the 15th and FechaUltimoMov on the 10th, only absences from the 10th
                    ' to the 15th count.
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter is a DataTable.Select expression on the worker key, a date range
                    ' with both dates written as dd/MM/yyyy literals, and tipo 'F'. Each matching
                    ' row counts as one day.
                    mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                    mDias = gdtFALTAS.Select(mCondicion).Length
                    ' For payroll type "1" the count is capped at 6, so 8 matching rows give 6;
                    ' other payroll types are not capped.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                        mDias = 6
                    End If
                    ' Storing the count in Cap1 as well as Total leaves the computed value where a
                    ' captured value would sit.
                    .Item("DIASF").Cap1 = mDias
                    .Item("DIASF").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula DPXP_DiasPermisoPaternidad"
    ''' <summary>
    ''' Paternity leave days. Unlike the other counters there is no PagoVigencia condition, so an
    ''' uncaptured concept is always recounted. Rows come from gdtAUSENTISMOSc with tipo 'PP',
    ''' within the same absence window and last-movement adjustment, and there is no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim mCondicion As String
                    Dim mFechaInicial, mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    mDias = gdtAUSENTISMOSc.Select(mCondicion).Length
                    .Item("DPXP").Cap1 = mDias
                    .Item("DPXP").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula DINCAP_DiasIncapacidadEG"
    ''' <summary>
    ''' General-illness incapacity days. The window comes from TipoCorteIncapacidades rather than
    ''' the absence setting. The count is taken from gdtINCAPACIDADES, whose columns are
    ''' CLAVE_TRABAJADOR and FECHA, filtered by tipo 'I' and clasificacion 'E'. There is no cap on
    ''' the count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mCondicion As String
                    Dim mFechaInicial, mFechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Each incapacity row matching the worker, the date range and classification
                    ' 'E' counts as one day.
                    mCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    mDias = gdtINCAPACIDADES.Select(mCondicion).Length
                    .Item("DINCAP").Cap1 = mDias
                    .Item("DINCAP").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula DIASM_DiasIncapacidadMaternidad"
    ''' <summary>
    ''' Maternity incapacity days, counted like DINCAP but with clasificacion 'M'. A captured value
    ''' wins, and counting happens only when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mCondicion As String
                    Dim mFechaInicial, mFechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The classification letter is the only difference from the DINCAP and DIAST
                    ' filters, so one row falls into only one of the three counts.
                    mCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    mDias = gdtINCAPACIDADES.Select(mCondicion).Length
                    .Item("DIASM").Cap1 = mDias
                    .Item("DIASM").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula DIAST_DiasIncapacidadRT"
    ''' <summary>
    ''' Work-risk incapacity days, counted like DINCAP with clasificacion 'T' and the
    ''' TipoCorteIncapacidades window. There is no cap on the count.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mCondicion As String
                    Dim mFechaInicial, mFechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    mCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    mDias = gdtINCAPACIDADES.Select(mCondicion).Length
                    .Item("DIAST").Cap1 = mDias
                    .Item("DIAST").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Format de la formula DIASO_DiasPermisoSolidario"
    ''' <summary>
    ''' Solidarity leave days. The count comes from gdtFALTAS with tipo 'O', using the absence
    ''' window, the last-movement adjustment and the PagoVigencia condition, as DIASF does.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mDias As Integer = 0
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mCondicion As String
                    Dim mFechaInicial, mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                    mDias = gdtFALTAS.Select(mCondicion).Length
                    ' Same cap as DIASF: payroll type "1" never records more than 6 solidarity
                    ' days, for example 9 rows give 6.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                        mDias = 6
                    End If
                    .Item("DIASO").Cap1 = mDias
                    .Item("DIASO").Total = mDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
#End Region


End Class
