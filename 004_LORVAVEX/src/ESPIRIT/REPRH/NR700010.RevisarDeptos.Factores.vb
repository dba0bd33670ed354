Imports System.Data.OleDb
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks every grid row against the catalogs before any error is reported, so a single run
    ''' collects all failures instead of stopping at the first one.
    ''' </summary>
    Private Sub Revisar_Deptos()
        Dim row As DataRow
        Dim _CATALOGOS As CLS_CATALOGOS
        Dim flagError As Boolean = False

        _CATALOGOS = New CLS_CATALOGOS

        Try
            Label3.Visible = True

            InicializaRevisionCatalogos()

            For Each row In dt.Rows
                With _CATALOGOS
                    ' Set before any other field is read, so a failure further down this row still
                    ' reports this id.
                    _linea = row("id")
                    Label3.Text = "Revisando Registro : " & Format((_linea), "#,##0")
                    ' Lets the label repaint inside the long loop; it also processes other pending
                    ' window messages while the loop runs.
                    Application.DoEvents()

                    .Operacion = "CDE"
                    .linea = _linea
                    .CveLogin = IIf(Not IsDBNull(row("cve_division")), row("cve_division"), "")
                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(row("cve_empresa")), row("cve_empresa"), "")
                    .CveSucursal = ""
                    .CveDepartamento = IIf(Not IsDBNull(row("cve_depto")), row("cve_depto"), "")
                    .CveCentroCosto = IIf(Not IsDBNull(row("cve_centro")), row("cve_centro"), "")
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Selects "I" when the first operation is chosen and "C" for any other choice.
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

                    ' A True result marks an error. flagError only ever turns on, so one bad row
                    ' is enough for ValidaErrores to receive True.
                    _error = .ValidaIntegridadCatalogos
                    If _error = True Then
                        flagError = True
                    End If
                End With
            Next
            ValidaErrores(flagError)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid layout from nothing. Each MappingName must equal a column name added above
    ''' or that column will not appear.
    ''' </summary>
    Private Sub CatFactores()

        ' Rows are cleared before columns so the table is empty when its schema is removed.
        dt.Clear()
        dt.Columns.Clear()

        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("cve_empresa", GetType(String))
        dt.Columns.Add("cve_factor", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("categoria", GetType(String))
        dt.Columns.Add("anio", GetType(String))
        dt.Columns.Add("aguinaldo", GetType(String))
        dt.Columns.Add("vacaciones", GetType(String))
        dt.Columns.Add("pvaca", GetType(String))
        dt.Columns.Add("extra1", GetType(String))
        dt.Columns.Add("extra2", GetType(String))
        dt.Columns.Add("factor", GetType(String))
        dt.Columns.Add("variable", GetType(String))
        dt.Columns.Add("importe", GetType(String))

        ' Without clearing, a second call would add the fourteen column styles again.
        TableStyle1.GridColumnStyles.Clear()

        Dim boolCol1 As New DataGridTextBoxColumn()
        With boolCol1
            .HeaderText = "Id"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 25     'el ancho de la columna se mide en pixeles
            .MappingName = "id"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol1)

        Dim boolCol2 As New DataGridTextBoxColumn()
        With boolCol2
            .HeaderText = "cve_empresa"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 50     'el ancho de la columna se mide en pixeles
            .MappingName = "cve_empresa"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol2)

        Dim boolCol3 As New DataGridTextBoxColumn()
        With boolCol3
            .HeaderText = "cve_factor"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 180     'el ancho de la columna se mide en pixeles
            .MappingName = "cve_factor"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol3)

        Dim boolCol4 As New DataGridTextBoxColumn()
        With boolCol4
            .HeaderText = "nombre"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "nombre"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol4)

        Dim boolCol5 As New DataGridTextBoxColumn()
        With boolCol5
            .HeaderText = "categoria"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "categoria"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol5)

        Dim boolCol6 As New DataGridTextBoxColumn()
        With boolCol6
            .HeaderText = "anio"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "anio"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol6)

        Dim boolCol7 As New DataGridTextBoxColumn()
        With boolCol7
            .HeaderText = "aguinaldo"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "aguinaldo"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol7)

        Dim boolCol8 As New DataGridTextBoxColumn()
        With boolCol8
            .HeaderText = "vacaciones"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "vacaciones"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol8)

        Dim boolCol9 As New DataGridTextBoxColumn()
        With boolCol9
            .HeaderText = "pvaca"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "pvaca"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol9)

        Dim boolCol10 As New DataGridTextBoxColumn()
        With boolCol10
            .HeaderText = "extra1"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "extra1"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol10)

        Dim boolCol11 As New DataGridTextBoxColumn()
        With boolCol11
            .HeaderText = "extra2"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "extra2"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol11)

        Dim boolCol12 As New DataGridTextBoxColumn()
        With boolCol12
            .HeaderText = "factor"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "factor"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol12)

        Dim boolCol13 As New DataGridTextBoxColumn()
        With boolCol13
            .HeaderText = "variable"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "variable"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol13)

        Dim boolCol14 As New DataGridTextBoxColumn()
        With boolCol14
            .HeaderText = "importe"  ' el primer renglon se llena con el texto HeaderText
            .NullText = ""
            .Width = 40     'el ancho de la columna se mide en pixeles
            .MappingName = "importe"
            .Alignment = HorizontalAlignment.Left
        End With
        'esta instruccion hace que aparezcan las propiedades del datagridcolumn en el grid
        TableStyle1.GridColumnStyles.Add(boolCol14)

    End Sub

    Private Sub Cargar_Factores()
        Dim Row As DataRow

        ' A blank path does nothing at all: no message is shown and the grid is not cleared.
        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                Application.DoEvents()

                dt.Clear()
                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        ' Stays "Archivo" if opening the file or reading its first table fails, so
                        ' the message shows no column number.
                        _cmp = "Archivo"
                        Dim myDataSet As DataSet = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        dtExcel = myDataSet.Tables(0)

                        pbar.Value = 0
                        ' The maximum counts every spreadsheet row, but only rows with a value in
                        ' the first column advance the bar, so blank rows keep it short of full.
                        pbar.Maximum = dtExcel.Rows.Count

                        ' Ids count only the rows that are kept, not spreadsheet positions. With
                        ' data in rows 1 and 3 and row 2 blank, the ids are 1 and 2.
                        _linea = 0
                        For Each Row In dtExcel.Rows

                            ' A row whose first column is blank after trimming is skipped and gets
                            ' no id.
                            If Row(0).ToString.Trim <> "" Then

                                _linea += 1

                                Dim nrow As DataRow
                                nrow = dt.NewRow

                                nrow("id") = _linea

                                ' Columns are read by position 0 to 12. A sheet with fewer columns
                                ' fails here, and _cmp names the column that was missing.
                                _cmp = "0"
                                nrow("cve_empresa") = Row(0)
                                _cmp = "1"
                                nrow("cve_factor") = Row(1)
                                _cmp = "2"
                                nrow("nombre") = Row(2)
                                _cmp = "3"
                                nrow("categoria") = Row(3)
                                _cmp = "4"
                                nrow("anio") = Row(4)
                                _cmp = "5"
                                nrow("aguinaldo") = Row(5)
                                _cmp = "6"
                                nrow("vacaciones") = Row(6)
                                _cmp = "7"
                                nrow("pvaca") = Row(7)
                                _cmp = "8"
                                nrow("extra1") = Row(8)
                                _cmp = "9"
                                nrow("extra2") = Row(9)
                                _cmp = "10"
                                nrow("factor") = Row(10)
                                _cmp = "11"
                                nrow("variable") = Row(11)
                                _cmp = "12"
                                nrow("importe") = Row(12)

                                dt.Rows.Add(nrow)

                                pbar.PerformStep()

                            End If
                        Next

                        verleidos(dt)

                    End If

                Catch ex As Exception
                    ' Reports the count of kept rows and the column index, not the spreadsheet row
                    ' number.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                MessageBox.Show("Cargar_Factores: " & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The first operation makes one call with Operacion "I" and empty fields before the rows are
    ''' sent. The third operation sends every row with "R" before any row is sent with "C".
    ''' </summary>
    Private Sub Exportar_Factores()
        Dim row As DataRow
        Dim _CATALOGOS As CLS_CATALOGOS

        _CATALOGOS = New CLS_CATALOGOS

        Try
            If cmbOperacion.SelectedIndex = 0 Then
                _CATALOGOS.linea = 0
                _CATALOGOS.CveEmpresa = ""
                _CATALOGOS.CveFactor = ""
                _CATALOGOS.Descripcion = ""
                _CATALOGOS.Categoria = ""
                _CATALOGOS.Anio = ""
                _CATALOGOS.Aguinaldo = ""
                _CATALOGOS.Vacaciones = ""
                _CATALOGOS.Pvaca = ""
                _CATALOGOS.Extra1 = ""
                _CATALOGOS.Extra2 = ""
                _CATALOGOS.Factor = ""
                _CATALOGOS.variable = "0"
                _CATALOGOS.importe = "0"
                _CATALOGOS.Operacion = "I"

                ' A True result ends the method with the abort message, without the status label or
                ' any row being sent.
                If _CATALOGOS.ImportaCatFactores = True Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True

            ' The "R" pass runs over every row before any "C" call, and it sends only company,
            ' factor and name. The other fields go as "" or "0".
            If cmbOperacion.SelectedIndex = 2 Then
                For Each row In dt.Rows
                    With _CATALOGOS
                        _linea = row("id")
                        Label3.Text = "Cargando Registro : " & Format((_linea), "#,##0")
                        Application.DoEvents()

                        ' The value sent is the grid id plus one. For example, id 1 is sent as
                        ' linea 2.
                        .linea = _linea + 1
                        .CveEmpresa = IIf(Not IsDBNull(row("cve_empresa")), row("cve_empresa"), "")
                        .CveFactor = IIf(Not IsDBNull(row("cve_factor")), row("cve_factor"), "")
                        .Descripcion = IIf(Not IsDBNull(row("nombre")), row("nombre"), "")
                        .Categoria = ""
                        .Anio = ""
                        .Aguinaldo = ""
                        .Vacaciones = ""
                        .Pvaca = ""
                        .Extra1 = ""
                        .Extra2 = ""
                        .Factor = ""
                        .variable = "0"
                        .importe = "0"
                        .Operacion = "R"

                        ' The first True result stops the import at once. Label3 stays visible
                        ' with the number of the row that failed.
                        If .ImportaCatFactores = True Then
                            MessageBox.Show("ERROR (1): Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End With
                Next
            End If

            For Each row In dt.Rows
                With _CATALOGOS
                    _linea = row("id")
                    Label3.Text = "Cargando Registro : " & Format((_linea), "#,##0")
                    Application.DoEvents()

                    ' Same offset as in the "R" pass, so both passes send the same linea for the
                    ' same row.
                    .linea = _linea + 1
                    .CveEmpresa = IIf(Not IsDBNull(row("cve_empresa")), row("cve_empresa"), "")
                    .CveFactor = IIf(Not IsDBNull(row("cve_factor")), row("cve_factor"), "")
                    .Descripcion = IIf(Not IsDBNull(row("nombre")), row("nombre"), "")
                    ' Null text fields are sent as "", and null amount fields from aguinaldo on
                    ' are sent as "0".
                    .Categoria = IIf(Not IsDBNull(row("categoria")), row("categoria"), "")
                    .Anio = IIf(Not IsDBNull(row("anio")), row("anio"), "")
                    .Aguinaldo = IIf(Not IsDBNull(row("aguinaldo")), row("aguinaldo"), "0")
                    .Vacaciones = IIf(Not IsDBNull(row("vacaciones")), row("vacaciones"), "0")
                    .Pvaca = IIf(Not IsDBNull(row("pvaca")), row("pvaca"), "0")
                    .Extra1 = IIf(Not IsDBNull(row("extra1")), row("extra1"), "0")
                    .Extra2 = IIf(Not IsDBNull(row("extra2")), row("extra2"), "0")
                    .Factor = IIf(Not IsDBNull(row("factor")), row("factor"), "0")
                    .variable = IIf(Not IsDBNull(row("variable")), row("variable"), "0")
                    .importe = IIf(Not IsDBNull(row("importe")), row("importe"), "0")
                    .Operacion = "C"

                    If .ImportaCatFactores = True Then
                        MessageBox.Show("ERROR (2): Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next

            Label3.Visible = False
            ' After a complete run the button is disabled, so the same rows cannot be imported
            ' again from it.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Label3.Visible = True
            ' _linea holds the id of the row in progress, or the last id reached if the failure
            ' came after the loops.
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

End Class
End Namespace
