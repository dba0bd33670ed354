Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.DataLayer

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAJ, Carga Excel Visor SAT: the SAT's payroll totals of a company's year, from the first
    ''' sheet of a workbook whose first row names the viewer's columns (Clave, Concepto, Total,
    ''' Enero … Diciembre). The year's earlier load is set aside (CLS_VisorSatNomina_DAL.DeleteFrom)
    ''' and the new one, numbered after the last (GetIdBitacora), is written to the viewer's SAT
    ''' book (CLS_StructureBook_BAL).
    ''' </summary>
    Public Class xINC180010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly Business As ComboBoxEdit
        Private ReadOnly Year, File As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Carga Excel Visor SAT"
            Business = AddBusiness(ClientPanel)
            Year = AddYear(ClientPanel)
            File = AddPath(ClientPanel, "Archivo", "Excel|*.xls;*.xlsx")
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Cargar", AddressOf LoadSheet)
        End Sub

        Private Sub LoadSheet()
            Dim rfc As String = RFCOf(Business)
            Dim periodo As Integer = CInt(Year.Text)
            Dim hoja As DataTable = New CLS_ImportCatalogoNomina_BAL().GetDataToExcel(File.Text.Trim).Tables(0)
            Dim visorDAL As New CLS_VisorSatNomina_DAL
            Dim bitacora As Integer = CInt(visorDAL.GetIdBitacora().Rows(0)("Bitacora")) + 1
            visorDAL.DeleteFrom(rfc, periodo)
            Dim book As New CLS_StructureBook_BAL(CLS_VisorSatNomina_DAL.BooKName, 1)
            For Each fila As DataRow In hoja.Rows
                Dim row As DataRow = book.Data.NewRow()
                For Each columna As DataColumn In hoja.Columns
                    If book.Data.Columns.Contains(columna.ColumnName) AndAlso Not String.IsNullOrWhiteSpace(Convert.ToString(fila(columna))) Then row(columna.ColumnName) = fila(columna)
                Next
                row("RFC") = rfc
                row("Periodo") = periodo
                row("Bitacora") = bitacora
                book.AddRow(row)
            Next
            book.InsertBook(New List(Of CLS_StructureBook_BAL) From {book})
            Bind(Grid, book.Data)
        End Sub
    End Class
End Namespace
