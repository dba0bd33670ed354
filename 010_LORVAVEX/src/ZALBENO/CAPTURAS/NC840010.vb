' Maintains the UMA catalogue: a grid lists each record with its date and daily, monthly and
' annual amounts, and buttons let the user add, edit, delete or export to Excel. On load, the
' grid's columns are styled first and then the rows are bound from CLS_GENERAL.GetCatUMA. Add and
' edit open NC840011 modally with an operation code and record ID, then reload the grid. Delete
' reads the selected row into the form's fields, calls BorraCatUMA and writes a log entry built
' from those fields. TomaValor must run before any code that uses those fields.
Namespace ZALBENO.CAPTURAS
Public Class NC840010
    ''' <summary>
    ''' Holds the table last loaded by TomaCatalogo, which replaces it after every add, edit or
    ''' delete.
    ''' </summary>
    Dim dtUMA As New DataTable
    ''' <summary>
    ''' Becomes True only when every load step finishes without an exception.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private _RegID As Integer
    Private Operacion As String
    Private _descripcionBITA As String
    Private _fecha As Date
    ''' <summary>
    ''' The three amounts are kept as text so they can be joined into the log description without
    ''' formatting.
    ''' </summary>
    Private _ImporteDiario As String
    Private _ImporteMensual As String
    Private _ImporteAnual As String

#Region " Windows Form Designer generated code "
    Private Sub NC840010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form before the grid is styled and filled.
            Me.Show()
            SetTableStyle_()
            Me.SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC840010_Load : " & ex.Message)
        End Try
    End Sub

#End Region
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form also closes it.
        Me.Dispose(True)
    End Sub
#Region "Funciones ...."
    Private Sub SetCatalogosGenerales()
        Call TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try
            dtUMA = CLS_GENERAL.GetCatUMA(0)
            If dtUMA IsNot Nothing AndAlso dtUMA.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtUMA
                ' Highlights row 0, so the first record starts out selected.
                dgDatos.Select(0)
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
            End If
            ' Edit, delete and export stay enabled only while the table has at least one row,
            ' which keeps them from acting on an empty grid.
            btnEditar.Enabled = IIf(dtUMA IsNot Nothing AndAlso dtUMA.Rows.Count > 0, True, False)
            btnBorrar.Enabled = IIf(dtUMA IsNot Nothing AndAlso dtUMA.Rows.Count > 0, True, False)
            btnExcel.Enabled = IIf(dtUMA IsNot Nothing AndAlso dtUMA.Rows.Count > 0, True, False)
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub


    Private Sub SetTableStyle_()
        Dim dgTableStyle As DataGridTableStyle
        Dim mTextCol As DataGridTextBoxColumn
        Try


            ' -----------------------------------------------
            ' Control de estilos y columnas del DATAGRID
            '  ------------------------------------------------
            dgDatos.AllowNavigation = True
            ' Uses the first table style already on the grid and appends the columns to it; an
            ' exception is raised and shown if the grid has no style.
            dgTableStyle = dgDatos.TableStyles.Item(0)
            mTextCol = New DataGridTextBoxColumn
            mTextCol.MappingName = "ID"
            mTextCol.HeaderText = "ID"
            mTextCol.Alignment = HorizontalAlignment.Left
            ' A width of zero hides the key column, but it stays in the style, so the Excel export
            ' still writes it.
            mTextCol.Width = 0
            dgTableStyle.GridColumnStyles.Add(mTextCol)

            mTextCol = New DataGridTextBoxColumn
            mTextCol.MappingName = "FECHA"
            mTextCol.HeaderText = "Fecha"
            mTextCol.Alignment = HorizontalAlignment.Center
            mTextCol.Format = "dd/MM/yyyy"
            mTextCol.Width = 120
            mTextCol.NullText = ""
            dgTableStyle.GridColumnStyles.Add(mTextCol)

            mTextCol = New DataGridTextBoxColumn
            mTextCol.MappingName = "IMPORTE_DIARIO"
            mTextCol.HeaderText = "Unidad UMA"
            mTextCol.Alignment = HorizontalAlignment.Right
            ' Shows a value such as 1234.5 as "1,234.50".
            mTextCol.Format = "#,###,##0.00"
            mTextCol.Width = 120
            mTextCol.NullText = ""
            dgTableStyle.GridColumnStyles.Add(mTextCol)

            mTextCol = New DataGridTextBoxColumn
            mTextCol.MappingName = "IMPORTE_MENSUAL"
            mTextCol.HeaderText = "Mensual"
            mTextCol.Alignment = HorizontalAlignment.Right
            mTextCol.Format = "#,###,##0.00"
            mTextCol.Width = 120
            mTextCol.NullText = ""
            dgTableStyle.GridColumnStyles.Add(mTextCol)

            mTextCol = New DataGridTextBoxColumn
            mTextCol.MappingName = "IMPORTE_ANUAL"
            mTextCol.HeaderText = "Anual"
            mTextCol.Alignment = HorizontalAlignment.Right
            mTextCol.Format = "#,###,##0.00"
            mTextCol.Width = 120
            mTextCol.NullText = ""
            dgTableStyle.GridColumnStyles.Add(mTextCol)

            dgTableStyle.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub


    Private Sub TomaValor()
        Dim filView As DataRowView
        Dim fila As DataRow
        Dim dt As DataTable
        Try
            dt = dgDatos.DataSource
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' The current row comes from the binding manager rather than the grid's cell, so
                ' it still points to the right record when the grid is sorted.
                filView = Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current()
                fila = filView.Row
                _RegID = fila.Item("ID")
                ' If FECHA holds DBNull, converting it to Date throws; the Catch shows the error
                ' and the remaining fields keep their earlier values.
                _fecha = fila.Item("FECHA")
                ' These fields are strings. A DBNull in an amount column is kept as empty text.
                _ImporteDiario = fila.Item("IMPORTE_DIARIO").ToString()
                _ImporteMensual = fila.Item("IMPORTE_MENSUAL").ToString()
                _ImporteAnual = fila.Item("IMPORTE_ANUAL").ToString()


            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        ' Operation "A" with RegID 0 opens NC840011 for a new record.
        Dim f = New NC840011 With {
            .Operacion = Operacion.Trim,
            .RegID = 0
            }
        f.ShowDialog()
        f.Dispose()
        ' Reloads the grid so it shows whatever the dialog saved.
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also runs on a double-click in the grid.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"
        Dim f = New NC840011 With {
.Operacion = Operacion.Trim,
.RegID = _RegID
}
        f.ShowDialog()
        f.Dispose()
        TomaCatalogo()
    End Sub
    Private Sub btnBorrar_Click(sender As System.Object, e As System.EventArgs) Handles btnBorrar.Click

        Try
            TomaValor()
            Operacion = "B"

            ' Button2 (No) is the default, so pressing Enter does not delete.
            If MessageBox.Show("Desea Borrar EL Registro UMA", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                Call CLS_GENERAL.BorraCatUMA(_RegID)

                ' The log entry is built from the values TomaValor read before the row was
                ' deleted, so it records what was removed.
                _descripcionBITA = "INSTANCIAS SQL, Operacion: BORRAR "
                _descripcionBITA &= " Fecha : " & _fecha.ToShortDateString
                _descripcionBITA &= ", Importe Diario : " & _ImporteDiario.Trim
                _descripcionBITA &= ", Importe Mensual : " & _ImporteMensual.Trim
                _descripcionBITA &= ", Importe Anual : " & _ImporteAnual.Trim
                CreaBitacora()
            End If
            ' Runs whether or not the user confirmed, clearing the highlight before the grid is
            ' reloaded.
            dgDatos.UnSelect(dgDatos.CurrentRowIndex)
            TomaCatalogo()
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim drc As DataGridCell
        ' Moves the current cell to column 0 of the same row and highlights that row, so clicking
        ' any cell selects the whole record.
        drc.RowNumber = dgDatos.CurrentRowIndex
        drc.ColumnNumber = 0
        dgDatos.CurrentCell = drc
        dgDatos.Select(drc.RowNumber)
    End Sub

#End Region

    Private Sub CreaBitacora()
        Try
            Dim cParam As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            cParam.Bita_Fecha = Now.Date
            ' Uses a 24-hour clock, so 2:05:09 PM is written as "14:05:09".
            cParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            cParam.Bita_Usuario = gUSUARIO.Login.Trim
            cParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            cParam.Bita_Descripcion = _descripcionBITA
            cParam.Bita_NombrePc = Environ("COMPUTERNAME")
            cParam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExcel_Click(sender As System.Object, e As System.EventArgs) Handles btnExcel.Click
        ' The other buttons are disabled during the export so the user cannot start another action
        ' before it returns.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False

        ExportaDataGridToExcel(dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim RowR As Integer      'Control de Filas ...
        Dim Rw As DataRow
        Dim j As Integer         'Control de Columnas ...
        Dim xlApp As Object      'Aplicación Excel asignada a Object porque no sabemos que tipo es, ni de que versión, si no tenemos Excel pues petardeamos.
        Dim TS As System.Windows.Forms.DataGridTableStyle
        Dim CS As System.Windows.Forms.DataGridColumnStyle
        ' Header texts and mapping names are stored by the same index, so column j of the sheet
        ' pairs header j with field j.
        Dim Cabecera(200) As String
        Dim Mapeo(200) As String
        Dim NumColumnas As Integer
        Dim X As String
        Dim dc As System.Collections.IEnumerator
        Dim dr As System.Collections.IEnumerator
        Dim param As Object
        Dim culturaPrevia As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        Try
            'Si el datagrid está vacío ni empezamos ...
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Export starts only after the user closes this message.
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Empezamos en la fila 1
            RowR = 1
            j = 0
            NumColumnas = 0

            'Obtenemos el estilo de columnas del DataGrid
            If Not Datos.TableStyles.Item(0) Is Nothing Then
                ' Reads headers and field names from the grid's column styles, so the sheet
                ' follows the grid's column order and captions, not the table's.
                TS = Datos.TableStyles.Item(0)
                dc = TS.GridColumnStyles.GetEnumerator
                While dc.MoveNext
                    CS = CType(dc.Current, System.Windows.Forms.DataGridColumnStyle)
                    Cabecera(NumColumnas) = CS.HeaderText
                    Mapeo(NumColumnas) = CS.MappingName
                    NumColumnas += 1
                End While
            End If

            'Creamos la aplicación con una instancia de Excel ...
            xlApp = CreateObject("Excel.Application")

            ' Excel automation through COM can reject calls when the thread culture is not en-US.
            ' The previous culture is put back on this thread when the export returns.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            'Creamos una hoja nueva
            param = xlApp
            ' Late binding through an Object variable lets these calls compile without an Excel
            ' reference; they are resolved at run time.
            param.SheetsInNewWorkbook = 1
            param.Workbooks.Add()
            param.Worksheets(1).Select()

            'Establecemos los encabezados de columna
            For j = 0 To NumColumnas - 1
                X = Cabecera(j)
                ' Excel cells are 1-based, so array index j goes to column j + 1; the header fills
                ' row 1.
                param.Cells(RowR, j + 1).Value() = X
            Next

            'Establecemos los valores de las celdas   
            RowR = RowR + 1

            ' Rows are read straight from the bound DataTable, in the table's own order rather
            ' than any sort shown in the grid.
            dr = CType(Datos.DataSource(), DataTable).Rows.GetEnumerator

            While dr.MoveNext

                Rw = CType(dr.Current, DataRow)
                j = 1

                For j = 0 To NumColumnas - 1
                    ' Each value is looked up by the column style's mapping name. With the five
                    ' styles set up here, a row fills columns A to E starting at row 2.
                    param.Cells(RowR, j + 1).Value() = Rw.Item(Mapeo(j).Trim)
                Next
                RowR = RowR + 1

            End While

            'Hacemos visible la hoja
            xlApp.Visible = True
            param = Nothing

        Catch ex As Exception
            If Not xlApp Is Nothing Then
                Try
                    ' Turns off prompts so Quit does not stop on a save dialog; any error from the
                    ' cleanup is ignored so the original message is still shown.
                    xlApp.DisplayAlerts = False
                    xlApp.Quit()
                Catch
                End Try
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Puts back the culture saved on entry, whether the export succeeded or failed.
            System.Threading.Thread.CurrentThread.CurrentCulture = culturaPrevia
            'ReleaseComObject ....
            If Not xlApp Is Nothing Then
                ' Releases this process's COM reference to Excel; the Excel window the user sees
                ' stays open.
                If System.Runtime.InteropServices.Marshal.IsComObject(xlApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If
        End Try
    End Sub

End Class
End Namespace
