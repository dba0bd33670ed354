' Fills a new Excel workbook with three worksheets, one per grid (annual, bimonthly and monthly
' accumulated data), and handles a few related form events. The export reads each grid's first
' table style for headers and mapping names, then starts Excel through late-bound COM and writes
' headers in row 1 and DataTable rows below. The thread culture is swapped around the workbook
' calls and restored in a Finally block. ValidaEsInvert sets the shared OPERACION field and the
' operation combo; a change of that combo re-runs ConsultaAcumulados.
Imports System.Data.SqlClient
Imports LORVAVEX.Clases.IParroquiales
Imports System.Globalization
Imports LORVAVEX.Clases.Validaciones
Imports System.Threading
Imports System.Runtime.InteropServices

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each grid must have a DataTable as its DataSource, because the DirectCast calls below throw
    ''' otherwise; any exception lands in the Catch block and is shown in a message box. Columns are
    ''' written in the order of the table style's GridColumnStyles, with every style whose trimmed
    ''' header is "ID" left out.
    ''' </summary>
    Sub ExportaAcumuladosToExcel(ByVal DatosA As DataGrid, ByVal DatosB As DataGrid, ByVal DatosM As DataGrid)
        Dim r As Integer = 1
        Dim c As Integer = 0
        Dim Fila As DataRow
        Dim xlApp As Object = Nothing 'Tipo Excel
        Dim ColTabla As DataGridTableStyle
        Dim ColIRep As DataGridColumnStyle
        ' Each header and mapping-name array has fixed room for 100 entries (indices 0 to 99).
        Dim Encabezados(99) As String
        Dim Columnas(99) As String
        Dim Encabezados1(99) As String
        Dim Columnas1(99) As String
        Dim Encabezados2(99) As String
        Dim Columnas2(99) As String
        Dim i, i1, i2 As Integer
        ' Kept so that the Finally block can put the caller's culture back on every exit path.
        Dim culturaAnterior As CultureInfo = Thread.CurrentThread.CurrentCulture

        'Se declara una instancia de Excel
        Try
            ' Or evaluates all three checks, and a single grid with no data cancels the whole
            ' export before Excel is started.
            If DatosA.DataSource Is Nothing Or DatosB.DataSource Is Nothing Or DatosM.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            'Obtiene las Columnas visibles del reporte
            i = 0
            ' After this loop i holds the count of non-ID columns: styles headed "ID", "Concepto"
            ' and "Importe" give i = 2, with Encabezados(0) = "Concepto" and Encabezados(1) =
            ' "Importe".
            If DatosA.TableStyles(0) IsNot Nothing Then
                ColTabla = DatosA.TableStyles(0)
                For Each ColIRep In ColTabla.GridColumnStyles
                    If ColIRep.HeaderText.Trim <> "ID" Then
                        Encabezados(i) = ColIRep.HeaderText
                        Columnas(i) = ColIRep.MappingName
                        i += 1
                    End If
                Next
            End If

            i1 = 0
            If DatosB.TableStyles(0) IsNot Nothing Then
                ColTabla = DatosB.TableStyles(0)
                For Each ColIRep In ColTabla.GridColumnStyles
                    If ColIRep.HeaderText.Trim <> "ID" Then
                        Encabezados1(i1) = ColIRep.HeaderText
                        Columnas1(i1) = ColIRep.MappingName
                        i1 += 1
                    End If
                Next
            End If

            i2 = 0
            If DatosM.TableStyles(0) IsNot Nothing Then
                ColTabla = DatosM.TableStyles(0)
                For Each ColIRep In ColTabla.GridColumnStyles
                    If ColIRep.HeaderText.Trim <> "ID" Then
                        Encabezados2(i2) = ColIRep.HeaderText
                        Columnas2(i2) = ColIRep.MappingName
                        i2 += 1
                    End If
                Next
            End If

            ' xlApp is typed Object, so every Excel member used below is resolved at run time and
            ' needs Excel installed on the machine.
            xlApp = CreateObject("Excel.Application")
            ' The thread culture is switched before any workbook call and is restored when the
            ' export ends.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            'Se da de alta un libro nuevo en Excel
            With xlApp
                ' Three sheets are requested so that Worksheets(1) through Worksheets(3) exist for
                ' the three grids.
                .SheetsInNewWorkbook = 3
                .Workbooks.Add()
                .Worksheets(1).Select()
                .Worksheets(1).name = "Acumulado Anual"
                'Se escriben los encabezados
                r = 1
                c = 0
                ' Excel cells are 1-based, so array index c goes to column c + 1; headers fill row
                ' 1 and data starts in row 2.
                For c = 0 To i - 1
                    .Cells(r, c + 1).Value = Encabezados(c)
                Next
                r += 1
                'se rrecorre el DataSet para llenar la información
                For Each Fila In DirectCast(DatosA.DataSource, DataTable).Rows
                    c = 1
                    For c = 0 To i - 1
                        If Columnas(c).Trim <> "ID" Then
                            ' Each value is looked up by mapping name, so every mapped name must
                            ' exist as a DataTable column; a grid with three rows fills rows 2 to
                            ' 4.
                            .Cells(r, c + 1).Value = Fila(Columnas(c))
                        End If
                    Next
                    r += 1
                Next

                .Worksheets(2).Select()
                .Worksheets(2).name = "Acumulado Bimestral"
                'Se escriben los encabezados
                r = 1
                c = 0
                For c = 0 To i1 - 1
                    .Cells(r, c + 1).Value = Encabezados1(c)
                Next
                r += 1
                'se rrecorre el DataSet para llenar la información
                For Each Fila In DirectCast(DatosB.DataSource, DataTable).Rows
                    c = 1
                    For c = 0 To i1 - 1
                        If Columnas1(c).Trim <> "ID" Then
                            .Cells(r, c + 1).Value = Fila(Columnas1(c))
                        End If
                    Next
                    r += 1
                Next

                .Worksheets(3).Select()
                .Worksheets(3).name = "Acumulado Mensual"
                'Se escriben los encabezados
                r = 1
                c = 0
                For c = 0 To i2 - 1
                    .Cells(r, c + 1).Value = Encabezados2(c)
                Next
                r += 1
                'se rrecorre el DataSet para llenar la información
                For Each Fila In DirectCast(DatosM.DataSource, DataTable).Rows
                    c = 1
                    For c = 0 To i2 - 1
                        If Columnas2(c).Trim <> "ID" Then
                            .Cells(r, c + 1).Value = Fila(Columnas2(c))
                        End If
                    Next
                    r += 1
                Next

                ' The workbook is left open and shown to the user rather than saved or closed.
                xlApp.Visible = True
            End With

            ' Only the interop reference is released here; Excel keeps running with the visible
            ' workbook.
            If Marshal.IsComObject(xlApp) Then Marshal.ReleaseComObject(xlApp)
        Catch ex As Exception
            ' On failure Excel is quit and released; the inner Try discards errors from Quit or
            ' release so that the message box is still reached.
            If xlApp IsNot Nothing Then
                Try
                    xlApp.Quit()
                    Marshal.ReleaseComObject(xlApp)
                Catch
                End Try
                xlApp = Nothing
            End If
            MessageBox.Show("ExportaAcumuladosToExcel : " & ex.Message)
        Finally
            ' Finally also runs after the early Exit Sub inside the Try, so the culture is
            ' restored there too.
            Thread.CurrentThread.CurrentCulture = culturaAnterior
        End Try

    End Sub

    ''' <summary>
    ''' Returns the form to a blank state for a new key: clears the three grids, goes back to the
    ''' annual tab, disables printing, export and the grid button panels, blanks the employee labels
    ''' and photo, and puts the focus in txtClave.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        dgAnual.DataSource = Nothing
        dgBimestral.DataSource = Nothing
        dgMensual.DataSource = Nothing
        tapAcumulados.SelectedTab = tpAnual
        btnImprimir.Enabled = False
        btnExportar.Enabled = False
        pnlBotones1.Enabled = False
        pnlbotonesB1.Enabled = False
        pnlbotonesM1.Enabled = False
        picEstatusInactivo.Visible = False
        picFoto.Image = Nothing
        lblNombre.Text = ""
        lblClaveCompania.Text = ""
        lblClaveSucursal.Text = ""
        lblClaveDepto.Text = ""
        lblClavePuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        lblDescCompania.Text = ""
        lblDescSucursal.Text = ""
        lblDescDepto.Text = ""
        lblDescPuesto.Text = ""
        Label38.Visible = False
        txtClave.Text = ""
        txtClave.Focus()
    End Sub

#End Region
    ''' <summary>
    ''' When OPERACION is true, the label and combo are shown with index 0 selected; when it is
    ''' false, both are hidden and index 1 is selected. A change of index raises
    ''' SelectedIndexChanged, which reloads the data.
    ''' </summary>
    Private Sub ValidaEsInvert()
        OPERACION = CLS_PARAMETROS.GetEsInvert
        Label39.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        cmbOperacion.SelectedIndex = IIf(OPERACION, 0, 1)

    End Sub
    ''' <summary>
    ''' Every change of selection, including the one made by ValidaEsInvert, runs ConsultaAcumulados
    ''' again.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ConsultaAcumulados()
    End Sub
    Private Sub dgBimestral_Navigate(ByVal sender As Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles dgBimestral.Navigate
    End Sub

End Class
End Namespace
