' Loads division and department catalogs from a spreadsheet into the form's shared table dt,
' checks rows through CLS_CATALOGOS, and sends them one by one to the catalog import calls. For
' each catalog, a Cat method rebuilds dt's columns and the grid style, a Cargar method fills dt
' from the first table returned by CLS_Excel.GetExcelData, a Revisar method validates every row,
' and an Exportar method sends the rows. The form fields dt, dtExcel, _linea, _cmp and _error
' carry state between these steps. _linea and _cmp record the row and column being handled so
' error messages can point at them. The loaders write by column name, so the matching Cat method
' must run first.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports LORVAVEX.Data
Imports Microsoft.VisualBasic

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

#Region "DIVISIONES"

    ''' <summary>
    ''' Validates each row with operation "CCC", passing only the company key and the cost-center
    ''' key; every other field is blanked or zeroed. It reads the columns id, cve_empresa and
    ''' cve_centro, so dt must have a schema that contains them, such as the one CatDeptos builds. A
    ''' failing row sets Error_ but does not stop the loop, so every row is checked and
    ''' ValidaErrores gets one combined flag at the end.
    ''' </summary>
    Private Sub Revisar_CenCostos()
        Dim Row As DataRow
        Dim Catalogos As CLS_CATALOGOS
        Dim Error_ As Boolean = False
        Catalogos = New CLS_CATALOGOS

        Try


            Label3.Visible = True
            InicializaRevisionCatalogos()

            ' The same CLS_CATALOGOS instance is reused for every row, so every property is
            ' assigned on each pass; a property left unset would keep the previous row's value.
            For Each Row In dt.Rows
                With Catalogos
                    _linea = Row("id")
                    Label3.Text = "Revisando Registro : " + Format(_linea, "#,##0")
                    ' DoEvents lets Label3 repaint during the loop, and it also lets the form
                    ' handle other input while rows are processed.
                    Application.DoEvents()

                    .Operacion = "CCC"

                    .linea = _linea
                    .CveLogin = ""
                    .CveTrab = ""

                    ' IIf evaluates both branches, but both are plain values here: a DBNull cell
                    ' becomes "" and any other value is passed as it is.
                    .CveEmpresa = IIf(IsDBNull(Row("cve_empresa")) = False, Row("cve_empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""

                    .CveCentroCosto = IIf(IsDBNull(Row("cve_centro")) = False, Row("cve_centro"), "")

                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""

                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Clase follows the operation combo: index 0 gives "I" and any other index
                    ' gives "C", the same test the Exportar methods use to decide on their
                    ' preliminary "I" call.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")

                    .descanso1 = ""
                    .descanso2 = ""
                    .Aguinaldo = "0"
                    .Vacaciones = "0"

                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"


                    ' A True result marks the row as failing. It is stored in the shared _error
                    ' field and also latched into the local Error_, so a later passing row cannot
                    ' clear it.
                    _error = .ValidaIntegridadCatalogos()
                    If _error Then
                        Error_ = True
                    End If

                End With
            Next

            ValidaErrores(Error_)

        Catch ex As Exception
            ' _linea still holds the id of the row being processed when the exception was raised,
            ' so the label points at that row.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds dt with the division schema, an integer id plus four text columns, and replaces the
    ''' grid styles so each MappingName matches one of these columns. Existing rows are cleared
    ''' before the columns are swapped.
    ''' </summary>
    Private Sub CatDivisiones()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("cve_empresa", GetType(System.String))
        dt.Columns.Add("cve_division", GetType(System.String))
        dt.Columns.Add("nombre", GetType(System.String))
        dt.Columns.Add("cta_contable", GetType(System.String))

        ' The old styles are removed so that no style from another catalog's schema stays mapped
        ' to a column that no longer exists.
        TableStyle1.GridColumnStyles.Clear()

        Dim TextCol As New DataGridTextBoxColumn
        TextCol.HeaderText = "Id"
        TextCol.NullText = ""
        TextCol.Width = 25
        TextCol.MappingName = "id"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        Dim TextCol1 As New DataGridTextBoxColumn
        TextCol1.HeaderText = "cve_empresa"
        TextCol1.NullText = ""
        TextCol1.Width = 50
        TextCol1.MappingName = "cve_empresa"
        TextCol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol1)

        Dim TextCol2 As New DataGridTextBoxColumn
        TextCol2.HeaderText = "cve_division"
        TextCol2.NullText = ""
        TextCol2.Width = 180
        TextCol2.MappingName = "cve_division"
        TextCol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol2)

        Dim TextCol3 As New DataGridTextBoxColumn
        TextCol3.HeaderText = "nombre"
        TextCol3.NullText = ""
        TextCol3.Width = 40
        TextCol3.MappingName = "nombre"
        TextCol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol3)

        Dim TextCol4 As New DataGridTextBoxColumn
        TextCol4.HeaderText = "cta_contable"
        TextCol4.NullText = ""
        TextCol4.Width = 40
        TextCol4.MappingName = "cta_contable"
        TextCol4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol4)

    End Sub
    ''' <summary>
    ''' Copies sheet columns 0 to 3 by position into company, division, name and account. A row
    ''' whose first cell is blank after trimming is skipped and gets no id, so ids count only
    ''' accepted rows: for sheet rows "A", "", "B" the ids are 1 and 2. The method relies on
    ''' CatDivisiones having defined dt's columns.
    ''' </summary>
    Private Sub Cargar_Divisiones()
        Dim Row As DataRow
        Dim Row2 As DataRow
        Dim ds As DataSet

        ' With an empty path the method returns before dt.Clear, so the previously loaded rows
        ' stay in place.
        If txtarchivo.Text.Trim() = String.Empty Then Exit Sub

        Try
            lblcargando.Visible = True
            Application.DoEvents()

            dt.Clear()

            ' The inner Try reports the file, row and column that failed. The outer Try only sees
            ' errors raised before it, such as from lblcargando or dt.Clear.
            Try
                If txtarchivo.Text.Trim() <> String.Empty Then
                    ' _cmp is "Archivo" while the file is read and then the index of the source
                    ' column being copied. For example, a sheet with only three columns fails at
                    ' Row(3) and the message shows "Col: 3".
                    _cmp = "Archivo"
                    ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                    dtExcel = ds.Tables(0)
                    pbar.Value = 0
                    ' Maximum counts every sheet row, including the blank ones skipped below,
                    ' while PerformStep runs only for accepted rows.
                    pbar.Maximum = dtExcel.Rows.Count

                    _linea = 0
                    For Each Row In dtExcel.Rows
                        If Row(0).ToString.Trim() <> "" Then
                            _linea += 1
                            Row2 = dt.NewRow

                            Row2("id") = _linea

                            _cmp = "0"
                            Row2("cve_empresa") = Row(0)
                            _cmp = "1"
                            Row2("cve_division") = Row(1)
                            _cmp = "2"
                            Row2("nombre") = Row(2)
                            _cmp = "3"
                            Row2("cta_contable") = Row(3)

                            dt.Rows.Add(Row2)
                            pbar.PerformStep()
                        End If
                    Next

                    ' verleidos receives dt only after every row was copied; an exception in the
                    ' loop skips it and leaves dt partly filled.
                    verleidos(dt)
                End If
            Catch ex As Exception
                MessageBox.Show("Error al Abrir Archivo " + txtarchivo.Text.Trim + " (Linea: " & _linea & ",  Col: " + _cmp + ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Catch ex As Exception
            MessageBox.Show("Cargar_Divisiones: " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' When the combo is at index 0, one preliminary ImportaCatDivisiones call is made with
    ''' operation "I" and blank fields, then each row is sent with operation "C". A True return from
    ''' ImportaCatDivisiones aborts the rest of the rows. Rows already sent are not undone here, and
    ''' Label3 keeps showing the last record number.
    ''' </summary>
    Private Sub Exportar_Divisiones()
        Dim Row As DataRow
        Dim Catalogos As New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                With Catalogos
                    .linea = 0
                    .CveEmpresa = ""
                    .CveDivision = ""
                    .Descripcion = ""
                    .Cuenta = ""
                    .Operacion = "I"
                    If .ImportaCatDivisiones() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            ' Label3 is shown before the loop, but it is hidden again only on full success.
            Label3.Visible = True
            For Each Row In dt.Rows
                With Catalogos
                    _linea = Row("id")
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' linea is sent as the row id plus one, so the row with id 1 goes as 2. The
                    ' preliminary call uses 0, and the Revisar methods send the id unchanged.
                    .linea = _linea + 1
                    .CveEmpresa = IIf(IsDBNull(Row("cve_empresa")) = False, Row("cve_empresa"), "")
                    .CveDivision = IIf(IsDBNull(Row("cve_division")) = False, Row("cve_division"), "")
                    .Descripcion = IIf(IsDBNull(Row("nombre")) = False, Row("nombre"), "")
                    ' A missing account defaults to "0", while the other missing keys default to
                    ' "".
                    .Cuenta = IIf(IsDBNull(Row("cta_contable")) = False, Row("cta_contable"), "0")

                    .Operacion = "C"

                    If .ImportaCatDivisiones() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            ' After a complete run the export button is disabled, so the same rows cannot be sent
            ' twice from this load.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Validates division rows with operation "CD", passing the company and division keys with all
    ''' other fields blanked or zeroed. As in the cost-center check, every row is checked before
    ''' ValidaErrores receives the combined flag.
    ''' </summary>
    Private Sub Revisar_Divisiones()
        Dim Row As DataRow
        Dim Catalogos As CLS_CATALOGOS
        Dim Error_ As Boolean = False
        Catalogos = New CLS_CATALOGOS

        Try


            Label3.Visible = True
            InicializaRevisionCatalogos()

            For Each Row In dt.Rows
                With Catalogos
                    _linea = Row("id")
                    Label3.Text = "Revisando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()

                    .Operacion = "CD"

                    .linea = _linea

                    ' The division key is passed in CveLogin, not in CveDivision, so that is the
                    ' field ValidaIntegridadCatalogos reads it from for operation "CD".
                    .CveLogin = IIf(IsDBNull(Row("cve_division")) = False, Row("cve_division"), "")
                    .CveTrab = ""
                    .CveEmpresa = IIf(IsDBNull(Row("cve_empresa")) = False, Row("cve_empresa"), "")

                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""

                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")

                    .descanso1 = ""
                    .descanso2 = ""
                    .Aguinaldo = "0"
                    .Vacaciones = "0"

                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"


                    _error = .ValidaIntegridadCatalogos()
                    If _error Then
                        Error_ = True
                    End If

                End With
            Next

            ' ValidaErrores is reached only if no exception was raised, receiving True if at least
            ' one row failed.
            ValidaErrores(Error_)

        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "DEPTOS"


    ''' <summary>
    ''' Rebuilds dt with the department schema: an integer id plus six text columns, including the
    ''' cve_empresa and cve_centro columns read by the cost-center check. It also replaces the grid
    ''' styles to match.
    ''' </summary>
    Private Sub CatDeptos()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("cve_empresa", GetType(System.String))
        dt.Columns.Add("cve_depto", GetType(System.String))
        dt.Columns.Add("nombre", GetType(System.String))
        dt.Columns.Add("cta_contable", GetType(System.String))
        dt.Columns.Add("cve_centro", GetType(System.String))
        dt.Columns.Add("cve_division", GetType(System.String))

        ' The old styles must go because the previous schema may have had fewer columns or
        ' different names.
        TableStyle1.GridColumnStyles.Clear()

        Dim TextCol As New DataGridTextBoxColumn
        TextCol.HeaderText = "Id"
        TextCol.NullText = ""
        TextCol.Width = 25
        TextCol.MappingName = "id"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        Dim TextCol1 As New DataGridTextBoxColumn
        TextCol1.HeaderText = "cve_empresa"
        TextCol1.NullText = ""
        TextCol1.Width = 50
        TextCol1.MappingName = "cve_empresa"
        TextCol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol1)

        Dim TextCol2 As New DataGridTextBoxColumn
        TextCol2.HeaderText = "cve_depto"
        TextCol2.NullText = ""
        TextCol2.Width = 180
        TextCol2.MappingName = "cve_depto"
        TextCol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol2)

        Dim TextCol3 As New DataGridTextBoxColumn
        TextCol3.HeaderText = "nombre"
        TextCol3.NullText = ""
        TextCol3.Width = 40
        TextCol3.MappingName = "nombre"
        TextCol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol3)

        Dim TextCol4 As New DataGridTextBoxColumn
        TextCol4.HeaderText = "cta_contable"
        TextCol4.NullText = ""
        TextCol4.Width = 40
        TextCol4.MappingName = "cta_contable"
        TextCol4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol4)

        Dim TextCol5 As New DataGridTextBoxColumn
        TextCol5.HeaderText = "cve_centro"
        TextCol5.NullText = ""
        TextCol5.Width = 40
        TextCol5.MappingName = "cve_centro"
        TextCol5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol5)

        Dim TextCol6 As New DataGridTextBoxColumn
        TextCol6.HeaderText = "cve_division"
        TextCol6.NullText = ""
        TextCol6.Width = 40
        TextCol6.MappingName = "cve_division"
        TextCol6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol6)
    End Sub
    ''' <summary>
    ''' Works like the division loader but copies six source columns, 0 to 5, by position. A sheet
    ''' with fewer columns fails at the first missing index, and _cmp names that index in the
    ''' message.
    ''' </summary>
    Private Sub Cargar_Deptos()
        Dim Row As DataRow
        Dim Row2 As DataRow
        Dim ds As DataSet

        If txtarchivo.Text.Trim() = String.Empty Then Exit Sub

        Try
            lblcargando.Visible = True
            Application.DoEvents()

            ' Only the rows are cleared; the columns set by CatDeptos are kept, so Row2 can be
            ' written by name.
            dt.Clear()


            Try
                If txtarchivo.Text.Trim() <> String.Empty Then
                    _cmp = "Archivo"
                    ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                    dtExcel = ds.Tables(0)
                    pbar.Value = 0
                    pbar.Maximum = dtExcel.Rows.Count

                    ' _linea restarts at zero for each load, so ids are always 1-based and
                    ' consecutive over the accepted rows.
                    _linea = 0
                    For Each Row In dtExcel.Rows
                        If Row(0).ToString.Trim() <> "" Then
                            _linea += 1
                            Row2 = dt.NewRow

                            Row2("id") = _linea

                            _cmp = "0"
                            Row2("cve_empresa") = Row(0)
                            _cmp = "1"
                            Row2("cve_depto") = Row(1)
                            _cmp = "2"
                            Row2("nombre") = Row(2)
                            _cmp = "3"
                            Row2("cta_contable") = Row(3)
                            _cmp = "4"
                            Row2("cve_centro") = Row(4)
                            _cmp = "5"
                            Row2("cve_division") = Row(5)


                            dt.Rows.Add(Row2)
                            pbar.PerformStep()
                        End If
                    Next

                    verleidos(dt)
                End If
            Catch ex As Exception
                MessageBox.Show("Error al Abrir Archivo " + txtarchivo.Text.Trim + " (Linea: " & _linea & ",  Col: " + _cmp + ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Catch ex As Exception
            MessageBox.Show("Cargar_Deptos: " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Department version of the export. When the combo is at index 0 it first makes one blank "I"
    ''' call to ImportaCatDeptos, then sends each row with operation "C", including its cost center
    ''' and division. The first True return stops the loop at that row.
    ''' </summary>
    Private Sub Exportar_Deptos()
        Dim Row As DataRow
        Dim Catalogos As New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                With Catalogos
                    .linea = 0
                    .CveEmpresa = ""
                    .CveDepartamento = ""
                    .Descripcion = ""
                    .Cuenta = ""
                    ' The preliminary call blanks the cost-center and division properties too,
                    ' since the same object is then reused for the data rows.
                    .CveCentroCosto = ""
                    .CveDivision = ""

                    .Operacion = "I"
                    If .ImportaCatDeptos() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            For Each Row In dt.Rows
                With Catalogos
                    _linea = Row("id")
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' Same numbering as the division export: the id plus one, so the first
                    ' department row is sent with linea 2.
                    .linea = _linea + 1
                    .CveEmpresa = IIf(IsDBNull(Row("cve_empresa")) = False, Row("cve_empresa"), "")
                    .CveDepartamento = IIf(IsDBNull(Row("cve_depto")) = False, Row("cve_depto"), "")
                    .Descripcion = IIf(IsDBNull(Row("nombre")) = False, Row("nombre"), "")
                    .Cuenta = IIf(IsDBNull(Row("cta_contable")) = False, Row("cta_contable"), "0")
                    .CveCentroCosto = IIf(IsDBNull(Row("cve_centro")) = False, Row("cve_centro"), "")
                    ' Missing cost-center and division cells are sent as "", while a missing
                    ' account is sent as "0".
                    .CveDivision = IIf(IsDBNull(Row("cve_division")) = False, Row("cve_division"), "")

                    .Operacion = "C"

                    ' A failure leaves Label3 visible with the "Cargando Registro" text of the
                    ' failing row, because Exit Sub skips the lines that hide it.
                    If .ImportaCatDeptos() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' On an exception the label is switched to the error text with the id of the row being
            ' sent, replacing the progress text.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region
End Class
End Namespace
