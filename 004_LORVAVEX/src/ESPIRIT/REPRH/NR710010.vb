' A form that reads absence records from the sheet Hoja1 of an Excel workbook into a grid, then
' sends each loaded row to CLS_CATALOGOS for import. The accept button first rebuilds the shared
' table dt with a three- or four-column layout, depending on the omit-company checkbox. It then
' sets the key column used to drop blank sheet rows and loads the workbook through OLE DB. The
' export button walks dt and makes one import call per row. Export reads the checkbox again, so it
' expects the same checkbox state that was used when loading.
Imports LORVAVEX.Core
Imports System.Data.OleDb
Imports System.Windows
Namespace ESPIRIT.REPRH
Public Class NR710010
    ''' <summary>
    ''' Holds the loaded rows between the load and export steps. Its column set is rebuilt on every
    ''' accept click.
    ''' </summary>
    Dim dt As New DataTable("Resultado")
    Dim TableStyle1 As New DataGridTableStyle
    ''' <summary>
    ''' campollave is the sheet column that must be non-null for a row to be read. It is set in
    ''' btnAceptar_Click before loading.
    ''' </summary>
    Dim path, campollave As String
    Private _linea As Integer

    Private Sub NR710010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Export stays off until a workbook has loaded without error.
        Me.btnexportar.Enabled = False
        ' The style is tied to the table by name, so it targets "Resultado".
        TableStyle1.MappingName = dt.TableName

        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If chkOmiteEmpresa.Checked Then
            RegistroAusentismosSinEmpresa()
        Else
            RegistroAusentismos()
        End If
        ' This names a sheet header, not a dt column. Without the checkbox, sheet rows whose
        ' "cveempresa" cell is empty are skipped. With it, rows with an empty "clave_trabajador"
        ' cell are skipped.
        campollave = IIf(chkOmiteEmpresa.Checked, "clave_trabajador", "cveempresa")
        Cargar_RegistroAusentismos()
    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        Label3.Visible = False
        Exportar_RegistroAusentismos()
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Rows are cleared before columns so that no rows remain when the schema changes. The grid
    ''' column styles are rebuilt to match.
    ''' </summary>
    Private Sub RegistroAusentismos()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("clave_empresa", GetType(System.String))
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("ausentismo", GetType(System.String))
        dt.Columns.Add("fecha", GetType(System.DateTime))

        TableStyle1.GridColumnStyles.Clear()

        Dim cclave_empresa As New DataGridTextBoxColumn
        cclave_empresa.HeaderText = "clave_empresa"
        cclave_empresa.NullText = ""
        cclave_empresa.Width = 50
        cclave_empresa.MappingName = "clave_empresa"
        cclave_empresa.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cclave_empresa)

        Dim cclave_trabajador As New DataGridTextBoxColumn
        cclave_trabajador.HeaderText = "clave_trabajador"
        cclave_trabajador.NullText = ""
        cclave_trabajador.Width = 50
        cclave_trabajador.MappingName = "clave_trabajador"
        cclave_trabajador.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cclave_trabajador)

        Dim cauxiliar_dato As New DataGridTextBoxColumn
        cauxiliar_dato.HeaderText = "ausentismo"
        cauxiliar_dato.NullText = ""
        cauxiliar_dato.Width = 50
        cauxiliar_dato.MappingName = "ausentismo"
        cauxiliar_dato.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cauxiliar_dato)

        Dim cfecha As New DataGridTextBoxColumn
        cfecha.HeaderText = "fecha"
        cfecha.NullText = ""
        cfecha.Width = 50
        cfecha.MappingName = "fecha"
        cfecha.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cfecha)
    End Sub
    ''' <summary>
    ''' This is the same as RegistroAusentismos without the company column, used when the company is
    ''' omitted.
    ''' </summary>
    Private Sub RegistroAusentismosSinEmpresa()
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("ausentismo", GetType(System.String))
        dt.Columns.Add("fecha", GetType(System.DateTime))

        TableStyle1.GridColumnStyles.Clear()

        Dim cclave_trabajador As New DataGridTextBoxColumn
        cclave_trabajador.HeaderText = "clave_trabajador"
        cclave_trabajador.NullText = ""
        cclave_trabajador.Width = 50
        cclave_trabajador.MappingName = "clave_trabajador"
        cclave_trabajador.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cclave_trabajador)

        Dim cauxiliar_dato As New DataGridTextBoxColumn
        cauxiliar_dato.HeaderText = "ausentismo"
        cauxiliar_dato.NullText = ""
        cauxiliar_dato.Width = 50
        cauxiliar_dato.MappingName = "ausentismo"
        cauxiliar_dato.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cauxiliar_dato)

        Dim cfecha As New DataGridTextBoxColumn
        cfecha.HeaderText = "fecha"
        cfecha.NullText = ""
        cfecha.Width = 50
        cfecha.MappingName = "fecha"
        cfecha.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cfecha)
    End Sub

    Private Sub Cargar_RegistroAusentismos()
        Const THIS_METHOD As String = "Cargar_RegistroAusentismos"
        ' An empty path, for example after a cancelled file dialog, does nothing.
        If txtarchivo.Text = "" Then Exit Sub
        ' Dir returns the file name when the file exists and an empty string otherwise. In VB an
        ' empty string equals Nothing, so the Else branch handles a missing file.
        Dim fichero As String = Dir(txtarchivo.Text.Trim)
        If fichero <> Nothing Then
            btnAceptar.Enabled = True
            btnexportar.Enabled = False
        Else
            MessageBox.Show("El archivo " & txtarchivo.Text & " no existe")
            btnAceptar.Enabled = False
            btnexportar.Enabled = False
            Exit Sub
        End If

        Try
            lblcargando.Visible = True
            ' Lets the "loading" label paint before the blocking workbook read starts.
            Application.DoEvents()
            dt.Clear()

            Dim ConfigXML As String
            ConfigXML = Application.StartupPath() & "\Config.xml"
            Dim oCnX As New LORVAVEX.CLS_CapaDeDatos(ConfigXML)
            Dim dsxls As DataSet
            ' The ACE provider with Excel 8.0 properties reads .xls files, which matches the file
            ' dialog filter.
            Dim cn As New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & txtarchivo.Text & "; Extended Properties=Excel 8.0;")
            ' The first sheet row supplies the column names, and the sheet must be named Hoja1.
            ' campollave is concatenated into the WHERE clause.
            Dim da As New OleDbDataAdapter("select * from [Hoja1$] WHERE " & campollave & " is not NULL", cn)
            dsxls = New DataSet() : da.Fill(dsxls, "Excel")
            cn.Close()

            pbar.Value = 0
            pbar.Maximum = dsxls.Tables("Excel").Rows.Count
            If chkOmiteEmpresa.Checked Then
                ' Sheet columns are mapped by position, not by header. With the company omitted,
                ' column 0 is still read but ignored. A row E01, T100, VAC, date fills only worker
                ' T100, absence VAC and the date.
                For Each row As DataRow In dsxls.Tables("Excel").Rows
                    Dim drn As DataRow
                    drn = dt.NewRow()
                    drn("clave_trabajador") = row(1)
                    drn("ausentismo") = row(2)
                    ' The fecha column is typed DateTime. A cell that cannot convert throws, and
                    ' the Catch below reports it.
                    drn("fecha") = row(3)
                    dt.Rows.Add(drn)
                    pbar.PerformStep()
                Next
            Else
                For Each row As DataRow In dsxls.Tables("Excel").Rows
                    Dim drn As DataRow
                    drn = dt.NewRow()
                    drn("clave_empresa") = row(0)
                    drn("clave_trabajador") = row(1)
                    drn("ausentismo") = row(2)
                    drn("fecha") = row(3)
                    dt.Rows.Add(drn)
                    pbar.PerformStep()
                Next
            End If

            lblcargando.Visible = False
            ' The grid is disabled when the filter left no rows.
            DataGrid1.Enabled = dt.Rows.Count > 0
            DataGrid1.DataSource = dt
            pbar.Value = 0

            ' Export is enabled even when zero rows loaded. In that case export only shows the
            ' completion message.
            btnexportar.Enabled = True
        Catch ex As Exception
            MessageBox.Show(THIS_METHOD & ": " & ex.Message)
        End Try
    End Sub

    Private Sub Exportar_RegistroAusentismos()
        Const THIS_METHOD As String = "Exportar_RegistroAusentismos"
        ' One instance is reused for every row, so each property is overwritten before each import
        ' call.
        Dim clsCatalogos As New CLS_CATALOGOS
        Try
            For Each row As DataRow In dt.Rows
                With clsCatalogos
                    If chkOmiteEmpresa.Checked Then
                        ' With the company omitted, dt has no clave_empresa column, so an empty
                        ' key is sent instead.
                        .CveEmpresa = ""
                    Else
                        .CveEmpresa = row("clave_empresa")
                    End If
                    .CveTrab = row("clave_trabajador")
                    .CveAusentismo = row("ausentismo")
                    .fecha_inicio = row("fecha")
                    .Operacion = "C"
                    ' The flag sent as "SI" or "NO" follows the checkbox state at export time.
                    .Omite_Empresa = IIf(chkOmiteEmpresa.Checked = True, "SI", "NO")
                    .ImportaRegistroAusentismos()
                End With
            Next
            ' If a row throws partway through, the earlier rows have already been imported and
            ' export stays enabled. Clicking export again resends every row.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada")
        Catch ex As Exception
            MessageBox.Show(THIS_METHOD & ": " & ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Excel Files (*.xls)|*.xls"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' A cancelled dialog clears the path, so the next accept click exits early.
            txtarchivo.Text = OpenFileDialog1.FileName
        Else : txtarchivo.Text = ""
        End If
    End Sub

End Class
End Namespace
