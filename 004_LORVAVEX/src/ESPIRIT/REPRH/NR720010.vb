' Builds catalog tables for a grid and runs catalog exports from a source company key to a
' destination company key. Each Cat method gives the shared DataTable dt a fixed set of columns
' and rebuilds TableStyle1 with one text column style per column, linked by MappingName to the
' column of the same name. Each Exportar_ method unbinds DataGrid1 and passes the trimmed keys to
' a new CLS_CATALOGOS. It then takes the table that object returns as the new dt, hands that table
' to llenacolgrid and writes its row count to Label3. Because dt, TableStyle1, DataGrid1 and
' Label3 are shared form state, the grid reflects whichever of these methods ran last.
Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the rows of whichever catalog is on screen. The Cat methods reshape it, and each
    ''' Exportar_ method replaces it with the table returned by CLS_CATALOGOS.
    ''' </summary>
    ''' <summary>
    ''' These are the source and destination company keys. Both must be set before any Exportar_
    ''' call, since they are trimmed there without a Nothing check.
    ''' </summary>


    Private Sub CatFrecuenciasPago()
        ' Rows are removed before columns, so the schema is rebuilt on an empty table and no old
        ' row keeps values for columns that are about to disappear.
        Me.dt.Clear()
        ' Dropping every column is required before the Add calls below, because DataTable rejects
        ' a second column with an existing name. Calling this method twice in a row would
        ' otherwise fail at "id" with a DuplicateNameException.
        Me.dt.Columns.Clear()

        ' Only id is an integer and the four period and cut-off boundaries are DateTime. Every
        ' other column is typed as String, even where the name suggests a number. Values written
        ' into these columns are converted to those types by the DataTable.
        Me.dt.Columns.Add("id", Type.GetType("System.Int32"))
        Me.dt.Columns.Add("cveempresa", Type.GetType("System.String"))
        Me.dt.Columns.Add("tipo_nomina", Type.GetType("System.String"))
        Me.dt.Columns.Add("categoria", Type.GetType("System.String"))
        Me.dt.Columns.Add("descripcion", Type.GetType("System.String"))
        Me.dt.Columns.Add("p_actual", Type.GetType("System.String"))
        Me.dt.Columns.Add("periodo", Type.GetType("System.String"))
        ' fecha_inicio, fecha_final, corte_inicio and corte_final are the only DateTime columns in
        ' this catalog. A DBNull in any of them shows as blank, because each style sets NullText
        ' to an empty string.
        Me.dt.Columns.Add("fecha_inicio", Type.GetType("System.DateTime"))
        Me.dt.Columns.Add("fecha_final", Type.GetType("System.DateTime"))
        Me.dt.Columns.Add("corte_inicio", Type.GetType("System.DateTime"))
        Me.dt.Columns.Add("corte_final", Type.GetType("System.DateTime"))
        Me.dt.Columns.Add("dias", Type.GetType("System.String"))
        Me.dt.Columns.Add("secuencia", Type.GetType("System.String"))
        Me.dt.Columns.Add("periodo_mes", Type.GetType("System.String"))
        Me.dt.Columns.Add("estado", Type.GetType("System.String"))
        Me.dt.Columns.Add("anio_inicio", Type.GetType("System.String"))
        Me.dt.Columns.Add("anio_fin", Type.GetType("System.String"))
        Me.dt.Columns.Add("bim_inicio", Type.GetType("System.String"))
        Me.dt.Columns.Add("bim_fin", Type.GetType("System.String"))
        Me.dt.Columns.Add("mes_inicio", Type.GetType("System.String"))
        Me.dt.Columns.Add("mes_fin", Type.GetType("System.String"))
        Me.dt.Columns.Add("tipo_periodo", Type.GetType("System.String"))
        Me.dt.Columns.Add("mes_acumula", Type.GetType("System.String"))
        Me.dt.Columns.Add("ejercicio", Type.GetType("System.String"))
        Me.dt.Columns.Add("bisiesto", Type.GetType("System.String"))
        Me.dt.Columns.Add("diasbim", Type.GetType("System.String"))
        Me.dt.Columns.Add("incbajas", Type.GetType("System.String"))

        ' The styles of whichever catalog was shown before are cleared first. Without this, they
        ' would stay in the collection next to the ones added below, and the grid would keep
        ' columns the new table does not have.
        Me.TableStyle1.GridColumnStyles.Clear()

        ' A single variable is reused: each New creates a fresh style object, and the Add call
        ' stores that object in the collection before the variable is pointed at the next one.
        Dim tcs As DataGridTextBoxColumn

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "Id"
        ' An empty NullText makes a DBNull cell display as blank rather than as the grid's default
        ' null text.
        tcs.NullText = ""
        ' Widths are in pixels. In this catalog, id takes 25, cveempresa 50, tipo_nomina and
        ' categoria 180 each, and the other 23 columns 40 each. That adds up to 25 + 50 + 360 +
        ' 920 = 1355 pixels across 27 styles.
        tcs.Width = 25
        ' MappingName must match the column name added above character for character, because the
        ' grid links a style to its data by this name. Renaming a column in only one of the two
        ' places leaves that style without data.
        tcs.MappingName = "id"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cveempresa"
        tcs.NullText = ""
        tcs.Width = 50
        tcs.MappingName = "cveempresa"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "tipo_nomina"
        tcs.NullText = ""
        tcs.Width = 180
        tcs.MappingName = "tipo_nomina"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "categoria"
        tcs.NullText = ""
        tcs.Width = 180
        tcs.MappingName = "categoria"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "descripcion"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "descripcion"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "p_actual"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "p_actual"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "periodo"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "periodo"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        ' Date columns get the same 40-pixel width as the text columns. Each date is displayed
        ' through the style's text box.
        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "fecha_inicio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "fecha_inicio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "fecha_final"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "fecha_final"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "corte_inicio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "corte_inicio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "corte_final"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "corte_final"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "dias"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "dias"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "secuencia"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "secuencia"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "periodo_mes"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "periodo_mes"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "estado"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "estado"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "anio_inicio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "anio_inicio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "anio_fin"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "anio_fin"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "bim_inicio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "bim_inicio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "bim_fin"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "bim_fin"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "mes_inicio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "mes_inicio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "mes_fin"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "mes_fin"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "tipo_periodo"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "tipo_periodo"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "mes_acumula"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "mes_acumula"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "ejercicio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "ejercicio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "bisiesto"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "bisiesto"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "diasbim"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "diasbim"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "incbajas"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "incbajas"
        tcs.Alignment = HorizontalAlignment.Left
        ' incbajas is the last of 27 styles, which matches the 27 columns added at the top of the
        ' method one for one and in the same order.
        TableStyle1.GridColumnStyles.Add(tcs)

    End Sub

    ''' <summary>
    ''' Exports the payment frequency catalog. The steps are: unbind the grid, copy both company
    ''' keys into a CLS_CATALOGOS, replace dt with the table it returns, pass that table on, and
    ''' report the row count.
    ''' </summary>
    Private Sub Exportar_FrecuenciaPago()
        ' Each call creates a new CLS_CATALOGOS, so no key or result from an earlier export is
        ' carried into this one.
        Dim oDatos As New CLS_CATALOGOS

        Try

            ' The grid is disabled here and this method never enables it again, so DataGrid1 is
            ' left disabled after both a successful run and a failed one.
            Me.DataGrid1.Enabled = False
            ' The grid is detached from the current dt before dt is replaced, so it is not left
            ' bound to the table being discarded. If the export then fails, the grid stays
            ' unbound.
            Me.DataGrid1.DataSource = Nothing

            With oDatos
                ' If either key is Nothing, Trim throws a NullReferenceException here. The Catch
                ' below turns that into a message box, and no export call is made.
                .CveEmpresaOri = Me.CveEmpresaOri.Trim
                .CveEmpresaDes = Me.CveEmpresaDes.Trim
                ' dt now refers to whatever table ExportaFrecuenciaPago returns. The columns
                ' CatFrecuenciasPago built are not used for this result, and TableStyle1's styles
                ' only apply to columns of the returned table whose names match their MappingName.
                Me.dt = .ExportaFrecuenciaPago
                ' The returned table is passed on only after it is assigned to dt, so llenacolgrid
                ' and the form see the same object.
                Call llenacolgrid(Me.dt)
                ' The count is formatted with thousands separators and no decimals, so 1234 rows
                ' become "Registros : 1,234". The separator follows the current culture.
                Me.Label3.Text = "Registros : " & Format(Me.dt.Rows.Count, "#,##0")
            End With
            ' The completion notice appears only if every step above finished without an
            ' exception.
            MessageBox.Show("Exportacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' On failure, the message is prefixed with this method's name and shown without a
            ' caption or icon. If the export call itself threw, dt keeps the table it held before.
            MessageBox.Show("Exportar_FrecuenciaPago : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Sets up the branch catalog: 24 columns, with id as Int32 and every other column as String,
    ''' and one style per column in the same order.
    ''' </summary>
    Private Sub CatSucursales()
        ' As in CatFrecuenciasPago, rows are cleared before columns so the table is empty of both
        ' before the new schema is added.
        Me.dt.Clear()
        Me.dt.Columns.Clear()

        ' Unlike the payment frequency catalog, this one has no DateTime columns. Every column
        ' after id holds text.
        Me.dt.Columns.Add("id", Type.GetType("System.Int32"))
        Me.dt.Columns.Add("registro", Type.GetType("System.String"))
        Me.dt.Columns.Add("cve_empresa", Type.GetType("System.String"))
        Me.dt.Columns.Add("cve_sucursal", Type.GetType("System.String"))
        Me.dt.Columns.Add("nombre", Type.GetType("System.String"))
        Me.dt.Columns.Add("calle", Type.GetType("System.String"))
        Me.dt.Columns.Add("numero", Type.GetType("System.String"))
        Me.dt.Columns.Add("colonia", Type.GetType("System.String"))
        Me.dt.Columns.Add("poblacion", Type.GetType("System.String"))
        Me.dt.Columns.Add("municipio", Type.GetType("System.String"))
        Me.dt.Columns.Add("estado", Type.GetType("System.String"))
        Me.dt.Columns.Add("cp", Type.GetType("System.String"))
        Me.dt.Columns.Add("telefono1", Type.GetType("System.String"))
        Me.dt.Columns.Add("telefono2", Type.GetType("System.String"))
        Me.dt.Columns.Add("telefono3", Type.GetType("System.String"))
        Me.dt.Columns.Add("nom_comercial", Type.GetType("System.String"))
        Me.dt.Columns.Add("gerente", Type.GetType("System.String"))
        Me.dt.Columns.Add("representante1", Type.GetType("System.String"))
        Me.dt.Columns.Add("ocupacion1", Type.GetType("System.String"))
        Me.dt.Columns.Add("representante2", Type.GetType("System.String"))
        Me.dt.Columns.Add("ocupacion2", Type.GetType("System.String"))
        Me.dt.Columns.Add("cta_contable", Type.GetType("System.String"))
        Me.dt.Columns.Add("subcveempresa", Type.GetType("System.String"))
        Me.dt.Columns.Add("formulario", Type.GetType("System.String"))


        ' The previous catalog's styles are removed so that only the 24 styles below describe this
        ' table.
        Me.TableStyle1.GridColumnStyles.Clear()

        Dim tcs As DataGridTextBoxColumn

        ' The widths are 25 for id, 50 for registro, 180 for cve_empresa and 40 for each of the
        ' other 21 columns, for a total of 1095 pixels.
        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "Id"
        tcs.NullText = ""
        tcs.Width = 25
        tcs.MappingName = "id"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "registro"
        tcs.NullText = ""
        tcs.Width = 50
        tcs.MappingName = "registro"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        ' cve_empresa is the widest column here, at 180 pixels. The name columns that follow are
        ' shown at 40 like all the rest.
        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cve_empresa"
        tcs.NullText = ""
        tcs.Width = 180
        tcs.MappingName = "cve_empresa"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cve_sucursal"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "cve_sucursal"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "nombre"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "nombre"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "calle"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "calle"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "numero"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "numero"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "colonia"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "colonia"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "poblacion"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "poblacion"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "municipio"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "municipio"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "estado"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "estado"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cp"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "cp"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "telefono1"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "telefono1"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "telefono2"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "telefono2"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "telefono3"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "telefono3"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "nom_comercial"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "nom_comercial"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "gerente"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "gerente"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "representante1"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "representante1"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "ocupacion1"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "ocupacion1"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "representante2"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "representante2"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "ocupacion2"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "ocupacion2"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)


        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cta_contable"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "cta_contable"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "subcveempresa"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "subcveempresa"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "formulario"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "formulario"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

    End Sub

    ''' <summary>
    ''' Exports the branch catalog in the same sequence as Exportar_FrecuenciaPago, but through
    ''' ExportaCatSucursales. Its failure path differs: it shows a captioned error box.
    ''' </summary>
    Private Sub Exportar_Sucursales()
        Dim oDatos As New CLS_CATALOGOS

        Try

            ' As in the other exports, the grid is disabled for the run and is not enabled again
            ' here.
            Me.DataGrid1.Enabled = False
            Me.DataGrid1.DataSource = Nothing

            With oDatos
                ' The keys are trimmed before they are handed over, so leading or trailing spaces
                ' entered elsewhere do not reach CLS_CATALOGOS.
                .CveEmpresaOri = Me.CveEmpresaOri.Trim
                .CveEmpresaDes = Me.CveEmpresaDes.Trim
                ' The returned table replaces dt entirely, so the 24-column schema set up by
                ' CatSucursales is not what the grid receives.
                Me.dt = .ExportaCatSucursales
                Call llenacolgrid(Me.dt)
                Me.Label3.Text = "Registros : " & Format(Me.dt.Rows.Count, "#,##0")
            End With
            ' The information box is reached only after the row count has been written to Label3.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' The abort notice shows the exception's message. Label3 keeps its previous
            ' count, because it is set only after a successful export.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Sets up the cost centre catalog: five columns, with id as Int32 and the rest as String, and
    ''' five matching styles.
    ''' </summary>
    Private Sub CatCenCostos()
        Me.dt.Clear()
        Me.dt.Columns.Clear()

        ' This schema is small enough that the widths are simple to check: 25 + 50 + 180 + 40 + 40
        ' = 335 pixels.
        Me.dt.Columns.Add("id", Type.GetType("System.Int32"))
        Me.dt.Columns.Add("cve_empresa", Type.GetType("System.String"))
        Me.dt.Columns.Add("cve_centro", Type.GetType("System.String"))
        Me.dt.Columns.Add("nombre", Type.GetType("System.String"))
        Me.dt.Columns.Add("cta_contable", Type.GetType("System.String"))

        ' The existing styles are cleared so that the styles of a larger catalog, such as the 27
        ' from CatFrecuenciasPago, do not remain next to these five.
        Me.TableStyle1.GridColumnStyles.Clear()

        Dim tcs As DataGridTextBoxColumn

        ' The id style comes first in all three catalogs, and in each case the header reads "Id"
        ' while the MappingName is lowercase "id".
        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "Id"
        tcs.NullText = ""
        tcs.Width = 25
        tcs.MappingName = "id"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cve_empresa"
        tcs.NullText = ""
        tcs.Width = 50
        tcs.MappingName = "cve_empresa"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cve_centro"
        tcs.NullText = ""
        tcs.Width = 180
        tcs.MappingName = "cve_centro"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "nombre"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "nombre"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

        tcs = New DataGridTextBoxColumn
        tcs.HeaderText = "cta_contable"
        tcs.NullText = ""
        tcs.Width = 40
        tcs.MappingName = "cta_contable"
        tcs.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(tcs)

    End Sub


    ''' <summary>
    ''' Exports the cost centre catalog through ExportaCatCenCostos, in the same order of steps and
    ''' with the same error box as Exportar_Sucursales.
    ''' </summary>
    Private Sub Exportar_CenCostos()
        Dim oDatos As New CLS_CATALOGOS

        Try

            ' Disabling and unbinding the grid come before the key assignments. A missing key
            ' therefore still leaves DataGrid1 disabled and empty.
            Me.DataGrid1.Enabled = False
            Me.DataGrid1.DataSource = Nothing

            With oDatos
                .CveEmpresaOri = Me.CveEmpresaOri.Trim
                .CveEmpresaDes = Me.CveEmpresaDes.Trim
                ' If ExportaCatCenCostos throws, dt is not reassigned, and the Catch below reports
                ' the failure while the grid stays unbound.
                Me.dt = .ExportaCatCenCostos
                Call llenacolgrid(Me.dt)
                Me.Label3.Text = "Registros : " & Format(Me.dt.Rows.Count, "#,##0")
            End With
            ' The information box appears only when the export call, llenacolgrid and the Label3
            ' update have all completed.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' As in Exportar_Sucursales, the exception's message is shown and Label3 keeps its
            ' previous count.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
