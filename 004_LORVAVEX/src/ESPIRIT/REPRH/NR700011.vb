' Shows the import errors returned by CLS_CATALOGOS.GetImportarVerErrores in a read-only grid with
' a single ERROR column, and can copy that grid into a new Excel workbook. On load, the column
' style is added to the grid's first table style before the data is bound, so the grid shows the
' column as styled. The export reads headers and mapping names from that same table style and the
' values from the bound DataTable, so it exports only the columns the grid was styled to show.
Namespace ESPIRIT.REPRH
Public Class NR700011
    Dim dt As DataTable
    Private Sub NR700011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetTableStyle_()
        Call verErrores()
    End Sub
    Private Sub SetTableStyle_()
        Dim DataGridCol As New DataGridTextBoxColumn
        Try
            ' Relies on a table style already existing at index 0; if there is none, the exception
            ' is caught and only reported.
            Dim ts As DataGridTableStyle = DataGrid1.TableStyles(0)

            DataGridCol = New DataGridTextBoxColumn
            With DataGridCol
                .MappingName = "ERROR"
                .HeaderText = "ERROR"
                .Alignment = HorizontalAlignment.Left
                .Width = 1600
                .NullText = ""
            End With
            ts.GridColumnStyles.Add(DataGridCol)

            With ts
                .AlternatingBackColor = Color.GhostWhite
                .BackColor = Color.GhostWhite
                .ForeColor = Color.MidnightBlue
                .GridLineColor = Color.RoyalBlue
                .HeaderBackColor = Color.MidnightBlue
                .HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
                .HeaderForeColor = Color.Lavender
                .LinkColor = Color.Teal
                .SelectionBackColor = Color.MediumSlateBlue
                .SelectionForeColor = Color.White
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click

        ' A modal caller sees Cancel, and a modeless instance is disposed after closing.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose()

    End Sub

    Private Sub verErrores()
        Dim catalogos As New CLS_CATALOGOS
        dt = catalogos.GetImportarVerErrores()
        If Not dt Is Nothing Then
            ' With no rows the grid stays unbound and Label1 keeps its text, so a later export
            ' reports that there is nothing to export.
            If dt.Rows.Count > 0 Then
                DataGrid1.DataSource = dt
                Label1.Text = "Errores : " & Format(dt.Rows.Count, "#,##0")

            End If
        End If
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ExportaDataGridToExcel(DataGrid1)

    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim xlApp As Object

        Dim Fila As Integer = 1
        Dim Columna As Integer = 0
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            ' Up to 201 styled columns fit, and a 202nd would overflow the array and be reported
            ' by the Catch.
            Dim Columnas(0 To 200) As String
            Dim MapeosColumnas(0 To 200) As String
            Dim NumeroColumnas As Integer = 0

            Dim Renglon As DataRow
            Dim titulo As String

            If Not Datos.TableStyles(0) Is Nothing Then

                Dim columnStyle As DataGridTableStyle
                columnStyle = Datos.TableStyles(0)

                Dim ColumnEstilo As DataGridColumnStyle

                For Each ColumnEstilo In columnStyle.GridColumnStyles

                    Columnas(NumeroColumnas) = ColumnEstilo.HeaderText
                    MapeosColumnas(NumeroColumnas) = ColumnEstilo.MappingName
                    NumeroColumnas += 1
                Next
            End If

            ' The culture changes for the current thread and is not restored afterward.
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
            ' Late-bound COM needs Excel to be installed, and a failure to create it lands in the
            ' Catch.
            xlApp = CreateObject("Excel.Application")

            With xlApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                For Columna = 0 To NumeroColumnas - 1
                    titulo = Columnas(Columna)
                    ' Excel cells are 1-based, so array column 0 goes to sheet column 1; headers
                    ' fill row 1 and data starts at row 2, e.g. 3 error rows land in rows 2 to 4.
                    .Cells(Fila, Columna + 1).Value = titulo
                Next
                Fila += 1

                For Each Renglon In CType(Datos.DataSource, DataTable).Rows

                    Columna = 1

                    For Columna = 0 To NumeroColumnas - 1
                        ' Trim removes stray spaces from the mapping names, and a mapping name
                        ' that is not a column of the DataTable throws.
                        .Cells(Fila, Columna + 1).Value = Renglon(MapeosColumnas(Columna).Trim())
                    Next
                    Fila += 1

                Next

                ' The workbook is left open and visible for the user, and Finally releases only
                ' the COM reference.
                .Visible = True

            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally

            If xlApp IsNot Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(xlApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If
        End Try

    End Sub
End Class
End Namespace
