' Stand-in for DevExpress.Spreadsheet and DevExpress.XtraPrinting: a workbook of worksheets that
' takes a DataTable and saves itself as a plain .xlsx file (cell values only, no styles), and the
' export options that GridControl.ExportToXlsx takes.

Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Security
Imports System.Text

Namespace DevExpress.Spreadsheet
    Public Enum DocumentFormat
        Undefined
        Xlsx
    End Enum

    Public Enum BuiltInTableStyleId
        TableStyleLight1
        TableStyleLight10
        TableStyleMedium2
    End Enum

    Public Class TableStyle
        Public Sub New(id As BuiltInTableStyleId)
            Me.Id = id
        End Sub

        Public ReadOnly Property Id As BuiltInTableStyleId
    End Class

    ''' <summary>A block of cells: rows and columns counted from 0.</summary>
    Public Class CellRange
        Public Sub New(topRow As Integer, leftColumn As Integer, bottomRow As Integer, rightColumn As Integer)
            Me.TopRowIndex = topRow
            Me.LeftColumnIndex = leftColumn
            Me.BottomRowIndex = bottomRow
            Me.RightColumnIndex = rightColumn
        End Sub

        Public ReadOnly Property TopRowIndex As Integer
        Public ReadOnly Property LeftColumnIndex As Integer
        Public ReadOnly Property BottomRowIndex As Integer
        Public ReadOnly Property RightColumnIndex As Integer
    End Class

    Public Class Table
        Public Sub New(range As CellRange, hasHeaders As Boolean)
            Me.Range = range
            Me.HasHeaders = hasHeaders
        End Sub

        Public ReadOnly Property Range As CellRange
        Public ReadOnly Property HasHeaders As Boolean
        Public Property Style As TableStyle
        Public Property ShowTableStyleRowStripes As Boolean = True
        Public Property ShowTableStyleColumnStripes As Boolean
    End Class

    Public Class TableCollection
        Inherits List(Of Table)

        Public Overloads Function Add(range As CellRange, hasHeaders As Boolean) As Table
            Dim table As New Table(range, hasHeaders)
            MyBase.Add(table)
            Return table
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        Public Property Name As String = "Sheet1"
        Public ReadOnly Property Tables As New TableCollection

        Friend Sub SetValue(row As Integer, column As Integer, value As Object)
            Values(Tuple.Create(row, column)) = value
        End Sub

        ''' <summary>Writes the table's rows (with a header row of column names when asked) from the given cell on.</summary>
        Public Sub Import(source As DataTable, addHeader As Boolean, firstRowIndex As Integer, firstColumnIndex As Integer)
            Dim row = firstRowIndex
            If addHeader Then
                For c = 0 To source.Columns.Count - 1
                    SetValue(row, firstColumnIndex + c, source.Columns(c).ColumnName)
                Next
                row += 1
            End If
            For Each dr As DataRow In source.Rows
                For c = 0 To source.Columns.Count - 1
                    SetValue(row, firstColumnIndex + c, dr(c))
                Next
                row += 1
            Next
        End Sub

        Public Function GetUsedRange() As CellRange
            If Values.Count = 0 Then Return New CellRange(0, 0, 0, 0)
            Return New CellRange(Values.Keys.Min(Function(k) k.Item1), Values.Keys.Min(Function(k) k.Item2),
                                 Values.Keys.Max(Function(k) k.Item1), Values.Keys.Max(Function(k) k.Item2))
        End Function
    End Class

    Public Class Workbook
        Implements IDisposable

        Public ReadOnly Property Worksheets As New List(Of Worksheet) From {New Worksheet}

        Public ReadOnly Property TableStyles(id As BuiltInTableStyleId) As TableStyle
            Get
                Return New TableStyle(id)
            End Get
        End Property

        ''' <summary>
        ''' The format argument is ignored and an .xlsx package is always written, holding cell
        ''' values only; the sheets' tables and their styles are not saved, whereas DevExpress would
        ''' save them with the document.
        ''' </summary>
        Public Sub SaveDocument(fileName As String, format As DocumentFormat)
            XlsxWriter.Save(fileName, Worksheets)
        End Sub

        ''' <summary>
        ''' Empty body: the stub holds nothing that needs releasing, so disposing has no effect.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Writes worksheets' values as the plainest .xlsx package: numbers as numbers, the rest as text.</summary>
    Friend Module XlsxWriter
        Public Sub Save(fileName As String, sheets As IEnumerable(Of Worksheet))
            If File.Exists(fileName) Then File.Delete(fileName)
            Using zip = ZipFile.Open(fileName, ZipArchiveMode.Create)
                Dim list = sheets.ToList()
                Dim types As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?><Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/>")
                Dim book As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?><workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets>")
                Dim rels As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">")
                For i = 1 To list.Count
                    types.Append($"<Override PartName=""/xl/worksheets/sheet{i}.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/>")
                    book.Append($"<sheet name=""{SecurityElement.Escape(list(i - 1).Name)}"" sheetId=""{i}"" r:id=""rId{i}""/>")
                    rels.Append($"<Relationship Id=""rId{i}"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet{i}.xml""/>")
                    Write(zip, $"xl/worksheets/sheet{i}.xml", SheetXml(list(i - 1)))
                Next
                Write(zip, "[Content_Types].xml", types.Append("</Types>").ToString())
                Write(zip, "_rels/.rels", "<?xml version=""1.0"" encoding=""UTF-8""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
                Write(zip, "xl/workbook.xml", book.Append("</sheets></workbook>").ToString())
                Write(zip, "xl/_rels/workbook.xml.rels", rels.Append("</Relationships>").ToString())
            End Using
        End Sub

        Private Sub Write(zip As ZipArchive, name As String, text As String)
            Using w As New StreamWriter(zip.CreateEntry(name).Open(), New UTF8Encoding(False))
                w.Write(text)
            End Using
        End Sub

        Private Function SheetXml(sheet As Worksheet) As String
            Dim sb As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?><worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>")
            For Each row In sheet.Values.Where(Function(kv) kv.Value IsNot Nothing AndAlso Not IsDBNull(kv.Value)).GroupBy(Function(kv) kv.Key.Item1).OrderBy(Function(g) g.Key)
                sb.Append($"<row r=""{row.Key + 1}"">")
                For Each cell In row.OrderBy(Function(kv) kv.Key.Item2)
                    Dim ref = ColumnName(cell.Key.Item2) & (row.Key + 1)
                    Dim v = cell.Value
                    If TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse
                       TypeOf v Is Single OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal Then
                        sb.Append($"<c r=""{ref}""><v>{Convert.ToString(v, CultureInfo.InvariantCulture)}</v></c>")
                    Else
                        ' Dates and booleans end up as inline text, a date as yyyy-MM-dd HH:mm:ss
                        ' and a boolean as True or False, unlike the DevExpress spreadsheet, which
                        ' stores dates as numbers and booleans as boolean cells.
                        Dim text = If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm:ss"), Convert.ToString(v))
                        sb.Append($"<c r=""{ref}"" t=""inlineStr""><is><t xml:space=""preserve"">{SecurityElement.Escape(text)}</t></is></c>")
                    End If
                Next
                sb.Append("</row>")
            Next
            Return sb.Append("</sheetData></worksheet>").ToString()
        End Function

        ''' <summary>0 → A, 25 → Z, 26 → AA.</summary>
        Private Function ColumnName(index As Integer) As String
            Dim name = ""
            index += 1
            While index > 0
                name = ChrW(AscW("A"c) + (index - 1) Mod 26) & name
                index = (index - 1) \ 26
            End While
            Return name
        End Function
    End Module
End Namespace

Namespace DevExpress.XtraPrinting
    Public Class XlsxExportOptionsEx
        Public Property ExportType As Export.ExportType
        Public Property SheetName As String
    End Class
End Namespace
