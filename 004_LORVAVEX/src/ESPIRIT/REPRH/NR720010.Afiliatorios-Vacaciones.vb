' Builds and fills a grid for five exports: daily affiliation movements, SDP histories, absences,
' disabilities and vacations. Each export has two routines. The setup routine empties the shared
' dt, gives it a fixed schema and rebuilds TableStyle1 with one text column style per column. The
' export routine turns cmbPersonal's selection into a filter code, passes it and the trimmed
' CveEmpresaOri/CveEmpresaDes keys to a new CLS_CATALOGOS, replaces dt with the table it returns,
' hands that table to llenacolgrid and shows the row count in Label3. Every routine writes the
' form-level dt, TableStyle1, DataGrid1 and Label3, so whichever routine runs last sets what the
' grid shows.
Imports LORVAVEX.ZALBENO.REPRH.Catalogos
Imports System.Data
Imports Evrera.Data.Objects
Imports Evrera.Data.SqlClient
Imports System.Data.SqlClient

Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form

#Region "Exportación Movimientos Diarios"


    ''' <summary>
    ''' Empties the shared dt and gives it a thirteen-column schema for affiliation movements, then
    ''' rebuilds TableStyle1 with one style per column. Each style's MappingName must equal a dt
    ''' column name exactly, because the grid applies a column style only to the column whose name
    ''' matches it.
    ''' </summary>
    Private Sub Movimientos_Afiliatorios()
        ' Rows are removed before the schema is dropped, so no column left by another export's
        ' layout on this same dt object carries over into the new one.
        dt.Clear()
        dt.Columns.Clear()
        ' Only id is an integer, and fecha and fecha_ant are the only DateTime columns. The three
        ' salary columns s_diario, s_variable and s_integrado are strings, so sorting them orders
        ' text: "900" comes after "1000".
        dt.Columns.Add("id", GetType(Int32))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("fecha", GetType(DateTime))
        dt.Columns.Add("fecha_ant", GetType(DateTime))
        dt.Columns.Add("movimiento", GetType(String))
        dt.Columns.Add("clasificacion_mov", GetType(String))
        dt.Columns.Add("tipo_baja", GetType(String))
        dt.Columns.Add("clasificacion_baja", GetType(String))
        dt.Columns.Add("s_diario", GetType(String))
        dt.Columns.Add("s_variable", GetType(String))
        dt.Columns.Add("s_integrado", GetType(String))
        dt.Columns.Add("empresa", GetType(String))
        dt.Columns.Add("gen_idse", GetType(String))
        ' Clearing the styles first stops each call from appending a second set of columns after
        ' the previous layout's columns.
        TableStyle1.GridColumnStyles.Clear()
        ' Every style below follows one pattern. The header equals the mapping name, except "Id"
        ' here. NullText is "", so DBNull cells show blank instead of the default "(null)". Width
        ' is 25 for id and 50 for the rest, and text is left aligned.
        Dim textcolid As New DataGridTextBoxColumn
        textcolid.HeaderText = "Id"
        textcolid.NullText = ""
        textcolid.Width = 25
        textcolid.MappingName = "id"
        textcolid.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolid)
        Dim textcolcve As New DataGridTextBoxColumn
        textcolcve.HeaderText = "clave"
        textcolcve.NullText = ""
        textcolcve.Width = 50
        textcolcve.MappingName = "clave"
        textcolcve.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolcve)
        ' fecha and fecha_ant map to DateTime columns, but their styles set no Format, so dates
        ' show in the default DateTime text for the current culture.
        Dim textcolafd As New DataGridTextBoxColumn
        textcolafd.HeaderText = "fecha"
        textcolafd.NullText = ""
        textcolafd.Width = 50
        textcolafd.MappingName = "fecha"
        textcolafd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafd)
        Dim textcolafdfi As New DataGridTextBoxColumn
        textcolafdfi.HeaderText = "fecha_ant"
        textcolafdfi.NullText = ""
        textcolafdfi.Width = 50
        textcolafdfi.MappingName = "fecha_ant"
        textcolafdfi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafdfi)
        Dim textcolins As New DataGridTextBoxColumn
        textcolins.HeaderText = "movimiento"
        textcolins.NullText = ""
        textcolins.Width = 50
        textcolins.MappingName = "movimiento"
        textcolins.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolins)
        Dim textcolclmin As New DataGridTextBoxColumn
        textcolclmin.HeaderText = "clasificacion_mov"
        textcolclmin.NullText = ""
        textcolclmin.Width = 50
        textcolclmin.MappingName = "clasificacion_mov"
        textcolclmin.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmin)
        Dim textcoltob As New DataGridTextBoxColumn
        textcoltob.HeaderText = "tipo_baja"
        textcoltob.NullText = ""
        textcoltob.Width = 50
        textcoltob.MappingName = "tipo_baja"
        textcoltob.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcoltob)
        Dim textcolclmib As New DataGridTextBoxColumn
        textcolclmib.HeaderText = "clasificacion_baja"
        textcolclmib.NullText = ""
        textcolclmib.Width = 50
        textcolclmib.MappingName = "clasificacion_baja"
        textcolclmib.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmib)
        ' The three salary styles use the same width of 50 as the text columns; values wider than
        ' that are cut off in the cell rather than wrapped.
        Dim textcolsd As New DataGridTextBoxColumn
        textcolsd.HeaderText = "s_diario"
        textcolsd.NullText = ""
        textcolsd.Width = 50
        textcolsd.MappingName = "s_diario"
        textcolsd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsd)
        Dim textcolsi As New DataGridTextBoxColumn
        textcolsi.HeaderText = "s_variable"
        textcolsi.NullText = ""
        textcolsi.Width = 50
        textcolsi.MappingName = "s_variable"
        textcolsi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsi)
        Dim textcolsit As New DataGridTextBoxColumn
        textcolsit.HeaderText = "s_integrado"
        textcolsit.NullText = ""
        textcolsit.Width = 50
        textcolsit.MappingName = "s_integrado"
        textcolsit.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsit)
        Dim textcolemp As New DataGridTextBoxColumn
        textcolemp.HeaderText = "empresa"
        textcolemp.NullText = ""
        textcolemp.Width = 50
        textcolemp.MappingName = "empresa"
        textcolemp.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolemp)
        Dim textcolis As New DataGridTextBoxColumn
        textcolis.HeaderText = "gen_idse"
        textcolis.NullText = ""
        textcolis.Width = 50
        textcolis.MappingName = "gen_idse"
        textcolis.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolis)

    End Sub
    ''' <summary>
    ''' Fetches the affiliation movements for the chosen company keys and status filter and shows
    ''' them in the grid. Any exception in the block is caught and shown in a dialog, so the routine
    ''' always returns normally to its caller.
    ''' </summary>
    Private Sub Exportar_Movimientos_Afiliatorios()
        Dim N As New CLS_CATALOGOS
        Dim msj As String
        Try
            ' The grid is disabled and unbound before the fetch, so rows from the previous export
            ' are not shown while the new table loads. The Catch does not restore either setting,
            ' so after an error the grid stays disabled and empty.
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing
            ' Maps the combo index to a filter code: 0 gives "SI", 1 gives "NO" and 2 gives "*".
            ' Any other index, such as -1 when nothing is selected, leaves msj as Nothing, and in
            ' this routine that Nothing is passed on as activo unchanged.
            If cmbPersonal.SelectedIndex = 0 Then
                msj = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                msj = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                msj = "*"
            End If
            With N
                ' Inside the With block, the unqualified CveEmpresaOri and CveEmpresaDes are the
                ' form's own values, and the dotted ones are N's. Trimming keeps surrounding
                ' spaces out of the keys N receives.
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                .activo = msj
                ' The dt reference is replaced by the table N returns. The columns built by
                ' Movimientos_Afiliatorios stay on the old object, so TableStyle1 matches the new
                ' table only if it uses the same column names.
                dt = .ExportaMovimientosAfiliatorios
                llenacolgrid(dt)
                ' The count uses the "#,##0" grouping, so 12345 rows read "Registros : 12,345",
                ' with the group separator of the current culture.
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")
            End With
            ' Reached only if the fetch, llenacolgrid and the label update all succeed; an
            ' exception in any of them skips this message and goes to the Catch.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Only ex.Message is shown. Nothing is rethrown or logged, so the caller cannot tell a
            ' failed export from a successful one.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#End Region


#Region "Exportación Historiales SDP"


    ''' <summary>
    ''' Empties dt and gives it a six-column schema for SDP histories, then rebuilds TableStyle1 to
    ''' match. Only fecha is DateTime; the other columns apart from id are strings.
    ''' </summary>
    Private Sub HistorialesSDP()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Int32))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("fecha", GetType(DateTime))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("clave_sdp", GetType(String))
        dt.Columns.Add("empresa", GetType(String))

        ' Old styles are cleared first, just as for the other exports, so columns from a previous
        ' layout do not stay next to these six.
        TableStyle1.GridColumnStyles.Clear()
        Dim textcolid As New DataGridTextBoxColumn
        textcolid.HeaderText = "Id"
        textcolid.NullText = ""
        textcolid.Width = 25
        textcolid.MappingName = "id"
        textcolid.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolid)
        Dim textcolcve As New DataGridTextBoxColumn
        textcolcve.HeaderText = "clave"
        textcolcve.NullText = ""
        textcolcve.Width = 50
        textcolcve.MappingName = "clave"
        textcolcve.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolcve)
        ' This fecha style maps to a DateTime column and sets no Format, so it shows the default
        ' culture date text.
        Dim textcolafd As New DataGridTextBoxColumn
        textcolafd.HeaderText = "fecha"
        textcolafd.NullText = ""
        textcolafd.Width = 50
        textcolafd.MappingName = "fecha"
        textcolafd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafd)
        Dim textcolafdfi As New DataGridTextBoxColumn
        textcolafdfi.HeaderText = "tipo"
        textcolafdfi.NullText = ""
        textcolafdfi.Width = 50
        textcolafdfi.MappingName = "tipo"
        textcolafdfi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafdfi)
        Dim textcolins As New DataGridTextBoxColumn
        textcolins.HeaderText = "clave_sdp"
        textcolins.NullText = ""
        textcolins.Width = 50
        textcolins.MappingName = "clave_sdp"
        textcolins.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolins)
        Dim textcolclmin As New DataGridTextBoxColumn
        textcolclmin.HeaderText = "empresa"
        textcolclmin.NullText = ""
        textcolclmin.Width = 50
        textcolclmin.MappingName = "empresa"
        textcolclmin.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmin)


    End Sub
    ''' <summary>
    ''' Runs the same flow as the movements export, but calls ExportaHistorialesSDP. Here activo
    ''' gets msj.Trim, so a combo index outside 0–2 leaves msj as Nothing, Trim throws a
    ''' NullReferenceException, and the Catch shows it as an aborted process.
    ''' </summary>
    Private Sub Exportar_HistorialesSDP()
        Dim N As New CLS_CATALOGOS
        Dim msj As String
        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing
            ' The index-to-code mapping is the same as in the other exports: 0 gives "SI", 1 gives
            ' "NO" and 2 gives "*".
            If cmbPersonal.SelectedIndex = 0 Then
                msj = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                msj = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                msj = "*"
            End If
            With N
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                ' Trim is called on msj itself; that is why an unmapped index fails at this line
                ' instead of being passed on to N.
                .activo = msj.Trim
                ' The returned table replaces dt, so the six-column schema built by HistorialesSDP
                ' lines up with the grid only if this table uses the same names: id, clave, fecha,
                ' tipo, clave_sdp and empresa.
                dt = .ExportaHistorialesSDP
                llenacolgrid(dt)
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")
            End With
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#End Region


#Region "Exportación Registro de Ausentismos"


    ''' <summary>
    ''' Empties dt and gives it a five-column absence schema. The company key is the second column,
    ''' clave_empresa, instead of a trailing empresa column as in the other layouts, and fecha is
    ''' the only DateTime column.
    ''' </summary>
    Private Sub RegistroAusentismos()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Int32))
        dt.Columns.Add("clave_empresa", GetType(String))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("ausentismo", GetType(String))
        dt.Columns.Add("fecha", GetType(DateTime))
        ' The style order matches the column order, so the grid shows the company key before the
        ' worker key.
        TableStyle1.GridColumnStyles.Clear()
        Dim textcolid As New DataGridTextBoxColumn
        textcolid.HeaderText = "Id"
        textcolid.NullText = ""
        textcolid.Width = 25
        textcolid.MappingName = "id"
        textcolid.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolid)
        Dim textcolcve As New DataGridTextBoxColumn
        textcolcve.HeaderText = "clave_empresa"
        textcolcve.NullText = ""
        textcolcve.Width = 50
        textcolcve.MappingName = "clave_empresa"
        textcolcve.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolcve)
        Dim textcolafd As New DataGridTextBoxColumn
        textcolafd.HeaderText = "clave_trabajador"
        textcolafd.NullText = ""
        textcolafd.Width = 50
        textcolafd.MappingName = "clave_trabajador"
        textcolafd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafd)
        Dim textcolafdfi As New DataGridTextBoxColumn
        textcolafdfi.HeaderText = "ausentismo"
        textcolafdfi.NullText = ""
        textcolafdfi.Width = 50
        textcolafdfi.MappingName = "ausentismo"
        textcolafdfi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafdfi)
        ' The last style maps fecha; its header and mapping name are both "fecha", and with no
        ' Format it shows the default culture date text.
        Dim textcolins As New DataGridTextBoxColumn
        textcolins.HeaderText = "fecha"
        textcolins.NullText = ""
        textcolins.Width = 50
        textcolins.MappingName = "fecha"
        textcolins.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolins)


    End Sub
    ''' <summary>
    ''' Same flow as the other exports, but calls ExportaRegistroAusentismos. An unmapped combo
    ''' index makes msj.Trim throw, and the Catch shows that as an abort.
    ''' </summary>
    Private Sub Exportar_RegistroAusentismos()
        Dim N As New CLS_CATALOGOS
        Dim msj As String
        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing
            ' The index-to-code mapping is the same here: 0 gives "SI", 1 gives "NO", 2 gives "*",
            ' and any other index leaves msj as Nothing.
            If cmbPersonal.SelectedIndex = 0 Then
                msj = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                msj = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                msj = "*"
            End If
            With N
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                .activo = msj.Trim
                ' dt is replaced by the returned table. The grid styles apply only to its columns
                ' named id, clave_empresa, clave_trabajador, ausentismo and fecha.
                dt = .ExportaRegistroAusentismos
                llenacolgrid(dt)
                ' The row count shown is that of the table returned here, not of the schema-only
                ' table built by RegistroAusentismos.
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")
            End With
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#End Region


#Region "Exportación Registro de Incapacidades"


    ''' <summary>
    ''' Empties dt and gives it an eleven-column schema for disability records, then rebuilds
    ''' TableStyle1 to match. fecha is the only DateTime column. duracion is a string, so sorting by
    ''' it in the grid orders text, not numbers.
    ''' </summary>
    Private Sub RegistroIncapacidades()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Int32))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("num_incapacidad", GetType(String))
        dt.Columns.Add("fecha", GetType(DateTime))
        dt.Columns.Add("duracion", GetType(String))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("cve_riesgo", GetType(String))
        dt.Columns.Add("clasificacion", GetType(String))
        dt.Columns.Add("control", GetType(String))
        dt.Columns.Add("nota", GetType(String))
        dt.Columns.Add("empresa", GetType(String))
        ' Styles are cleared before the eleven new ones are added, so nothing from a previous
        ' export's layout stays in the grid.
        TableStyle1.GridColumnStyles.Clear()
        Dim textcolid As New DataGridTextBoxColumn
        textcolid.HeaderText = "Id"
        textcolid.NullText = ""
        textcolid.Width = 25
        textcolid.MappingName = "id"
        textcolid.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolid)
        Dim textcolcve As New DataGridTextBoxColumn
        textcolcve.HeaderText = "clave_trabajador"
        textcolcve.NullText = ""
        textcolcve.Width = 50
        textcolcve.MappingName = "clave_trabajador"
        textcolcve.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolcve)
        ' num_incapacidad is typed as a string, so any leading zeros in the returned values are
        ' kept as they are in the grid.
        Dim textcolafd As New DataGridTextBoxColumn
        textcolafd.HeaderText = "num_incapacidad"
        textcolafd.NullText = ""
        textcolafd.Width = 50
        textcolafd.MappingName = "num_incapacidad"
        textcolafd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafd)
        Dim textcolafdfi As New DataGridTextBoxColumn
        textcolafdfi.HeaderText = "fecha"
        textcolafdfi.NullText = ""
        textcolafdfi.Width = 50
        textcolafdfi.MappingName = "fecha"
        textcolafdfi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafdfi)
        Dim textcolins As New DataGridTextBoxColumn
        textcolins.HeaderText = "duracion"
        textcolins.NullText = ""
        textcolins.Width = 50
        textcolins.MappingName = "duracion"
        textcolins.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolins)
        Dim textcolclmin As New DataGridTextBoxColumn
        textcolclmin.HeaderText = "tipo"
        textcolclmin.NullText = ""
        textcolclmin.Width = 50
        textcolclmin.MappingName = "tipo"
        textcolclmin.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmin)
        Dim textcoltob As New DataGridTextBoxColumn
        textcoltob.HeaderText = "cve_riesgo"
        textcoltob.NullText = ""
        textcoltob.Width = 50
        textcoltob.MappingName = "cve_riesgo"
        textcoltob.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcoltob)
        Dim textcolclmib As New DataGridTextBoxColumn
        textcolclmib.HeaderText = "clasificacion"
        textcolclmib.NullText = ""
        textcolclmib.Width = 50
        textcolclmib.MappingName = "clasificacion"
        textcolclmib.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmib)
        ' The control and nota styles have the same width of 50 as the others, so longer note text
        ' is cut off in the cell.
        Dim textcolsd As New DataGridTextBoxColumn
        textcolsd.HeaderText = "control"
        textcolsd.NullText = ""
        textcolsd.Width = 50
        textcolsd.MappingName = "control"
        textcolsd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsd)
        Dim textcolsi As New DataGridTextBoxColumn
        textcolsi.HeaderText = "nota"
        textcolsi.NullText = ""
        textcolsi.Width = 50
        textcolsi.MappingName = "nota"
        textcolsi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsi)
        Dim textcolemp As New DataGridTextBoxColumn
        textcolemp.HeaderText = "empresa"
        textcolemp.NullText = ""
        textcolemp.Width = 50
        textcolemp.MappingName = "empresa"
        textcolemp.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolemp)


    End Sub
    ''' <summary>
    ''' Same flow as the other exports, but calls ExportaRegistroIncapacidades, with the same filter
    ''' mapping and the same abort on an unmapped combo index.
    ''' </summary>
    Private Sub Exportar_RegistroIncapacidades()
        Dim N As New CLS_CATALOGOS
        Dim msj As String
        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing
            ' The combo index maps to "SI", "NO" or "*" as in the other exports; an index outside
            ' 0–2 leaves msj unset.
            If cmbPersonal.SelectedIndex = 0 Then
                msj = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                msj = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                msj = "*"
            End If
            With N
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                ' As in the other trimmed exports, msj.Trim throws when msj is Nothing, and
                ' control then moves straight to the Catch.
                .activo = msj.Trim
                ' The returned table replaces dt outright, so the grid styles built by
                ' RegistroIncapacidades match it only if its column names are the same eleven.
                dt = .ExportaRegistroIncapacidades
                llenacolgrid(dt)
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")
            End With
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#End Region


#Region "Exportación Registro de Vacaciones"


    ''' <summary>
    ''' Empties dt and gives it an eleven-column schema for vacation records, then rebuilds
    ''' TableStyle1 to match. fecha_ini and fecha_fin are DateTime. anio, periodo_ini, periodo_fin,
    ''' duracion, saldo and antiguedad are strings, so sorting them orders text: "10" comes before
    ''' "9".
    ''' </summary>
    Private Sub RegistroVacaciones()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(Int32))
        dt.Columns.Add("clave_trabajador", GetType(String))
        dt.Columns.Add("anio", GetType(String))
        dt.Columns.Add("periodo_ini", GetType(String))
        dt.Columns.Add("periodo_fin", GetType(String))
        dt.Columns.Add("fecha_ini", GetType(DateTime))
        dt.Columns.Add("duracion", GetType(String))
        dt.Columns.Add("fecha_fin", GetType(DateTime))
        dt.Columns.Add("saldo", GetType(String))
        dt.Columns.Add("antiguedad", GetType(String))
        dt.Columns.Add("empresa", GetType(String))
        ' Clearing the styles before adding keeps the grid to exactly these eleven columns, even
        ' after another export's layout was shown.
        TableStyle1.GridColumnStyles.Clear()
        Dim textcolid As New DataGridTextBoxColumn
        textcolid.HeaderText = "Id"
        textcolid.NullText = ""
        textcolid.Width = 25
        textcolid.MappingName = "id"
        textcolid.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolid)
        Dim textcolcve As New DataGridTextBoxColumn
        textcolcve.HeaderText = "clave_trabajador"
        textcolcve.NullText = ""
        textcolcve.Width = 50
        textcolcve.MappingName = "clave_trabajador"
        textcolcve.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolcve)
        Dim textcolafd As New DataGridTextBoxColumn
        textcolafd.HeaderText = "anio"
        textcolafd.NullText = ""
        textcolafd.Width = 50
        textcolafd.MappingName = "anio"
        textcolafd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafd)
        Dim textcolafdfi As New DataGridTextBoxColumn
        textcolafdfi.HeaderText = "periodo_ini"
        textcolafdfi.NullText = ""
        textcolafdfi.Width = 50
        textcolafdfi.MappingName = "periodo_ini"
        textcolafdfi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolafdfi)
        Dim textcolins As New DataGridTextBoxColumn
        textcolins.HeaderText = "periodo_fin"
        textcolins.NullText = ""
        textcolins.Width = 50
        textcolins.MappingName = "periodo_fin"
        textcolins.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolins)
        ' fecha_ini and fecha_fin are the only date styles in this layout, and both show the
        ' default culture date text because they set no Format.
        Dim textcolclmin As New DataGridTextBoxColumn
        textcolclmin.HeaderText = "fecha_ini"
        textcolclmin.NullText = ""
        textcolclmin.Width = 50
        textcolclmin.MappingName = "fecha_ini"
        textcolclmin.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmin)
        Dim textcoltob As New DataGridTextBoxColumn
        textcoltob.HeaderText = "duracion"
        textcoltob.NullText = ""
        textcoltob.Width = 50
        textcoltob.MappingName = "duracion"
        textcoltob.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcoltob)
        Dim textcolclmib As New DataGridTextBoxColumn
        textcolclmib.HeaderText = "fecha_fin"
        textcolclmib.NullText = ""
        textcolclmib.Width = 50
        textcolclmib.MappingName = "fecha_fin"
        textcolclmib.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolclmib)
        ' saldo is a string column, so any totals taken from the grid need the values converted
        ' first.
        Dim textcolsd As New DataGridTextBoxColumn
        textcolsd.HeaderText = "saldo"
        textcolsd.NullText = ""
        textcolsd.Width = 50
        textcolsd.MappingName = "saldo"
        textcolsd.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsd)
        Dim textcolsi As New DataGridTextBoxColumn
        textcolsi.HeaderText = "antiguedad"
        textcolsi.NullText = ""
        textcolsi.Width = 50
        textcolsi.MappingName = "antiguedad"
        textcolsi.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolsi)
        Dim textcolemp As New DataGridTextBoxColumn
        textcolemp.HeaderText = "empresa"
        textcolemp.NullText = ""
        textcolemp.Width = 50
        textcolemp.MappingName = "empresa"
        textcolemp.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(textcolemp)


    End Sub
    ''' <summary>
    ''' Same flow as the other exports, but calls ExportaRegistroVacaciones, with the same combo
    ''' mapping and the same abort when msj is Nothing.
    ''' </summary>
    Private Sub Exportar_RegistroVacaciones()
        Dim N As New CLS_CATALOGOS
        Dim msj As String
        Try
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing
            ' The index-to-code mapping is the same as in the other exports: 0 gives "SI", 1 gives
            ' "NO", 2 gives "*".
            If cmbPersonal.SelectedIndex = 0 Then
                msj = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                msj = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                msj = "*"
            End If
            With N
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                .activo = msj.Trim
                ' dt is replaced by the returned table. llenacolgrid and the row count both use
                ' this new table, not the schema built by RegistroVacaciones.
                dt = .ExportaRegistroVacaciones
                llenacolgrid(dt)
                ' The count uses "#,##0", so 0 rows read "Registros : 0", and the success message
                ' below still appears for an empty result.
                Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")
            End With
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#End Region

End Class
End Namespace
