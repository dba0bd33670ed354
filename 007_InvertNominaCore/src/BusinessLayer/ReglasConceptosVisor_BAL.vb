Imports InvertNominaCore.DataLayer

Namespace BusinessLayer
    ''' <summary>The rules of the SAT payroll viewer (table ReglasConceptosVisor: CLAVE, CONDICION, Periodo, TipoRegimen, PADRE…).</summary>
    Public Class ReglasConceptosVisor_BAL
        ''' <summary>
        ''' Replaces the rules with the rows of the first sheet of the Excel file, whose first row
        ''' names the table's columns. The rules' web service is not part of the sources: a file
        ''' must be given.
        ''' </summary>
        Public Sub UpDateCatConceptVisorSAt(ByVal FileName As String)
            If String.IsNullOrWhiteSpace(FileName) Then Throw New Exception("UpDateCatConceptVisorSAt: no se indicó el archivo de reglas.")
            Dim hoja As DataTable = CLS_Excel.GetExcelData(FileName).Tables(0)
            Dim columnas As List(Of DataColumn) = hoja.Columns.Cast(Of DataColumn).ToList()
            Dim insert As String = String.Format("INSERT INTO ReglasConceptosVisor ({0}) VALUES ({1})",
                                                 String.Join(", ", columnas.Select(Function(c) "[" & c.ColumnName & "]")),
                                                 String.Join(", ", columnas.Select(Function(c) "@p" & c.Ordinal)))
            Execute("DELETE FROM ReglasConceptosVisor")
            For Each fila As DataRow In hoja.Rows
                Execute(insert, fila.ItemArray)
            Next
        End Sub
    End Class
End Namespace
