' Stands in for Excel, a host program: the Excel.Application object that
' CreateObject("Excel.Application") makes. A plain stand-in, not Excel and no COM: Mono's
' CreateObject finds this class by its ProgId in the program's folder. Workbooks keep the cells
' that are set; SaveAs writes them to the file named, as CSV. Showing Excel (Visible = True) writes
' each workbook to its file (Book1.csv… in the Documents folder until it is saved), and the file
' follows the cells set while Excel is shown. A date is written as the sheet shows it, in the culture
' the program had as it first started Excel (day-first under es-MX), as Excel keeps dates as dates
' whatever culture the program sets later.

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Private mVisible As Boolean
        ''' <summary>The program's culture as it first started Excel, in which the sheets show dates.</summary>
        Friend Shared Culture As CultureInfo

        Public Sub New()
            If Culture Is Nothing Then Culture = CultureInfo.CurrentCulture
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Workbooks As Workbooks
        Public Property SheetsInNewWorkbook As Integer = 1
        ''' <summary>The stand-in asks the user nothing, so this is only kept.</summary>
        Public Property DisplayAlerts As Boolean = True

        ''' <summary>Closes Excel: its workbooks go unsaved, and a shown one's file is written no more.</summary>
        Public Sub Quit()
            mVisible = False
            Workbooks.Close()
        End Sub

        ''' <summary>The workbook added last, or Nothing.</summary>
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.LastOrDefault()
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveWorkbook.Worksheets
            End Get
        End Property

        ''' <summary>The cells of the active workbook's active sheet.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Cells
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value
                If value Then
                    For Each book In Workbooks
                        book.Show()
                    Next
                End If
            End Set
        End Property
    End Class

    Public Class Workbooks
        Implements IEnumerable(Of Workbook)

        Private ReadOnly mApplication As Application
        Private ReadOnly mBooks As New List(Of Workbook)

        Friend Sub New(ByVal app As Application)
            mApplication = app
        End Sub

        ''' <summary>A new workbook, Book1, Book2…, with SheetsInNewWorkbook sheets.</summary>
        Public Function Add() As Workbook
            Dim book As New Workbook(mApplication, "Book" & (mBooks.Count + 1))
            mBooks.Add(book)
            If mApplication.Visible Then book.Show()
            Return book
        End Function

        Friend Sub Close()
            mBooks.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Workbook) Implements IEnumerable(Of Workbook).GetEnumerator
            Return mBooks.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mBooks.GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly mApplication As Application
        Private mFileName As String
        Private mTimer As Timer

        Friend Sub New(ByVal app As Application, ByVal name As String)
            mApplication = app
            Me.Name = name
            Worksheets = New Sheets
            For i = 1 To Math.Max(app.SheetsInNewWorkbook, 1)
                Worksheets.Add(New Worksheet(Me, "Sheet" & i))
            Next
            ActiveSheet = Worksheets(1)
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Worksheets As Sheets
        Public Property ActiveSheet As Worksheet

        ''' <summary>Writes the cells to the file, as CSV whatever the format asked.</summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing,
                          Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing,
                          Optional ByVal CreateBackup As Object = Nothing)
            mFileName = Filename
            Write()
        End Sub

        Friend Sub Show()
            If mFileName Is Nothing Then mFileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Name & ".csv")
            Write()
        End Sub

        ''' <summary>While Excel is shown, the file is written again once the cells stop changing.</summary>
        Friend Sub CellsChanged()
            If Not mApplication.Visible OrElse mFileName Is Nothing Then Return
            If mTimer Is Nothing Then mTimer = New Timer(Sub(state) Write())
            mTimer.Change(200, Timeout.Infinite)
        End Sub

        Private Sub Write()
            SyncLock Me
                Dim used = Worksheets.Where(Function(s) s.Values.Count > 0).ToList()
                Dim csv As New StringBuilder
                For Each sheet In used
                    If used.Count > 1 Then csv.AppendLine(sheet.Name)
                    sheet.AppendCsv(csv, Application.Culture)
                Next
                File.WriteAllText(mFileName, csv.ToString())
            End SyncLock
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable(Of Worksheet)

        Private ReadOnly mSheets As New List(Of Worksheet)

        Friend Sub Add(ByVal sheet As Worksheet)
            mSheets.Add(sheet)
        End Sub

        ''' <summary>The sheet by its number (from 1) or its name.</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As Worksheet
            Get
                If TypeOf index Is String Then Return mSheets.Find(Function(s) String.Equals(s.Name, index, StringComparison.OrdinalIgnoreCase))
                Return mSheets(CInt(index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return mSheets.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mSheets.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Values As New Dictionary(Of Point, Object)

        Friend Sub New(ByVal book As Workbook, ByVal name As String)
            Workbook = book
            Me.Name = name
            Cells = New Range(Me, 1, 1)
        End Sub

        Friend ReadOnly Property Workbook As Workbook
        Public Property Name As String
        Public ReadOnly Property Cells As Range

        Public Sub [Select]()
            Workbook.ActiveSheet = Me
        End Sub

        Friend Sub AppendCsv(ByVal csv As StringBuilder, ByVal culture As CultureInfo)
            Dim rows = Values.Keys.Max(Function(p) p.Y)
            Dim cols = Values.Keys.Max(Function(p) p.X)
            For r = 1 To rows
                Dim fields As New List(Of String)
                For c = 1 To cols
                    Dim v As Object = Nothing
                    Values.TryGetValue(New Point(c, r), v)
                    Dim text = If(TypeOf v Is Date, CDate(v).ToString(If(CDate(v).TimeOfDay = TimeSpan.Zero, "d", "g"), culture), Convert.ToString(v, CultureInfo.InvariantCulture))
                    ' A leading apostrophe only marks the value as text.
                    If TypeOf v Is String AndAlso text.StartsWith("'") Then text = text.Substring(1)
                    If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then text = """" & text.Replace("""", """""") & """"
                    fields.Add(text)
                Next
                csv.AppendLine(String.Join(",", fields))
            Next
        End Sub
    End Class

    ''' <summary>A cell; Item(row, column) is the cell that far from it, as Cells(row, column).</summary>
    Public Class Range
        Private ReadOnly mSheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal column As Integer)
            mSheet = sheet
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Default Public ReadOnly Property Item(ByVal rowIndex As Object, ByVal columnIndex As Object) As Range
            Get
                Return New Range(mSheet, Row + CInt(rowIndex) - 1, Column + CInt(columnIndex) - 1)
            End Get
        End Property

        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                SyncLock mSheet.Workbook
                    mSheet.Values.TryGetValue(New Point(Column, Row), v)
                End SyncLock
                Return v
            End Get
            Set(ByVal v As Object)
                SyncLock mSheet.Workbook
                    If v Is Nothing OrElse TypeOf v Is DBNull Then mSheet.Values.Remove(New Point(Column, Row)) Else mSheet.Values(New Point(Column, Row)) = v
                End SyncLock
                mSheet.Workbook.CellsChanged()
            End Set
        End Property
    End Class

End Namespace
