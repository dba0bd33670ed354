Imports System.IO
Imports ExcelDataReader

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>
    ''' Excel workbooks read with ExcelDataReader: one table per sheet, the first row the column names. A file
    ''' that is no workbook is read as CSV, what the Excel stand-in (stubs/Excel) saves.
    ''' </summary>
    Public Class CLS_Excel
        ''' <summary>The sheets of an .xls or .xlsx workbook.</summary>
        Public Shared Function GetExcelData(ByVal FileName As String) As DataSet
            Using stream As FileStream = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim reader As IExcelDataReader
                Try
                    reader = ExcelReaderFactory.CreateReader(stream)
                Catch ex As ExcelDataReader.Exceptions.HeaderException
                    stream.Position = 0
                    reader = ExcelReaderFactory.CreateCsvReader(stream)
                End Try
                Using reader
                    Dim ds As New DataSet
                    Do
                        Dim dt As New DataTable(reader.Name)
                        Dim first As Boolean = True
                        While reader.Read()
                            If first Then
                                For i As Integer = 0 To reader.FieldCount - 1
                                    Dim name As String = Convert.ToString(reader.GetValue(i)).Trim
                                    If name = String.Empty OrElse dt.Columns.Contains(name) Then name = "Column" & (i + 1)
                                    dt.Columns.Add(name, GetType(Object))
                                Next
                                first = False
                            Else
                                Dim values(dt.Columns.Count - 1) As Object
                                For i As Integer = 0 To Math.Min(reader.FieldCount, dt.Columns.Count) - 1
                                    ' An empty field of a CSV is an empty cell, which a workbook reads as null.
                                    values(i) = If(reader.GetValue(i), DBNull.Value)
                                    If "".Equals(values(i)) Then values(i) = DBNull.Value
                                Next
                                dt.Rows.Add(values)
                            End If
                        End While
                        ds.Tables.Add(dt)
                    Loop While reader.NextResult()
                    Return ds
                End Using
            End Using
        End Function

        ''' <summary>The sheets of a workbook of the newer formats (.xlsx); same as GetExcelData.</summary>
        Public Shared Function GetDataOfExcel(ByVal FileName As String) As DataSet
            Return GetExcelData(FileName)
        End Function

        ''' <summary>The sheets of an .xlsx workbook; same as GetExcelData.</summary>
        Public Shared Function GetExcelDataXLSX(ByVal FileName As String) As DataSet
            Return GetExcelData(FileName)
        End Function

        ''' <summary>The .xlsx file the user names to save to; empty when the user cancels.</summary>
        Public Shared Function AskForExcelFileNameToSave2() As String
            Using dialog As New SaveFileDialog With {.Filter = "Excel|*.xlsx", .DefaultExt = "xlsx"}
                Return If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName, String.Empty)
            End Using
        End Function

        ''' <summary>Saves the grid's rows to the .xlsx file the user names and opens it.</summary>
        Public Shared Sub ExportAndOpenExcelFile(ByVal Grid As DevExpress.XtraGrid.GridControl)
            Dim fileName As String = AskForExcelFileNameToSave2()
            If fileName = String.Empty Then Return
            Grid.ExportToXlsx(fileName)
            Try
                Process.Start(fileName)
            Catch ex As System.ComponentModel.Win32Exception
                ' No program here opens the file: the file written is the export.
            End Try
        End Sub
    End Class
End Namespace
