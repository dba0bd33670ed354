' Loads a pay-frequency catalog from the shared table dt into the database row by row, checks the
' same rows for catalog integrity, and can rebuild dt and the grid style TableStyle1 to hold
' employer register data. Loading and checking both walk dt.Rows in order and copy each row's id
' into the shared field _linea, which drives the progress text in Label3 and the error text shown
' if an exception escapes. Each row's values go into a CLS_CATALOGOS object whose
' ImportaFrecuenciaPago or ValidaIntegridadCatalogos method does the actual work. The selection in
' cmbOperacion sets the mode: at index 0 loading first sends one "I" call before the per-row "C"
' calls, and checking tags rows with class "I" instead of "C". CatRegPatronal replaces dt's
' columns and the grid's column styles, so rows loaded before it are lost.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends every row of dt to ImportaFrecuenciaPago through one CLS_CATALOGOS object, stopping at
    ''' the first call that returns True. Only when all rows pass does it disable btnexportar and
    ''' report success.
    ''' </summary>
    Private Sub Exportar_FrecuenciaPago()
        ' Any exception from a row lands in the Catch below, which reports the id in _linea, so
        ' the user sees which row was being processed.
        Try
            Dim SQL As New CLS_CATALOGOS
            Dim rwDaux As DataRow
            ' At index 0 a single "I" call with linea 0 and blank or today's-date values is made
            ' before any row is sent; the per-row loop below runs in both modes.
            If cmbOperacion.SelectedIndex = 0 Then
                With SQL
                    .linea = 0
                    .CveEmpresa = ""
                    .tipo_nomina = ""
                    .Categoria = ""
                    .Descripcion = ""
                    .p_actual = ""
                    .periodo = ""
                    .fecha_inicio = Now.Date
                    .fecha_final = Now.Date
                    .fecha_pago = Now.Date
                    .corte_inicio = Now.Date
                    .corte_final = Now.Date
                    .dias = ""
                    .secuencia = ""
                    .periodo_mes = ""
                    .Estado = ""
                    .anio_inicio = ""
                    .anio_fin = ""
                    .bim_inicio = ""
                    .bim_fin = ""
                    .mes_inicio = ""
                    .mes_fin = ""
                    .tipo_periodo = ""
                    .mes_acumula = ""
                    .ejercicio = ""
                    .bisiesto = ""
                    .diasbim = ""
                    .incbajas = ""
                    .Aplica_Sepd = ""
                    .Aplica_Subs = ""
                    .Operacion = "I"
                    ' A True result is treated as failure; the load stops here and no row is sent.
                    If .ImportaFrecuenciaPago Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            End If

            Label3.Visible = True
            ' The same SQL object is reused for all rows, so each field must be set on every pass
            ' or the previous row's value would be sent again.
            For Each rwDaux In dt.Rows
                With SQL
                    ' The row's id, not its position in dt, is what appears in the progress text
                    ' and in the error message.
                    _linea = rwDaux.Item("id")
                    ' The "#,##0" format adds thousands separators, so an id of 1234 shows as
                    ' "Cargando Registro : 1,234".
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    ' Lets the form repaint Label3 and process input while the loop runs on the UI
                    ' thread.
                    Application.DoEvents()
                    ' The value sent is one above the row's id, so id 5 is sent as linea 6.
                    ' Checking sends the id unchanged.
                    .linea = _linea + 1
                    ' IIf evaluates both branches before choosing, which is harmless here because
                    ' reading the item has no side effect. A DBNull value becomes an empty string.
                    .CveEmpresa = IIf(Not IsDBNull(rwDaux.Item("cveempresa")), rwDaux.Item("cveempresa"), "")
                    .tipo_nomina = IIf(Not IsDBNull(rwDaux.Item("tipo_nomina")), rwDaux.Item("tipo_nomina"), "")
                    .Categoria = IIf(Not IsDBNull(rwDaux.Item("categoria")), rwDaux.Item("categoria"), "")
                    .Descripcion = IIf(Not IsDBNull(rwDaux.Item("descripcion")), rwDaux.Item("descripcion"), "")
                    .p_actual = IIf(Not IsDBNull(rwDaux.Item("p_actual")), rwDaux.Item("p_actual"), "")
                    .periodo = IIf(Not IsDBNull(rwDaux.Item("periodo")), rwDaux.Item("periodo"), "")
                    .fecha_inicio = IIf(Not IsDBNull(rwDaux.Item("fecha_inicio")), rwDaux.Item("fecha_inicio"), "")
                    .fecha_final = IIf(Not IsDBNull(rwDaux.Item("fecha_final")), rwDaux.Item("fecha_final"), "")
                    .fecha_pago = IIf(Not IsDBNull(rwDaux.Item("fecha_pago")), rwDaux.Item("fecha_pago"), "")
                    .corte_inicio = IIf(Not IsDBNull(rwDaux.Item("corte_inicio")), rwDaux.Item("corte_inicio"), "")
                    .corte_final = IIf(Not IsDBNull(rwDaux.Item("corte_final")), rwDaux.Item("corte_final"), "")
                    .dias = IIf(Not IsDBNull(rwDaux.Item("dias")), rwDaux.Item("dias"), "")
                    .secuencia = IIf(Not IsDBNull(rwDaux.Item("secuencia")), rwDaux.Item("secuencia"), "")
                    .periodo_mes = IIf(Not IsDBNull(rwDaux.Item("periodo_mes")), rwDaux.Item("periodo_mes"), "")
                    .Estado = IIf(Not IsDBNull(rwDaux.Item("estado")), rwDaux.Item("estado"), "")
                    .anio_inicio = IIf(Not IsDBNull(rwDaux.Item("anio_inicio")), rwDaux.Item("anio_inicio"), "")
                    .anio_fin = IIf(Not IsDBNull(rwDaux.Item("anio_fin")), rwDaux.Item("anio_fin"), "")
                    .bim_inicio = IIf(Not IsDBNull(rwDaux.Item("bim_inicio")), rwDaux.Item("bim_inicio"), "")
                    .bim_fin = IIf(Not IsDBNull(rwDaux.Item("bim_fin")), rwDaux.Item("bim_fin"), "")
                    .mes_inicio = IIf(Not IsDBNull(rwDaux.Item("mes_inicio")), rwDaux.Item("mes_inicio"), "")
                    .mes_fin = IIf(Not IsDBNull(rwDaux.Item("mes_fin")), rwDaux.Item("mes_fin"), "")
                    .tipo_periodo = IIf(Not IsDBNull(rwDaux.Item("tipo_periodo")), rwDaux.Item("tipo_periodo"), "")
                    .mes_acumula = IIf(Not IsDBNull(rwDaux.Item("mes_acumula")), rwDaux.Item("mes_acumula"), "")
                    .ejercicio = IIf(Not IsDBNull(rwDaux.Item("ejercicio")), rwDaux.Item("ejercicio"), "")
                    .bisiesto = IIf(Not IsDBNull(rwDaux.Item("bisiesto")), rwDaux.Item("bisiesto"), "")
                    .diasbim = IIf(Not IsDBNull(rwDaux.Item("diasbim")), rwDaux.Item("diasbim"), "")
                    ' Unlike the other columns, these three flags default to "NO" instead of an
                    ' empty string when the cell is DBNull.
                    .incbajas = IIf(Not IsDBNull(rwDaux.Item("incbajas")), rwDaux.Item("incbajas"), "NO")
                    .Aplica_Sepd = IIf(Not IsDBNull(rwDaux.Item("aplica_sepd")), rwDaux.Item("aplica_sepd"), "NO")
                    .Aplica_Subs = IIf(Not IsDBNull(rwDaux.Item("aplica_subs")), rwDaux.Item("aplica_subs"), "NO")
                    ' Every row is sent with operation "C"; only the optional call before the loop
                    ' uses "I".
                    .Operacion = "C"
                    ' A True result stops the load at this row. Rows sent before it are not undone
                    ' by this method.
                    If .ImportaFrecuenciaPago Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End With
            Next
            ' Reached only when every row returned False, so btnexportar is disabled only after a
            ' complete load.
            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Label3 is made visible again in case the exception happened after the loop had
            ' hidden it.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs ValidaIntegridadCatalogos on every row of dt, then passes a single flag telling whether
    ''' any row failed to ValidaErrores.
    ''' </summary>
    Private Sub Revisar_FrecuenciaPago()
        Try
            ' Starts False and is only ever set to True, so one failing row is enough to flag the
            ' whole check.
            Dim korreo As Boolean = False
            Dim SQL As New CLS_CATALOGOS
            Dim rwDaux As DataRow
            Label3.Visible = True
            ' Called once before the loop so the per-row checks below start from a fresh state.
            InicializaRevisionCatalogos()
            ' Unlike loading, this loop does not stop at a failing row; it checks them all before
            ' reporting.
            For Each rwDaux In dt.Rows
                With SQL
                    _linea = rwDaux.Item("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' Operation "CFP" picks the pay-frequency check; most of the other fields
                    ' below are filled with blanks or zeros because this check does not take them
                    ' from the row.
                    .Operacion = "CFP"
                    ' The id is sent as is here, while loading sends id + 1.
                    .linea = _linea
                    ' The PERIODO column of the row is sent in the CveLogin field.
                    .CveLogin = IIf(Not IsDBNull(rwDaux.Item("PERIODO")), rwDaux.Item("PERIODO"), "")
                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(rwDaux.Item("CVEEMPRESA")), rwDaux.Item("CVEEMPRESA"), "")
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = IIf(Not IsDBNull(rwDaux.Item("TIPO_NOMINA")), rwDaux.Item("TIPO_NOMINA"), "")
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Derived from the same combo as loading: index 0 gives "I" and any other
                    ' index gives "C".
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

                    ' The result is also kept in the shared field _error; True marks this row as
                    ' failing.
                    _error = .ValidaIntegridadCatalogos()
                    If _error = True Then korreo = True

                End With
            Next
            ' Called once after the whole loop, with True if at least one row failed.
            ValidaErrores(korreo)
        Catch ex As Exception
            ' An exception skips ValidaErrores, so no summary is shown for the rows already
            ' checked.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Resets dt to an empty table with the employer register columns and rebuilds TableStyle1's
    ''' column styles to match.
    ''' </summary>
    Private Sub CatRegPatronal()
        ' Drops the existing rows first so the new columns start with an empty table.
        dt.Clear()
        ' Removes the previous catalog's columns so the Add calls below do not collide with names
        ' already present.
        dt.Columns.Clear()
        ' Only id is typed as Integer; all other columns hold strings.
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("calle", GetType(String))
        dt.Columns.Add("colonia", GetType(String))
        dt.Columns.Add("poblacion", GetType(String))
        dt.Columns.Add("municipio", GetType(String))
        dt.Columns.Add("estado", GetType(String))
        dt.Columns.Add("cp", GetType(String))
        dt.Columns.Add("telefono1", GetType(String))
        dt.Columns.Add("telefono2", GetType(String))
        dt.Columns.Add("telefono3", GetType(String))
        dt.Columns.Add("guia", GetType(String))
        dt.Columns.Add("zona", GetType(String))
        dt.Columns.Add("clase", GetType(String))
        dt.Columns.Add("riesgo", GetType(String))
        dt.Columns.Add("representante", GetType(String))
        dt.Columns.Add("ocupacion", GetType(String))
        dt.Columns.Add("actividad", GetType(String))

        ' Clears styles left over from a previous catalog so the grid does not show both sets of
        ' columns.
        TableStyle1.GridColumnStyles.Clear()
        ' Each style links to a column of the bound table through MappingName and sets that
        ' column's header and width in pixels.
        Dim TextCol1 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol1.HeaderText = "Id"
        ' An empty NullText shows DBNull cells as blank instead of the grid's default "(null)"
        ' text.
        TextCol1.NullText = ""
        TextCol1.Width = 25
        ' The mapping name must match the column name added to dt above for the style to show that
        ' column.
        TextCol1.MappingName = "id"
        TextCol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol1)
        Dim TextCol2 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol2.HeaderText = "Clave"
        TextCol2.NullText = ""
        TextCol2.Width = 50
        TextCol2.MappingName = "clave"
        TextCol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol2)
        Dim TextCol3 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol3.HeaderText = "Nombre"
        TextCol3.NullText = ""
        ' The name column is the widest at 180 pixels; id is 25, clave is 50, and the remaining
        ' columns are 40.
        TextCol3.Width = 180
        TextCol3.MappingName = "nombre"
        TextCol3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol3)
        Dim TextCol4 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol4.HeaderText = "Rfc"
        TextCol4.NullText = ""
        TextCol4.Width = 40
        TextCol4.MappingName = "rfc"
        TextCol4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol4)
        Dim TextCol5 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol5.HeaderText = "Calle"
        TextCol5.NullText = ""
        TextCol5.Width = 40
        TextCol5.MappingName = "calle"
        TextCol5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol5)
        Dim TextCol6 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol6.HeaderText = "Colonia"
        TextCol6.NullText = ""
        TextCol6.Width = 40
        TextCol6.MappingName = "colonia"
        TextCol6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol6)
        Dim TextCol7 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol7.HeaderText = "Poblacion"
        TextCol7.NullText = ""
        TextCol7.Width = 40
        TextCol7.MappingName = "poblacion"
        TextCol7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol7)
        Dim TextCol8 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol8.HeaderText = "Municipio"
        TextCol8.NullText = ""
        TextCol8.Width = 40
        TextCol8.MappingName = "municipio"
        TextCol8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol8)
        Dim TextCol9 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol9.HeaderText = "Estado"
        TextCol9.NullText = ""
        TextCol9.Width = 40
        TextCol9.MappingName = "estado"
        TextCol9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol9)
        Dim TextCol10 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol10.HeaderText = "Cp"
        TextCol10.NullText = ""
        TextCol10.Width = 40
        TextCol10.MappingName = "cp"
        TextCol10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol10)
        Dim TextCol11 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol11.HeaderText = "Telefono1"
        TextCol11.NullText = ""
        TextCol11.Width = 40
        TextCol11.MappingName = "telefono1"
        TextCol11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol11)
        Dim TextCol12 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol12.HeaderText = "Telefono2"
        TextCol12.NullText = ""
        TextCol12.Width = 40
        TextCol12.MappingName = "telefono2"
        TextCol12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol12)
        Dim TextCol13 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol13.HeaderText = "Telefono3"
        TextCol13.NullText = ""
        TextCol13.Width = 40
        TextCol13.MappingName = "telefono3"
        TextCol13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol13)
        Dim TextCol14 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol14.HeaderText = "Guia"
        TextCol14.NullText = ""
        TextCol14.Width = 40
        TextCol14.MappingName = "guia"
        TextCol14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol14)
        Dim TextCol15 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol15.HeaderText = "Zona"
        TextCol15.NullText = ""
        TextCol15.Width = 40
        TextCol15.MappingName = "zona"
        TextCol15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol15)
        Dim TextCol16 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol16.HeaderText = "Clase"
        TextCol16.NullText = ""
        TextCol16.Width = 40
        TextCol16.MappingName = "clase"
        TextCol16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol16)
        Dim TextCol17 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol17.HeaderText = "Riesgo"
        TextCol17.NullText = ""
        TextCol17.Width = 40
        TextCol17.MappingName = "riesgo"
        TextCol17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol17)
        Dim TextCol18 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol18.HeaderText = "Representante"
        TextCol18.NullText = ""
        TextCol18.Width = 40
        TextCol18.MappingName = "representante"
        TextCol18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol18)
        Dim TextCol19 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol19.HeaderText = "Ocupacion"
        TextCol19.NullText = ""
        TextCol19.Width = 40
        TextCol19.MappingName = "ocupacion"
        TextCol19.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol19)
        Dim TextCol20 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        TextCol20.HeaderText = "Actividad"
        TextCol20.NullText = ""
        TextCol20.Width = 40
        TextCol20.MappingName = "actividad"
        TextCol20.Alignment = HorizontalAlignment.Left
        ' The styles are added in this order, which is the order the columns appear in the grid.
        TableStyle1.GridColumnStyles.Add(TextCol20)
    End Sub

End Class
End Namespace
