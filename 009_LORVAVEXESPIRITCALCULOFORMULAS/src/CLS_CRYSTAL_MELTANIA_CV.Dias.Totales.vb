' Counts a worker's incapacity, absence, leave, rest and vacation days for a pay period, then
' derives payroll days and the exempt part of social welfare. Each method reads a worker, a period
' and a concept collection and writes its result into the concepts' Cap1 and Total fields; the
' functions themselves return Nothing. Most counters share one pattern: a captured concept keeps
' its Cap1, nothing is computed unless gPARAMS02.PagoVigencia is "NO", and entries are counted in
' a global table over a date window. c_DAUS_DiasDeAusentismos, c_DNOM_DiasDeNomina and
' c_49_PREVISION_SOCIAL_ read totals the other methods write, so they reflect those only if they
' run afterwards.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms

Imports MinetraCore.v5._2._5._2
Imports Evrera.v5._2._5._2
Imports MinetraLogic.v5._2._5._2

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO



    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            ' A captured concept wins: its Total is set from Cap1 and the count is skipped. This
            ' check comes before the PagoVigencia gate, so captured values apply under any
            ' setting.
            If oCONCEPTOS("DIAST").Capturado Then
                oCONCEPTOS("DIAST").Total = oCONCEPTOS("DIAST").Cap1
                Return Nothing
            End If
            ' The count only runs when PagoVigencia is exactly "NO"; any other value leaves DIAST
            ' as it already was.
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String

            ' With "A", the period's cut-off dates bound the window; any other value uses the
            ' period's own start and end dates.
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            ' A last movement inside the window moves the window start up to it. Example: a window
            ' of 01/03 to 15/03 with FechaUltimoMov 08/03 becomes 08/03 to 15/03. A last movement
            ' of 20/02 lies outside, so the window stays unchanged.
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            ' Both date bounds are inclusive, and the worker key is trimmed before it goes into
            ' the filter text.
            lWHERE = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (FECHA>='" & Format(lFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
            lCantidad = gdtINCAPACIDADES.Select(lWHERE).Length
            ' Periods whose category starts with "S" are capped at 6 days. Example: 8 matching
            ' entries give 6.
            If Mid(oPERIODO.Categoria, 1, 1) = "S" And lCantidad > 6 Then lCantidad = 6
            ' In a category starting with "Q", the cap is 15 only if CategoriaFactor is "C" and
            ' PagoConfianza is set. Example: 18 entries give 15; with PagoConfianza off they stay
            ' 18.
            If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lCantidad > 15 Then lCantidad = 15
            ' Cap1 is written along with Total, which makes the computed count look like a
            ' captured value to later readers of Cap1.
            oCONCEPTOS("DIAST").Cap1 = lCantidad
            oCONCEPTOS("DIAST").Total = lCantidad
        Catch ex As Exception
            ' Errors go to a message box and are not rethrown, so DIAST keeps whatever was written
            ' before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as DIAST, but the window comes from TipoCorteAusentismo and the count is of
    ''' gdtFALTAS entries with tipo O, matched on the cve146 and fha194 columns.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0

            If oCONCEPTOS("DIASO").Capturado Then
                oCONCEPTOS("DIASO").Total = oCONCEPTOS("DIASO").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='O')"
            lCantidad = gdtFALTAS.Select(lWHERE).Length
            ' The 6-day cap here depends on the worker's ClaveTipoNomina being "1" after trimming,
            ' not on the period category.
            If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
            oCONCEPTOS("DIASO").Cap1 = lCantidad
            oCONCEPTOS("DIASO").Total = lCantidad


        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS entries with tipo P and writes them to DIASP. It has the same window,
    ''' gating and 6-day cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DIASP").Capturado Then
                oCONCEPTOS("DIASP").Total = oCONCEPTOS("DIASP").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='P')"
            lCantidad = gdtFALTAS.Select(lWHERE).Length
            If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
            oCONCEPTOS("DIASP").Cap1 = lCantidad
            oCONCEPTOS("DIASP").Total = lCantidad

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS entries with tipo R and writes them to DIASR. It has the same window,
    ''' gating and 6-day cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DIASR").Capturado Then
                oCONCEPTOS("DIASR").Total = oCONCEPTOS("DIASR").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='R')"
            lCantidad = gdtFALTAS.Select(lWHERE).Length
            If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
            oCONCEPTOS("DIASR").Cap1 = lCantidad
            oCONCEPTOS("DIASR").Total = lCantidad

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS entries with tipo S and writes them to DIASS. It has the same window,
    ''' gating and 6-day cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DIASS").Capturado Then
                oCONCEPTOS("DIASS").Total = oCONCEPTOS("DIASS").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
            lCantidad = gdtFALTAS.Select(lWHERE).Length
            If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
            oCONCEPTOS("DIASS").Cap1 = lCantidad
            oCONCEPTOS("DIASS").Total = lCantidad

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS instead of counting table entries. Each of its inputs
    ''' must already hold its value when this runs.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            ' There is no Capturado check here, so when PagoVigencia is "NO" any captured DAUS is
            ' overwritten.
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov

            ' Cap1 and Total are summed separately. Example: DIASF 1, DIASO 0, DIASP 2, DIASR 1,
            ' DIASS 0 gives a DAUS total of 4. DINCAP, DIASM and DIAST are not part of this sum.
            oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 +
                oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 +
                oCONCEPTOS("DIASS").Cap1
            oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total +
                oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total +
                oCONCEPTOS("DIASS").Total
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc entries with tipo C into DIASC. No cap applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DIASC").Capturado Then
                oCONCEPTOS("DIASC").Total = oCONCEPTOS("DIASC").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
            lCantidad = gdtAUSENTISMOSc.Select(lWHERE).Length
            ' Only Total is written, so Cap1 keeps its previous value. c_DNOM_DiasDeNomina later
            ' subtracts this Total from the laborable days.
            oCONCEPTOS("DIASC").Total = lCantidad
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc entries with tipo D into DDESC.Total, with no cap, using the same
    ''' absence window as the other counters.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DDESC").Capturado Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
                "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
            lCantidad = gdtAUSENTISMOSc.Select(lWHERE).Length
            oCONCEPTOS("DDESC").Total = lCantidad
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtAUSENTISMOSc entries with tipo X into DIASX.Total, with no cap and the same
    ''' absence window.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DIASX").Capturado Then
                oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
                Return Nothing
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then Return Nothing
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " &
            "and (fha194>='" & Format(lFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (tipo ='X')"
            lCantidad = gdtAUSENTISMOSc.Select(lWHERE).Length
            oCONCEPTOS("DIASX").Total = lCantidad
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other counters, this one has no PagoVigencia gate, so it counts in every mode.
    ''' Its window follows TipoCorteVacaciones, and it matches gdtVACACIONES entries by
    ''' CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO V.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim lCantidad As Integer = 0
            If oCONCEPTOS("DVAC").Capturado Then
                oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                Return Nothing
            End If
            Dim lFechaI As Date
            Dim lFechaF As Date
            Dim lWHERE As String
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                lFechaI = oPERIODO.FechaCorteInicial
                lFechaF = oPERIODO.FechaCorteFinal
            Else
                lFechaI = oPERIODO.FechaInicial
                lFechaF = oPERIODO.FechaFinal
            End If
            If oTRABAJADOR.FechaUltimoMov >= lFechaI And oTRABAJADOR.FechaUltimoMov <= lFechaF Then lFechaI = oTRABAJADOR.FechaUltimoMov
            lWHERE = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') " &
                        "and (FECHA>='" & Format(lFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            lCantidad = gdtVACACIONES.Select(lWHERE).Length
            oCONCEPTOS("DVAC").Total = lCantidad
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Computes payroll days (DNOM) from days worked, minus vacation, paid leave and absence
    ''' concepts, never going below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim lFaltas As Double = 0
        Dim lIncapacidad As Double = 0
        Dim lLaborados As Double = 0

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            ' Priority order: a captured DNOM is used first and is also copied to DVIG; then a
            ' captured DVIG; then the PagoVigencia mode.
            If lCONCEPTOS("DNOM").Capturado Then
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DNOM").Cap1
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DNOM").Cap1
            ElseIf lCONCEPTOS("DVIG").Capturado Then
                ' The copy takes DVIG's Total, not its Cap1.
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' When PagoVigencia is "SI", lFaltas and lIncapacidad are still 0, so DNOM =
                ' DiasTrabajados − DVAC + SEPD. Example: 15 − 2 + 1 = 14.
                lCONCEPTOS("DNOM").Total =
                lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                lLaborados = lCONCEPTOS("DNOM").Total
                lCONCEPTOS("DNOM").Total = lLaborados - (lFaltas + lIncapacidad) + lCONCEPTOS("SEPD").Total
            Else
                ' This branch covers PagoVigencia "NO" and any other value. SEPD is added to the
                ' days worked, and the vacation and paid-leave totals are grouped in lFaltas.
                lLaborados = lTRABAJADOR.DiasTrabajados + lCONCEPTOS("SEPD").Total
                lFaltas = lCONCEPTOS("DVAC").Total + lCONCEPTOS("DIASC").Total
                lIncapacidad = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total +
                    lCONCEPTOS("DIAST").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total +
                    lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total

                ' Example: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 1 give 15 − 3 = 12, clamped
                ' to 0 if negative.
                lCONCEPTOS("DNOM").Total = lLaborados - lFaltas
                If lCONCEPTOS("DNOM").Total < 0 Then lCONCEPTOS("DNOM").Total = 0

                ' The computed Totals are copied into Cap1 so that each concept's Cap1 matches its
                ' Total after this method runs.
                lCONCEPTOS("DIASF").Cap1 = lCONCEPTOS("DIASF").Total
                lCONCEPTOS("DINCAP").Cap1 = lCONCEPTOS("DINCAP").Total
                lCONCEPTOS("DIASM").Cap1 = lCONCEPTOS("DIASM").Total
                lCONCEPTOS("DIAST").Cap1 = lCONCEPTOS("DIAST").Total
                lCONCEPTOS("DIASO").Cap1 = lCONCEPTOS("DIASO").Total
                lCONCEPTOS("DIASP").Cap1 = lCONCEPTOS("DIASP").Total
                lCONCEPTOS("DIASR").Cap1 = lCONCEPTOS("DIASR").Total
                lCONCEPTOS("DIASS").Cap1 = lCONCEPTOS("DIASS").Total
                ' DAUS here spans eight concepts, including DINCAP, DIASM and DIAST, and both
                ' assignments to Total produce the same sum. Example: DIASF 1 and DIAST 2 give 3,
                ' so the 12 above becomes 9.
                lCONCEPTOS("DAUS").Cap1 = lCONCEPTOS("DINCAP").Cap1 + lCONCEPTOS("DIASM").Cap1 + lCONCEPTOS("DIAST").Cap1 +
                    lCONCEPTOS("DIASF").Cap1 + lCONCEPTOS("DIASO").Cap1 + lCONCEPTOS("DIASP").Cap1 +
                    lCONCEPTOS("DIASR").Cap1 + lCONCEPTOS("DIASS").Cap1
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total +
                    lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total +
                    lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total +
                    lCONCEPTOS("DIAST").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total +
                    lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total
                ' This subtraction can go negative; the check after the If block resets it to 0.
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DNOM").Total - lCONCEPTOS("DAUS").Total
            End If
            ' The zero floor applies to every branch, including captured values.
            If lCONCEPTOS("DNOM").Total < 0 Then lCONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            ' The worker key is added to the message so a failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the perception concepts listed in ConceptosPrevisionSocial into concept 49, then
    ''' caps the exempt part EX49 by a daily rate times the days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDias As Integer
        Dim lMaximoExento As Double
        Dim oConcepto As CLS_CONCEPTO
        Dim lClave As String
        Try
            lCONCEPTOS = mCONCEPTOS
            ' The days are payroll days plus DPEND.
            lDias = lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total
            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", otherwise
            ' SalarioMinimoDf; Fix drops the fraction. Example: a rate of 100.5 over 15 days gives
            ' 1507.5, which Fix truncates to 1507.
            lMaximoExento = Fix(CDec(CDbl(IIf(lCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * lDias))

            ' Totals are added to concept 49's existing Total, which is not reset first.
            For Each oConcepto In mCONCEPTOS
                lClave = oConcepto.Clave.Trim & ","
                ' The key is searched with a trailing comma. InStr's position And the Boolean test
                ' is nonzero only when the key is found and the concept type is "P".
                If InStr(gPARAMS02.ConceptosPrevisionSocial, lClave) And (oConcepto.TipoConcepto.Trim = "P") Then
                    lCONCEPTOS("49").Total += oConcepto.Total
                End If
            Next
            ' The social welfare total, up to lMaximoExento, is copied to EX49 as its exempt part.
            lCONCEPTOS("EX49").Total = Math.Min(CDbl(lCONCEPTOS("49").Total), lMaximoExento)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the worker's own DiasVacaciones count instead of a table lookup. The other
    ''' parameters are not used.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lCantidad As Integer

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DVAC").Capturado Then
                ' When captured, Total is copied only if Cap1 is nonzero; a zero Cap1 leaves Total
                ' as it was, and nothing is computed.
                If oCONCEPTOS("DVAC").Cap1 Then oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                Return Nothing
            End If


            ' A count of zero or less leaves DVAC.Total unchanged, so it keeps any value written
            ' earlier.
            lCantidad = oTRABAJADOR.DiasVacaciones
            If lCantidad > 0 Then oCONCEPTOS("DVAC").Total = lCantidad
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        Finally
        End Try
    End Function

End Class
