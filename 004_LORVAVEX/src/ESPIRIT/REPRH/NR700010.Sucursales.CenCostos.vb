' Loads, checks and sends branch and cost-center catalogs to the data layer, working through the
' form's shared DataTable dt. For cost centers, CatCenCostos defines dt's columns and grid styles,
' Cargar_CenCostos fills dt from a spreadsheet, and Exportar_CenCostos pushes each row through
' CLS_CATALOGOS. Branch rows already in dt are checked by Revisar_Sucursales and sent by
' Exportar_Sucursales in the same row-by-row way. The form-level _linea and _cmp hold the current
' row id and column so error messages can point at them. When the operation combo's first entry is
' selected, each export sends one blank "I" call before the per-row "C" calls.
#Region "Imports"
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel
Imports LORVAVEX.PROCNASA.DataLayer
#End Region

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

#Region "Importar Catalogos"


    ''' <summary>
    ''' Sends each row of dt to ImportaCatSucursales and stops at the first True result, which the
    ''' code treats as failure. The export button is disabled only after every row has gone through.
    ''' </summary>
    Private Sub Exportar_Sucursales()
        Dim obj As New CLS_CATALOGOS
        Dim reg As DataRow
        Try
            ' With the first operation entry selected, one "I" call with every field blank or zero
            ' goes out before any row. A True result aborts before the loop starts.
            If cmbOperacion.SelectedIndex = 0 Then
                obj.linea = 0
                obj.CveRegPatronal = ""
                obj.CveEmpresa = ""
                obj.CveSucursal = ""
                obj.Descripcion = ""
                obj.Calle = ""
                obj.Numero = ""
                obj.Colonia = ""
                obj.Poblacion = ""
                obj.Municipio = ""
                obj.Estado = ""
                obj.Cp = ""
                obj.Telefono1 = ""
                obj.Telefono2 = ""
                obj.Telefono3 = ""
                obj.NomComercial = ""
                obj.Gerente = ""
                obj.Representante = ""
                obj.Ocupacion = ""
                obj.Representante2 = ""
                obj.Ocupacion2 = ""
                obj.Cuenta = ""
                obj.SubCveEmpresa = ""
                obj.formulario = ""
                obj.ReciboNet = 0
                obj.AuditaNet = 0
                obj.Guardata = 0
                obj.Comman = 0
                obj.Operacion = "I"
                If obj.ImportaCatSucursales() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True
            ' dt must already hold every column read below. A missing column throws and lands in
            ' the Catch, which reports the last row id reached.
            For Each reg In dt.Rows
                With obj
                    ' The id comes from the row rather than a counter, so the error label shows
                    ' the row's own id. The value sent as linea is one higher, e.g. id 7 goes out
                    ' as linea 8.
                    _linea = CInt(reg("id"))
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    ' DoEvents lets the label repaint during the long loop, but it also lets the
                    ' form handle other input while rows are being sent.
                    Application.DoEvents()
                    .linea = _linea + 1
                    ' IIf evaluates both branches, which is harmless here since reading a DBNull
                    ' cell does not throw. Null text cells become empty strings.
                    .CveRegPatronal = IIf(Not IsDBNull(reg("registro")), reg("registro"), "")
                    .CveEmpresa = IIf(Not IsDBNull(reg("cve_empresa")), reg("cve_empresa"), "")
                    .CveSucursal = IIf(Not IsDBNull(reg("cve_sucursal")), reg("cve_sucursal"), "")
                    .Descripcion = IIf(Not IsDBNull(reg("nombre")), reg("nombre"), "")
                    .Calle = IIf(Not IsDBNull(reg("calle")), reg("calle"), "")
                    .Numero = IIf(Not IsDBNull(reg("numero")), reg("numero"), "")
                    .Colonia = IIf(Not IsDBNull(reg("colonia")), reg("colonia"), "")
                    .Poblacion = IIf(Not IsDBNull(reg("poblacion")), reg("poblacion"), "")
                    .Municipio = IIf(Not IsDBNull(reg("municipio")), reg("municipio"), "")
                    .Estado = IIf(Not IsDBNull(reg("estado")), reg("estado"), "")
                    .Cp = IIf(Not IsDBNull(reg("cp")), reg("cp"), "")
                    ' Null telephone cells default to "0" rather than to "" as the other text
                    ' fields do.
                    .Telefono1 = IIf(Not IsDBNull(reg("telefono1")), reg("telefono1"), "0")
                    .Telefono2 = IIf(Not IsDBNull(reg("telefono2")), reg("telefono2"), "0")
                    .Telefono3 = IIf(Not IsDBNull(reg("telefono3")), reg("telefono3"), "0")
                    .NomComercial = IIf(Not IsDBNull(reg("nom_comercial")), reg("nom_comercial"), "")
                    .Gerente = IIf(Not IsDBNull(reg("gerente")), reg("gerente"), "")
                    .Representante = IIf(Not IsDBNull(reg("representante1")), reg("representante1"), "")
                    .Ocupacion = IIf(Not IsDBNull(reg("ocupacion1")), reg("ocupacion1"), "")
                    .Representante2 = IIf(Not IsDBNull(reg("representante2")), reg("representante2"), "")
                    .Ocupacion2 = IIf(Not IsDBNull(reg("ocupacion2")), reg("ocupacion2"), "")
                    .Cuenta = IIf(Not IsDBNull(reg("cta_contable")), reg("cta_contable"), "")
                    .SubCveEmpresa = IIf(Not IsDBNull(reg("subcveempresa")), reg("subcveempresa"), "")
                    .formulario = IIf(Not IsDBNull(reg("formulario")), reg("formulario"), "")
                    ' The four flag columns default to the number 0 when null.
                    .ReciboNet = IIf(Not IsDBNull(reg("recibonet")), reg("recibonet"), 0)
                    .AuditaNet = IIf(Not IsDBNull(reg("auditanet")), reg("auditanet"), 0)
                    .Guardata = IIf(Not IsDBNull(reg("guardata")), reg("guardata"), 0)
                    .Comman = IIf(Not IsDBNull(reg("comman")), reg("comman"), 0)
                    ' "C" marks a per-row call, distinct from the single "I" call above. obj is
                    ' reused across rows, so every field is reassigned on each pass to avoid
                    ' carrying values over.
                    .Operacion = "C"
                    If .ImportaCatSucursales() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch err As Exception
            ' The label stays visible with the last id reached so the user can find the failing
            ' row.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every row through ValidaIntegridadCatalogos without stopping at failures, then tells
    ''' ValidaErrores whether any row failed. InicializaRevisionCatalogos runs first to prepare the
    ''' auxiliary review tables.
    ''' </summary>
    Private Sub Revisar_Sucursales()
        Dim reg As DataRow
        Dim obj As CLS_CATALOGOS
        Dim hayError As Boolean = False
        obj = New CLS_CATALOGOS
        Try
            Label3.Visible = True

            'inicia tablas auxiliares pare revision
            InicializaRevisionCatalogos()

            For Each reg In dt.Rows
                With obj
                    _linea = CInt(reg("id"))
                    Label3.Text = "Revisando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()
                    .Operacion = "CS"
                    ' Unlike the export, linea here is the row id itself, not id plus one.
                    .linea = _linea
                    ' The registro column goes into CveLogin in this check, whereas the export
                    ' sends it as CveRegPatronal.
                    .CveLogin = IIf(Not IsDBNull(reg("registro")), reg("registro"), "")

                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(reg("cve_empresa")), reg("cve_empresa"), "")
                    .CveSucursal = IIf(Not IsDBNull(reg("cve_sucursal")), reg("cve_sucursal"), "")
                    .CveDepartamento = ""
                    .CveCentroCosto = ""

                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Clase tells the check whether the first operation entry ("I") or another
                    ' entry ("C") is selected.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")

                    '' parametros empleados obsoleto
                    .descanso1 = ""
                    .descanso2 = ""
                    ' These employee parameters are filled with the text "0" and empty strings, so
                    ' no value is left over from an earlier use of the object.
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"
                    _error = .ValidaIntegridadCatalogos()
                    ' hayError only ever turns True, so one failing row is enough for
                    ' ValidaErrores to receive True even if later rows pass.
                    If _error Then
                        hayError = True
                    End If
                End With
            Next

            ValidaErrores(hayError)

        Catch err As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub
#End Region


#Region "Catalogo de Centro de Costos"
    '****************************************************************
    ' INICIO DE CATALOGOS DE CENTROS DE COSTOS             13/OCT/2009 */
    '****************************************************************'
    Private Sub CatCenCostos()
        Dim column As DataGridTextBoxColumn

        ' Clear removes the rows and Columns.Clear drops the schema, so dt is rebuilt with only
        ' the five columns below. Cargar_CenCostos relies on this schema.
        dt.Clear()
        dt.Columns.Clear()

        Me.dt.Columns.Add("id", GetType(System.Int32))
        Me.dt.Columns.Add("cve_empresa", GetType(System.String))
        Me.dt.Columns.Add("cve_centro", GetType(System.String))
        Me.dt.Columns.Add("nombre", GetType(System.String))
        Me.dt.Columns.Add("cta_contable", GetType(System.String))

        ' Old column styles are removed so that styles from a previously shown catalog do not stay
        ' in the grid.
        TableStyle1.GridColumnStyles.Clear()

        column = New DataGridTextBoxColumn()
        column.HeaderText = "Id"
        ' NullText "" shows null cells as blank instead of the grid's default null marker.
        column.NullText = ""
        column.Width = 25
        ' MappingName must match a dt column name exactly, or the style does not bind to that
        ' column.
        column.MappingName = "id"
        column.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn()
        column.HeaderText = "cve_empresa"
        column.NullText = ""
        column.Width = 50
        column.MappingName = "cve_empresa"
        column.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn()
        column.HeaderText = "cve_centro"
        column.NullText = ""
        column.Width = 180
        column.MappingName = "cve_centro"
        column.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn()
        column.HeaderText = "nombre"
        column.NullText = ""
        column.Width = 40
        column.MappingName = "nombre"
        column.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn()
        column.HeaderText = "cta_contable"
        column.NullText = ""
        column.Width = 40
        column.MappingName = "cta_contable"
        column.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(column)

    End Sub

    ''' <summary>
    ''' Reads the file named in txtarchivo into dt, one row per spreadsheet row whose first cell is
    ''' not blank, then passes dt to verleidos. It only clears rows, so CatCenCostos must have set
    ''' dt's columns first. A blank file name does nothing.
    ''' </summary>
    Private Sub Cargar_CenCostos()
        Dim reg As DataRow
        Dim rowClonado As DataRow
        Dim dsExcel As DataSet

        If Not (txtarchivo.Text.Trim = String.Empty) Then
            Try
                lblcargando.Visible = True
                Application.DoEvents()
                dt.Clear()
                Try
                    If Not (txtarchivo.Text.Trim = String.Empty) Then
                        ' _cmp starts as "Archivo", so a failure while opening the file reports
                        ' that word as the column.
                        _cmp = "Archivo"
                        dsExcel = GetExcelData(txtarchivo.Text.Trim)
                        ' Only the first table of the returned DataSet is used.
                        dtExcel = dsExcel.Tables(0)

                        'aqui comienzo a recorrer el datatable
                        pbar.Value = 0
                        ' The maximum counts all rows, but PerformStep runs only for kept rows, so
                        ' skipped rows leave the bar short of full.
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0
                        For Each reg In dtExcel.Rows
                            ' Rows with a blank first cell are skipped and take no id, so first
                            ' cells "A", "", "B" become ids 1 and 2.
                            If reg(0).ToString.Trim <> "" Then
                                _linea += 1
                                rowClonado = dt.NewRow()
                                rowClonado("id") = _linea
                                ' _cmp is set before each cell copy so the message names the
                                ' column index being read when it threw. For example, a sheet with
                                ' only three columns fails with Col: 3.
                                _cmp = "0"
                                rowClonado("cve_empresa") = reg(0)
                                _cmp = "1"
                                rowClonado("cve_centro") = reg(1)
                                _cmp = "2"
                                rowClonado("nombre") = reg(2)
                                _cmp = "3"
                                rowClonado("cta_contable") = reg(3)
                                dt.Rows.Add(rowClonado)
                                pbar.PerformStep()
                            End If
                        Next
                        Call verleidos(dt)
                    End If
                Catch err As Exception
                    ' Errors while reading report the file name, the last id and the column. The
                    ' outer Catch only sees errors raised outside this inner block.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End Try
            Catch err As Exception
                MessageBox.Show("Cargar_CenCostos: " & err.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the branch export, with four fields. An optional blank "I" call
    ''' comes first, then one "C" call per dt row, aborting at the first True result.
    ''' </summary>
    Private Sub Exportar_CenCostos()
        Dim obj As New CLS_CATALOGOS
        Dim reg As DataRow
        Try
            If cmbOperacion.SelectedIndex = 0 Then
                obj.linea = 0
                obj.CveCentroCosto = ""
                obj.CveEmpresa = ""

                obj.Descripcion = ""
                obj.Cuenta = ""
                obj.Operacion = "I"
                ' A True result from ImportaCatCenCostos is treated as failure. Here it ends the
                ' import with the abort message, as inside the loop.
                If obj.ImportaCatCenCostos() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True
            For Each reg In dt.Rows
                With obj
                    _linea = CInt(reg("id"))
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' As with branches, linea is the row id plus one, so the row with id 3 is sent
                    ' as linea 4.
                    .linea = _linea + 1
                    .CveEmpresa = IIf(Not IsDBNull(reg("cve_empresa")), reg("cve_empresa"), "")
                    .CveCentroCosto = IIf(Not IsDBNull(reg("cve_centro")), reg("cve_centro"), "")
                    .Descripcion = IIf(Not IsDBNull(reg("nombre")), reg("nombre"), "")
                    .Cuenta = IIf(Not IsDBNull(reg("cta_contable")), reg("cta_contable"), "")
                    .Operacion = "C"
                    If .ImportaCatCenCostos() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            ' Disabling the button after a full run keeps the same loaded rows from being exported
            ' again through it.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch err As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region


End Class
End Namespace
