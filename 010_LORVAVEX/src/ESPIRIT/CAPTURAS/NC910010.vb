' A search form for worker records that looks them up by one identifier chosen in cmbBuscar, shows
' the matches in dgDatos and can copy the shown grid into a new Excel workbook. btnBuscar_Click
' first rebuilds the grid columns with SetTableStyle_ from the combo index, then binds the
' DataTable returned by CLS_TRABAJADOR.GetBuscar. The Excel export reads those same column styles
' back, so the headers and the field names it writes follow whatever SetTableStyle_ last built.
' Changing the combo clears the grid and the search text, so old rows are never left under columns
' built for a different field.
Namespace ESPIRIT.CAPTURAS
Public Class NC910010

#Region "Declaraciones"
#End Region

#Region "Inicio"

    Private Sub NC910010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Show()
            ' Setting index 0 normally raises cmbBuscar_SelectedIndexChanged, so the form starts
            ' with an empty, disabled grid searching by the first field.
            cmbBuscar.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show("NC910010_Load : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Botones"

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

#End Region

#Region "formato encabezados"

    ''' <summary>
    ''' Needs the grid to already hold a table style at index 0; otherwise the indexer throws and
    ''' the Catch shows the message. Four fixed columns are always built, then exactly one more
    ''' chosen by the combo index: 0 bank account, 1 card number, 2 CLABE, 3 affiliation number, 4
    ''' RFC, 5 CURP.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try

            Dim TableStyle As DataGridTableStyle
            Dim ColumnStyle As DataGridTextBoxColumn

            dgDatos.AllowNavigation = True

            TableStyle = dgDatos.TableStyles(0)

            ' Clearing first stops columns from an earlier search from piling up, since each
            ' search rebuilds the list.
            TableStyle.GridColumnStyles.Clear()

            ColumnStyle = New DataGridTextBoxColumn()
            ColumnStyle.MappingName = "CLAVE_EMPRESA"
            ColumnStyle.HeaderText = "Empresa"
            ColumnStyle.Alignment = HorizontalAlignment.Left
            ColumnStyle.Width = 70
            TableStyle.GridColumnStyles.Add(ColumnStyle)

            ColumnStyle = New DataGridTextBoxColumn()
            ColumnStyle.MappingName = "CLAVE_TRABAJADOR"
            ColumnStyle.HeaderText = "Trabajador"
            ColumnStyle.Alignment = HorizontalAlignment.Left
            ColumnStyle.Width = 70
            ColumnStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(ColumnStyle)
            TableStyle.ReadOnly = True

            ColumnStyle = New DataGridTextBoxColumn()
            ColumnStyle.MappingName = "NOMBRE"
            ColumnStyle.HeaderText = "Nombre"
            ColumnStyle.Alignment = HorizontalAlignment.Left
            ColumnStyle.Width = 250
            ColumnStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(ColumnStyle)
            TableStyle.ReadOnly = True

            ColumnStyle = New DataGridTextBoxColumn()
            ColumnStyle.MappingName = "ACTIVO"
            ColumnStyle.HeaderText = "Activo"
            ColumnStyle.Alignment = HorizontalAlignment.Left
            ColumnStyle.Width = 40
            ColumnStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(ColumnStyle)
            TableStyle.ReadOnly = True

            ' Only one of these index checks can match, so a given search shows five columns in
            ' all; an index outside 0 to 5 leaves only the four fixed ones.
            If cmbBuscar.SelectedIndex = 0 Then
                ColumnStyle = New DataGridTextBoxColumn()
                ColumnStyle.MappingName = "CUENTA_BANCARIA"
                ColumnStyle.HeaderText = "Cuenta Bancaria"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 100
                ColumnStyle.NullText = ""
                TableStyle.GridColumnStyles.Add(ColumnStyle)
                TableStyle.ReadOnly = True
            End If

            If cmbBuscar.SelectedIndex = 1 Then
                ColumnStyle = New DataGridTextBoxColumn()
                ColumnStyle.MappingName = "NUMERO_TARJETA"
                ColumnStyle.HeaderText = "Numero Tarjeta"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 100
                ColumnStyle.NullText = ""
                TableStyle.GridColumnStyles.Add(ColumnStyle)
                TableStyle.ReadOnly = True
            End If

            If cmbBuscar.SelectedIndex = 2 Then
                ColumnStyle = New DataGridTextBoxColumn()
                ColumnStyle.MappingName = "CUENTA_CLABE"
                ColumnStyle.HeaderText = "Cuenta CLABE"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 100
                ColumnStyle.NullText = ""
                TableStyle.GridColumnStyles.Add(ColumnStyle)
                TableStyle.ReadOnly = True
            End If

            If cmbBuscar.SelectedIndex = 3 Then
                ColumnStyle = New DataGridTextBoxColumn()
                ColumnStyle.MappingName = "NUMERO_AFILIACION"
                ColumnStyle.HeaderText = "Numero Afiliacion"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 100
                ColumnStyle.NullText = ""
                TableStyle.GridColumnStyles.Add(ColumnStyle)
                TableStyle.ReadOnly = True
            End If

            If cmbBuscar.SelectedIndex = 4 Then
                ColumnStyle = New DataGridTextBoxColumn()
                ColumnStyle.MappingName = "RFC"
                ColumnStyle.HeaderText = "RFC"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 100
                ColumnStyle.NullText = ""
                TableStyle.GridColumnStyles.Add(ColumnStyle)
                TableStyle.ReadOnly = True
            End If

            If cmbBuscar.SelectedIndex = 5 Then
                ColumnStyle = New DataGridTextBoxColumn()
                ColumnStyle.MappingName = "CURP"
                ColumnStyle.HeaderText = "CURP"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 100
                ColumnStyle.NullText = ""
                TableStyle.GridColumnStyles.Add(ColumnStyle)
                TableStyle.ReadOnly = True
            End If

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub


#End Region

#Region "Importar Excel"

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Close is off during the export so the form can't be disposed while the export's message
        ' boxes are open.
        btnCerrar.Enabled = False
        ExportaDataGridToExcel(dgDatos)
        btnCerrar.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies the grid as styled, not the whole DataTable: only the mapped columns are written, in
    ''' style order, under their header text. Row 1 holds the headers and data starts at row 2. For
    ''' example, a search by index 0 fills A1 to E1 with Empresa, Trabajador, Nombre, Activo and
    ''' Cuenta Bancaria, and the first match goes into row 2.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim Renglon As Integer
        Dim i As Integer
        Dim vRow As DataRow
        Dim objExcel As Object = Nothing
        Dim vColTable As DataGridTableStyle
        Dim vColStyle As DataGridColumnStyle
        Dim vHeader(200) As String
        Dim vMapeo(200) As String
        Dim vCont As Integer
        Dim vColName As String

        Try

            ' An empty search sets DataSource to Nothing in btnBuscar_Click, so this is the case
            ' after no matches.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Renglon = 1
            i = 0
            vCont = 0


            If Not Datos.TableStyles(0) Is Nothing Then

                vColTable = Datos.TableStyles(0)

                ' The two arrays stay aligned by vCont: slot n holds the header and field name of
                ' the nth column style.
                For Each vColStyle In vColTable.GridColumnStyles
                    vHeader(vCont) = vColStyle.HeaderText
                    vMapeo(vCont) = vColStyle.MappingName
                    vCont = vCont + 1
                Next
            End If

            ' Late binding via CreateObject means Excel must be installed; if it is not, the call
            ' fails and the Catch shows the message.
            objExcel = CreateObject("Excel.Application")

            With objExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For i = 0 To vCont - 1
                    vColName = vHeader(i)
                    .Cells(Renglon, i + 1).Value = vColName
                Next

                Renglon = Renglon + 1

                ' The cast works because btnBuscar_Click only ever binds a DataTable. Each cell is
                ' looked up by field name, so a style column missing from the table throws and
                ' stops the export partway.
                For Each vRow In CType(Datos.DataSource, DataTable).Rows

                    i = 1
                    For i = 0 To vCont - 1
                        .Cells(Renglon, i + 1).Value = vRow(vMapeo(i).Trim)
                    Next

                    Renglon = Renglon + 1
                Next

                ' Excel is shown only after all cells are written; the Finally releases this
                ' reference but leaves the workbook open for the user.
                objExcel.Visible = True

            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If objExcel IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            End If
        End Try
    End Sub

#End Region

#Region "Busqueda por DataGrid"

    ''' <summary>
    ''' Whatever cell is clicked, the current cell is moved to column 0 and the whole row is
    ''' highlighted, so the grid acts as a row picker.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Tabla As DataGridCell
        Tabla.RowNumber = dgDatos.CurrentRowIndex
        Tabla.ColumnNumber = 0
        dgDatos.CurrentCell = Tabla
        dgDatos.Select(Tabla.RowNumber)
    End Sub

#End Region

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        Try
            SetTableStyle_()
            ' The combo index goes through unchanged as the search kind, so the combo item order
            ' must match the order GetBuscar expects and the order the columns are chosen in
            ' SetTableStyle_.
            Dim ds As DataTable = CLS_TRABAJADOR.GetBuscar(cmbBuscar.SelectedIndex, txtBuscar.Text.Trim)
            ' Nothing and an empty table are handled the same: the grid is cleared and disabled.
            If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = ds
                dgDatos.Select(0)
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
            End If

            ' Shown whether or not anything was found.
            MessageBox.Show("Busqueda Termino.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnBuscar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The grid's columns belong to the previous field, so its rows and the old search text are
    ''' cleared together.
    ''' </summary>
    Private Sub cmbBuscar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBuscar.SelectedIndexChanged
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        txtBuscar.Text = ""
    End Sub
End Class
End Namespace
