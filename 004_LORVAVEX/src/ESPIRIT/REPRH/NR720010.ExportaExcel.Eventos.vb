' Lists a chosen catalog or history of a company in a grid, writes that list to an Excel workbook,
' and transfers the chosen catalog from an origin company to a destination. On load, the form
' fills the origin companies, builds the destination list from them and selects the first catalog.
' Each catalog selection clears the grid, runs that catalog's loader and sets the workbook path in
' txtarchivo. ExportaDataGridToExcel writes the grid's DataTable, a header row and then one row
' per record, into a new workbook through late-bound COM and saves it to that path. The index of
' cmbCatalogo ties the loader, the file name, the columns written as text and the transfer routine
' together, so these four lists must stay in the same order.
Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows.Forms.MessageBox
Imports System.Runtime.InteropServices
Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region


#Region "Manejo del DataGrid1 y procedimiento para exportar a Excel"

    ''' <summary>
    ''' Reads the DataTable behind the grid, takes its column names as headers, and fills Excel cell
    ''' by cell before saving to txtarchivo. It shows a message and stops when the grid has no data
    ''' source.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim xlsApp As Object, dr As DataRow
        Dim CurrCel As Integer, CurrRow As Integer
        ' Titulos1 and Titulos2 hold the same column names; indexes 0 to 500 allow up to 501
        ' columns, and a wider table throws inside the Try and ends in the error message.
        Dim Titulos1(500), Titulos2(500) As String

        Try

            'validar que haya datos
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Exit Sub inside the Try still runs the Finally block, which hides Label5; xlsApp
                ' is still Nothing here, so no COM release happens.
                Exit Sub
            End If
            'ordenesMiniBanco : 720010 - 04-10-2007

            Dim x As Integer, NumTitulos As Integer
            Dim xlsArch As Long = -4143 '-4143 -> xlWorkbookNormal

            'Para colocarlos dentro del 'for each'
            Dim Coltitulo As String

            '-- Ahora incializamos las variables de excel
            CurrRow = 1
            CurrCel = 0
            NumTitulos = 0

            MessageBox.Show("Este proceso puede tardar unos minutos", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            '--- Inicializamos los titulos de las columnas
            For x = 0 To CType(Datos.DataSource, DataTable).Columns.Count - 1
                ' NumTitulos ends equal to the column count, and it bounds both the header loop
                ' and the data loop below.
                Titulos1(x) = dt.Columns(x).ColumnName
                Titulos2(x) = dt.Columns(x).ColumnName
                NumTitulos += 1
            Next


            ' Starts Excel by ProgID with late binding; if Excel cannot be created, the exception
            ' is caught below and only its message is shown.
            xlsApp = CreateObject("Excel.Application")
            With xlsApp
                ' With one sheet per new workbook, Worksheets(1) is the only sheet, and the Cells
                ' calls below write to it.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
            End With

            '-- Gneramos la cantidad de encabezados que sean necesarios (Columnas del datagrid)
            For CurrCel = 0 To NumTitulos - 1
                Coltitulo = Titulos1(CurrCel)

                'ordenesMiniBanco : 720010 - 04-10-2007
                With xlsApp         '--- Renglon, Columna
                    ' Excel cells are 1-based, so grid column 0 goes to sheet column 1 and the
                    ' header fills row 1.
                    .Cells(CurrRow, CurrCel + 1).Value = Coltitulo
                End With

            Next
            CurrRow = CurrRow + 1       '-- Aumentamos 1 renglon antes de empezar a insertar los datos

            'ordenesMiniBanco : 720010 - 04-10-2007
            '-- Reccorremos los renglones del datagrid para sacar la información.
            For Each dr In CType(Datos.DataSource, DataTable).Rows

                CurrCel = 1


                ' CurrRow counts the header row too, so the first record shows "Exportando
                ' Registro : 2"; the "#,##0" format adds group separators, e.g. 1234 shows as
                ' 1,234.
                Label5.Text = "Exportando Registro : " & Format(CurrRow, "#,##0")
                '-- Recorremos las columnas para armar cada registro.
                For CurrCel = 0 To NumTitulos - 1

                    ' For each catalog index, the listed column indexes are written with a leading
                    ' apostrophe, which makes Excel store the value as text so it keeps leading
                    ' zeros and is not turned into a number or date. For example, with catalog 3
                    ' only column 0 is prefixed, and with catalog 1 only columns 1 and 2 are
                    ' prefixed. This table must match the column order that the catalog's loader
                    ' produces.
                    If (cmbCatalogo.SelectedIndex = 0 And (CurrCel = 0 Or CurrCel = 4 Or CurrCel = 5 Or CurrCel = 6 Or CurrCel = 7 Or CurrCel = 8 Or CurrCel = 9 Or CurrCel = 10)) Or (cmbCatalogo.SelectedIndex = 1 And (CurrCel = 1 Or CurrCel = 2)) Or (cmbCatalogo.SelectedIndex = 2 And (CurrCel = 0 Or CurrCel = 1)) Or (cmbCatalogo.SelectedIndex = 3 And CurrCel = 0) Or (cmbCatalogo.SelectedIndex = 4 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 3 Or CurrCel = 4)) Or (cmbCatalogo.SelectedIndex = 5 And CurrCel = 0) Or (cmbCatalogo.SelectedIndex = 6 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 2 Or CurrCel = 7)) Or (cmbCatalogo.SelectedIndex = 7 And (CurrCel = 0 Or CurrCel = 1)) Or (cmbCatalogo.SelectedIndex = 8 And (CurrCel = 0 Or CurrCel = 4 Or CurrCel = 12 Or CurrCel = 13 Or CurrCel = 14 Or CurrCel = 15 Or CurrCel = 16 Or CurrCel = 28 Or CurrCel = 29 Or CurrCel = 34 Or CurrCel = 37 Or CurrCel = 41 Or CurrCel = 44 Or CurrCel = 52)) Or (cmbCatalogo.SelectedIndex = 9 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 2 Or CurrCel = 10)) Or (cmbCatalogo.SelectedIndex = 10 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 3 Or CurrCel = 4)) Or (cmbCatalogo.SelectedIndex = 11 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 3)) Or (cmbCatalogo.SelectedIndex = 12 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 2 Or CurrCel = 9)) Or (cmbCatalogo.SelectedIndex = 13 And (CurrCel = 0 Or CurrCel = 4 Or CurrCel = 6 Or CurrCel = 10)) Or (cmbCatalogo.SelectedIndex = 14 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 2 Or CurrCel = 3 Or CurrCel = 5 Or CurrCel = 8)) Or (cmbCatalogo.SelectedIndex = 15 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 2 Or CurrCel = 12)) Or (cmbCatalogo.SelectedIndex = 16 And (CurrCel = 0 Or CurrCel = 1 Or CurrCel = 3)) Then
                        With xlsApp         '--- Renglon, Columna
                            ' The value is looked up by its trimmed column name and joined to the
                            ' apostrophe as a string.
                            .Cells(CurrRow, CurrCel + 1).Value = "'" & dr.Item(Titulos2(CurrCel).Trim)
                        End With
                    Else
                        With xlsApp         '--- Renglon, Columna
                            ' Other columns pass the raw value, so Excel applies its own type
                            ' conversion.
                            .Cells(CurrRow, CurrCel + 1).Value = dr.Item(Titulos2(CurrCel).Trim)
                        End With
                    End If
                Next
                CurrRow = CurrRow + 1
            Next

            ' Makes Excel visible only after all cells are written, so the user sees the finished
            ' sheet.
            xlsApp.Visible = True

            ' Saves in the normal workbook format to the path set by
            ' cmbCatalogo_SelectedIndexChanged, with no passwords and no backup.
            xlsApp.ActiveWorkbook.SaveAs(fileName:=txtarchivo.Text.Trim, FileFormat:=xlsArch, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)

        Catch exc As System.Exception
            MessageBox.Show("ExportaDataGridToExcel : " & exc.Message)
            Exit Sub
        Finally
            Label5.Visible = False
            ' Releases the COM reference this method holds; it is skipped when Excel never
            ' started.
            If xlsApp IsNot Nothing AndAlso Marshal.IsComObject(xlsApp) Then Marshal.ReleaseComObject(xlsApp)
        End Try
    End Sub

    ''' <summary>
    ''' Binds dt to DataGrid1 and builds one text column style per DataTable column, 50 pixels wide,
    ''' with the header and mapping set to the column name.
    ''' </summary>
    Private Sub llenacolgrid(ByVal dt As DataTable)
        Dim AddCol As Object = New DataGridTextBoxColumn
        Dim tableStyle As Object = New DataGridTableStyle
        ' Binds the grid and drops any earlier table styles before new column styles are built; the new
        ' list can be written to Excel again (btnExcel_Click disables the button for the list it wrote).
        DataGrid1.Enabled = dt.Rows.Count > 0
        btnExcel.Enabled = True
        DataGrid1.DataSource = dt
        DataGrid1.TableStyles.Clear()
        ' The style maps by table name, so it only applies to a grid bound to a table with that
        ' same name.
        tableStyle.MappingName = dt.TableName
        For I As Integer = 0 To dt.Columns.Count - 1
            AddCol = New DataGridTextBoxColumn
            AddCol.Width = 50

            AddCol.MappingName = dt.Columns(I).ColumnName
            AddCol.HeaderText = dt.Columns(I).ColumnName

            tableStyle.GridColumnStyles.Add(AddCol)
        Next

    End Sub


#End Region

    Private Sub chkMismaEmp_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMismaEmp.CausesValidationChanged

    End Sub

    ''' <summary>The user's companies as origin, the others as destination; the first catalog.</summary>
    Private Sub NR720010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtEMPRESAORI = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        cmbEmpresaOri.DataSource = dtEMPRESAORI
        cmbEmpresaOri.DisplayMember = "nombre_compania"
        cmbEmpresaOri.ValueMember = "CLAVE_COMPANIA"
        ' Must follow the binding of cmbEmpresaOri, because the destination list excludes the
        ' origin company's currently selected value.
        TomaCatalogoDes()
        cmbPersonal.SelectedIndex = 0
        ' Setting the index raises cmbCatalogo_SelectedIndexChanged, which loads the first catalog
        ' and sets its file path.
        cmbCatalogo.SelectedIndex = 0
        lcontinua = True
    End Sub

    ''' <summary>The destination companies: the user's companies but the origin.</summary>
    Private Sub TomaCatalogoDes()
        ' Clone copies only the schema, so ImportRow adds back every row whose key differs from
        ' the origin. When no origin is selected, SelectedValue is Nothing, no key matches, and
        ' all companies are kept.
        dtEMPRESADES = dtEMPRESAORI.Clone()
        For Each r As DataRow In dtEMPRESAORI.Rows
            If Not r("CLAVE_COMPANIA").Equals(cmbEmpresaOri.SelectedValue) Then dtEMPRESADES.ImportRow(r)
        Next
        cmbEmpresaDes.DataSource = dtEMPRESADES
        cmbEmpresaDes.DisplayMember = "nombre_compania"
        cmbEmpresaDes.ValueMember = "CLAVE_COMPANIA"
    End Sub

    ''' <summary>
    ''' Shapes the grid for the catalog chosen and names the workbook its rows are written to, the one
    ''' the catalog import (NR700010) reads.
    ''' </summary>
    Private Sub cmbCatalogo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCatalogo.SelectedIndexChanged
        ' The grid is emptied before the loader runs, so a catalog whose loader fills nothing
        ' leaves it empty with a count of 0.
        DataGrid1.Enabled = False
        DataGrid1.DataSource = Nothing
        Label3.Text = "Registros : 0"
        Select Case cmbCatalogo.SelectedIndex
            Case 0 : CatFrecuenciasPago() : path = "Cat_Periodos.xls"
            Case 1 : CatSucursales() : path = "Cat_Sucursales.xls"
            Case 2 : CatCenCostos() : path = "Cat_Cencos.xls"
            Case 3 : CatDivisiones() : path = "Cat_Divisiones.xls"
            Case 4 : CatDeptos() : path = "Cat_Deptos.xls"
            Case 5 : CatFactores() : path = "Cat_Factores.xls"
            Case 6 : CatPuestos() : path = "Cat_Puestos.xls"
            ' Catalog 7 only sets its file name, so the grid stays cleared.
            Case 7 : path = "Cat_Turnos.xls"
            Case 8 : CatTrabajadores() : path = "Tra_Trabajadores.xls"
            Case 9 : Movimientos_Afiliatorios() : path = "Tra_Afiliatorios.xls"
            Case 10 : HistorialesSDP() : path = "Tra_HistorialesSDP.xls"
            Case 11 : RegistroAusentismos() : path = "Hist_Ausentismos.xls"
            Case 12 : RegistroIncapacidades() : path = "Hist_Incapacidades.xls"
            Case 13 : RegistroVacaciones() : path = "Hist_Vacaciones.xls"
            Case 14 : RegistroHistInfonavit() : path = "Hist_Infonavit.xls"
            Case 15 : RegistroSaldos() : path = "Hist_Saldos.xls"
            Case 16 : RegistroAcumulados() : path = "Hist_Acumulados.xls"
        End Select
        ' For example, index 2 gives StartupPath\exportar\Cat_Cencos.xls. An index outside 0 to 16
        ' keeps the previous value of path.
        txtarchivo.Text = Application.StartupPath & "\exportar\" & path
    End Sub

    ''' <summary>Transfers the catalog chosen from the origin company to the destination, or to the origin itself.</summary>
    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        CveEmpresaOri = cmbEmpresaOri.SelectedValue
        ' When chkMismaEmp is checked, the origin company is also the destination, and
        ' cmbEmpresaDes is ignored.
        CveEmpresaDes = If(chkMismaEmp.Checked, cmbEmpresaOri.SelectedValue, cmbEmpresaDes.SelectedValue)
        ' The cases follow the same index order as the catalog list in
        ' cmbCatalogo_SelectedIndexChanged.
        Select Case cmbCatalogo.SelectedIndex
            Case 0 : Exportar_FrecuenciaPago()
            Case 1 : Exportar_Sucursales()
            Case 2 : Exportar_CenCostos()
            Case 3 : Exportar_Divisiones()
            Case 4 : Exportar_Deptos()
            Case 5 : Exportar_Factores()
            Case 6 : Exportar_Puestos()
            Case 7 : Exportar_Turnos()
            Case 8 : Exportar_Trabajadores()
            Case 9 : Exportar_Movimientos_Afiliatorios()
            Case 10 : Exportar_HistorialesSDP()
            Case 11 : Exportar_RegistroAusentismos()
            Case 12 : Exportar_RegistroIncapacidades()
            Case 13 : Exportar_RegistroVacaciones()
            Case 14 : Exportar_HistInfonavit()
            Case 15 : Exportar_Saldos()
            Case 16 : Exportar_Acumulados()
        End Select
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Dispose()
    End Sub

End Class
End Namespace
