' Stand-in for DevExpress.XtraGrid: a GridControl shows its DataSource through a DataGridView,
' laid out by its MainView's columns (FieldName, Caption, VisibleIndex, DisplayFormat). Unbound
' columns take their values from CustomUnboundColumnData; a row handle is the row's index in the
' bound list.

Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid
    Public Class GridControl
        Inherits Panel
        Implements ISupportInitialize

        Public Const InvalidRowHandle As Integer = Integer.MinValue

        Friend ReadOnly Grid As New DataGridView With {
            .Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False, .BackgroundColor = SystemColors.Window}
        Private m_DataSource As Object
        Private m_MainView As BaseView

        Public Sub New()
            Controls.Add(Grid)
            AddHandler Grid.CellFormatting, Sub(s, e) TryCast(m_MainView, ColumnView)?.FormatCell(e)
            AddHandler Grid.DataError, Sub(s, e) e.ThrowException = False
        End Sub

        Public ReadOnly Property ViewCollection As New ItemCollection(Of BaseView)
        Public ReadOnly Property RepositoryItems As New ItemCollection(Of RepositoryItem)
        Public ReadOnly Property EmbeddedNavigator As New EmbeddedNavigator
        Public Property MenuManager As Object

        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(value As Object)
                m_DataSource = value
                RefreshDataSource()
            End Set
        End Property

        Public Property MainView As BaseView
            Get
                If m_MainView Is Nothing Then MainView = New GridView
                Return m_MainView
            End Get
            Set(value As BaseView)
                m_MainView = value
                If value IsNot Nothing Then
                    If Not ViewCollection.Contains(value) Then ViewCollection.Add(value)
                    value.GridControl = Me
                End If
                RefreshDataSource()
            End Set
        End Property

        Public ReadOnly Property FocusedView As BaseView
            Get
                Return MainView
            End Get
        End Property

        ''' <summary>The rows of DataSource as the grid lists them (a DataTable's DefaultView).</summary>
        Friend Function List() As IList
            Return Lists.ListOf(m_DataSource)
        End Function

        Friend Function ItemProperties() As PropertyDescriptorCollection
            Return Lists.FieldsOf(m_DataSource)
        End Function

        ''' <summary>Lays the grid out again from the main view and reads the data source anew.</summary>
        Public Sub RefreshDataSource()
            TryCast(m_MainView, ColumnView)?.LayoutGrid()
        End Sub

        ''' <summary>Writes the main view's visible columns and rows to an .xlsx workbook.</summary>
        Public Sub ExportToXlsx(filePath As String, Optional options As XtraPrinting.XlsxExportOptionsEx = Nothing)
            Dim view = TryCast(MainView, ColumnView)
            Dim sheet As New Spreadsheet.Worksheet With {.Name = If(options?.SheetName, "Sheet1")}
            If view IsNot Nothing Then view.ExportTo(sheet)
            Spreadsheet.XlsxWriter.Save(filePath, {sheet})
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class EmbeddedNavigator
        Public Property Margin As Padding
    End Class

    Public Class GridSummaryItem
        Public Sub New()
        End Sub

        Public Sub New(summaryType As Data.SummaryItemType, fieldName As String, displayFormat As String)
            Me.SummaryType = summaryType
            Me.FieldName = fieldName
            Me.DisplayFormat = displayFormat
        End Sub

        Public Property SummaryType As Data.SummaryItemType
        Public Property FieldName As String
        Public Property DisplayFormat As String
    End Class

    Public Class GridColumnSummaryItem
        Inherits GridSummaryItem

        Public Sub New()
        End Sub

        Public Sub New(summaryType As Data.SummaryItemType, fieldName As String, displayFormat As String)
            MyBase.New(summaryType, fieldName, displayFormat)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Class GridColumn
        Inherits Component

        Private m_Caption As String = ""
        Private m_VisibleIndex As Integer = -1
        Private m_UnboundType As Data.UnboundColumnType
        Private m_ColumnEdit As RepositoryItem
        Private m_Width As Integer

        Friend View As ColumnView

        Public Property Name As String
        Public Property FieldName As String = ""
        ''' <summary>
        ''' MinWidth is stored but never passed to the DataGridView column, so the user can narrow
        ''' the column below it; the DevExpress grid does not allow that.
        ''' </summary>
        Public Property MinWidth As Integer
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property GroupFormat As New FormatInfo
        ''' <summary>
        ''' Summary items are only stored: this stub computes no totals and has no footer to show
        ''' them, while the DevExpress grid shows them in its footer.
        ''' </summary>
        Public ReadOnly Property Summary As New ItemCollection(Of GridSummaryItem)
        Public ReadOnly Property AppearanceCell As New AppearanceObject
        Public ReadOnly Property AppearanceHeader As New AppearanceObject

        Public Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(value As String)
                m_Caption = value
                Changed()
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return m_VisibleIndex
            End Get
            Set(value As Integer)
                m_VisibleIndex = value
                Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_VisibleIndex >= 0
            End Get
            Set(value As Boolean)
                If value = Visible Then Return
                VisibleIndex = If(value, Integer.MaxValue, -1)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_Width
            End Get
            Set(value As Integer)
                m_Width = value
                Changed()
            End Set
        End Property

        Public Property UnboundType As Data.UnboundColumnType
            Get
                Return m_UnboundType
            End Get
            Set(value As Data.UnboundColumnType)
                m_UnboundType = value
                Changed()
            End Set
        End Property

        Public Property ColumnEdit As RepositoryItem
            Get
                Return m_ColumnEdit
            End Get
            Set(value As RepositoryItem)
                m_ColumnEdit = value
                Changed()
            End Set
        End Property

        Friend ReadOnly Property HeaderText As String
            Get
                Return If(String.IsNullOrEmpty(m_Caption), FieldName, m_Caption)
            End Get
        End Property

        Private Sub Changed()
            View?.LayoutGrid()
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits ItemCollection(Of GridColumn)

        Private ReadOnly m_View As ColumnView

        Friend Sub New(view As ColumnView)
            m_View = view
        End Sub

        Public Function ColumnByFieldName(fieldName As String) As GridColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function AddVisible(fieldName As String, caption As String) As GridColumn
            Dim column As New GridColumn With {.FieldName = fieldName, .Caption = caption, .Visible = True}
            Add(column)
            Return column
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            item.View = m_View
            MyBase.InsertItem(index, item)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Base
    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private m_GridControl As GridControl
        Protected Initializing As Integer

        Public Property Name As String

        Public Property GridControl As GridControl
            Get
                Return m_GridControl
            End Get
            Set(value As GridControl)
                m_GridControl = value
                If value IsNot Nothing AndAlso Not value.ViewCollection.Contains(Me) Then value.ViewCollection.Add(Me)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Initializing += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Initializing = Math.Max(0, Initializing - 1)
            If Initializing = 0 Then GridControl?.RefreshDataSource()
        End Sub
    End Class

    Public Class CustomColumnDataEventArgs
        Inherits EventArgs

        Public Sub New(column As GridColumn, listSourceRowIndex As Integer, row As Object, isGetData As Boolean)
            Me.Column = column
            Me.ListSourceRowIndex = listSourceRowIndex
            Me.Row = row
            Me.IsGetData = isGetData
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property ListSourceRowIndex As Integer
        Public ReadOnly Property Row As Object
        Public ReadOnly Property IsGetData As Boolean
        Public ReadOnly Property IsSetData As Boolean
            Get
                Return Not IsGetData
            End Get
        End Property
        Public Property Value As Object
    End Class

    Public Delegate Sub CustomColumnDataEventHandler(sender As Object, e As CustomColumnDataEventArgs)

    Public Class ColumnViewOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property AllowAddRows As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowDeleteRows As DefaultBoolean = DefaultBoolean.Default
    End Class

    Public Class ColumnViewOptionsView
        ''' <summary>
        ''' None of these options reach the DataGridView in this stub, so there is no auto-filter
        ''' row, footer, group panel or view caption; DevExpress shows each one when its option is
        ''' set, and it shows the group panel by default.
        ''' </summary>
        Public Property ShowAutoFilterRow As Boolean
        Public Property ShowFooter As Boolean
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowViewCaption As Boolean
        Public Property ColumnAutoWidth As Boolean = True
    End Class

    Public Class ColumnViewOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property MultiSelect As Boolean
    End Class

    Public Class ColumnViewOptionsPrint
        Public Property ExpandAllDetails As Boolean
        Public Property PrintDetails As Boolean
    End Class

    ''' <summary>A view of rows and columns: lays out the GridControl's DataGridView and reads its rows.</summary>
    Public Class ColumnView
        Inherits BaseView

        Private m_Layouting As Boolean

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            AddHandler Columns.Changed, Sub() LayoutGrid()
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property OptionsBehavior As New ColumnViewOptionsBehavior
        Public ReadOnly Property OptionsView As New ColumnViewOptionsView
        Public ReadOnly Property OptionsSelection As New ColumnViewOptionsSelection
        Public ReadOnly Property OptionsPrint As New ColumnViewOptionsPrint

        Public Event CustomUnboundColumnData As CustomColumnDataEventHandler

        Private ReadOnly Property Grid As DataGridView
            Get
                Return GridControl?.Grid
            End Get
        End Property

        Private ReadOnly Property Bound As Boolean
            Get
                Return GridControl IsNot Nothing AndAlso GridControl.MainView Is Me
            End Get
        End Property

        Friend Function VisibleColumns() As List(Of GridColumn)
            Return Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
        End Function

        ''' <summary>Builds the grid's columns from Columns (all fields when it has none) and binds the data source.</summary>
        Friend Sub LayoutGrid()
            If m_Layouting OrElse Initializing > 0 OrElse Not Bound Then Return
            m_Layouting = True
            Try
                Dim g = Grid
                Dim props = GridControl.ItemProperties()
                If Columns.Count = 0 AndAlso GridControl.DataSource IsNot Nothing Then
                    For Each p As PropertyDescriptor In props
                        Columns.Add(New GridColumn With {.FieldName = p.Name, .Caption = p.Name, .VisibleIndex = Columns.Count})
                    Next
                End If
                g.DataSource = Nothing
                g.Columns.Clear()
                For Each c In VisibleColumns()
                    Dim dc As DataGridViewColumn
                    ' Only a picture editor changes how a column is drawn here, and any other
                    ' ColumnEdit, such as a check or progress bar item, shows as text; the
                    ' DevExpress grid draws the cell with the assigned editor.
                    If TypeOf c.ColumnEdit Is RepositoryItemPictureEdit Then
                        dc = New DataGridViewImageColumn With {.ImageLayout = DataGridViewImageCellLayout.Zoom}
                    Else
                        dc = New DataGridViewTextBoxColumn
                    End If
                    dc.Name = c.FieldName
                    dc.HeaderText = c.HeaderText
                    dc.Tag = c
                    If c.Width > 0 Then dc.Width = c.Width
                    If c.UnboundType = Data.UnboundColumnType.Bound AndAlso props.Find(c.FieldName, True) IsNot Nothing Then
                        dc.DataPropertyName = c.FieldName
                    Else
                        dc.ReadOnly = True
                    End If
                    g.Columns.Add(dc)
                Next
                g.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
                g.ReadOnly = Not OptionsBehavior.Editable OrElse OptionsBehavior.ReadOnly
                g.MultiSelect = OptionsSelection.MultiSelect
                g.DataSource = GridControl.DataSource
            Finally
                m_Layouting = False
            End Try
        End Sub

        ''' <summary>Gives an unbound column its value, and a formatted column its display text.</summary>
        Friend Sub FormatCell(e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim dc = Grid.Columns(e.ColumnIndex)
            Dim column = TryCast(dc.Tag, GridColumn)
            If column Is Nothing Then Return
            If dc.DataPropertyName = "" Then
                e.Value = GetRowCellValue(e.RowIndex, column)
                If TypeOf dc Is DataGridViewImageColumn Then Return
            End If
            If column.DisplayFormat.FormatType <> FormatType.None OrElse dc.DataPropertyName = "" Then
                e.Value = column.DisplayFormat.GetDisplayText(e.Value)
                e.FormattingApplied = True
            End If
        End Sub

        Public ReadOnly Property RowCount As Integer
            Get
                Dim list = GridControl?.List()
                Return If(list Is Nothing, 0, list.Count)
            End Get
        End Property

        Public Property FocusedRowHandle As Integer
            Get
                If Grid?.CurrentRow IsNot Nothing Then Return Grid.CurrentRow.Index
                Return If(RowCount > 0, 0, GridControl.InvalidRowHandle)
            End Get
            Set(value As Integer)
                Dim g = Grid
                If g Is Nothing OrElse value < 0 OrElse value >= g.Rows.Count OrElse g.Columns.Count = 0 Then Return
                g.CurrentCell = g.Rows(value).Cells(0)
            End Set
        End Property

        Public ReadOnly Property SelectedRowsCount As Integer
            Get
                Return If(Grid Is Nothing, 0, Grid.SelectedRows.Count)
            End Get
        End Property

        Public Function GetSelectedRows() As Integer()
            If Grid Is Nothing Then Return New Integer() {}
            Return Grid.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index).OrderBy(Function(i) i).ToArray()
        End Function

        ''' <summary>The list item that a row handle stands for, or Nothing outside the rows.</summary>
        Public Function GetRow(rowHandle As Integer) As Object
            Dim list = GridControl?.List()
            If list Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= list.Count Then Return Nothing
            Return list(rowHandle)
        End Function

        Public Function GetDataRow(rowHandle As Integer) As DataRow
            Return TryCast(GetRow(rowHandle), DataRowView)?.Row
        End Function

        Public Function GetListSourceRowCellValue(listSourceRowIndex As Integer, fieldName As String) As Object
            Dim item = GetRow(listSourceRowIndex)
            Dim prop = GridControl?.ItemProperties().Find(fieldName, True)
            If item Is Nothing OrElse prop Is Nothing Then Return Nothing
            Return prop.GetValue(item)
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, column As GridColumn) As Object
            If column Is Nothing Then Return Nothing
            Dim prop = GridControl?.ItemProperties().Find(column.FieldName, True)
            If column.UnboundType = Data.UnboundColumnType.Bound AndAlso prop IsNot Nothing Then
                Return GetListSourceRowCellValue(rowHandle, column.FieldName)
            End If
            Dim e As New CustomColumnDataEventArgs(column, rowHandle, GetRow(rowHandle), True)
            RaiseEvent CustomUnboundColumnData(Me, e)
            Return e.Value
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, fieldName As String) As Object
            Return GetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName))
        End Function

        ''' <summary>
        ''' A column with no matching field is left unchanged here. For an unbound column,
        ''' DevExpress raises CustomUnboundColumnData with IsSetData true, but this stub never does,
        ''' so handlers only ever see IsGetData.
        ''' </summary>
        Public Sub SetRowCellValue(rowHandle As Integer, column As GridColumn, value As Object)
            Dim item = GetRow(rowHandle)
            Dim prop = If(column Is Nothing, Nothing, GridControl.ItemProperties().Find(column.FieldName, True))
            If item Is Nothing OrElse prop Is Nothing Then Return
            prop.SetValue(item, If(value, DBNull.Value))
        End Sub

        ''' <summary>The first row from startRowHandle on whose column shows the text, else InvalidRowHandle.</summary>
        Public Function LocateByDisplayText(startRowHandle As Integer, column As GridColumn, text As String) As Integer
            For i = Math.Max(0, startRowHandle) To RowCount - 1
                If column.DisplayFormat.GetDisplayText(GetRowCellValue(i, column)) = text Then Return i
            Next
            Return GridControl.InvalidRowHandle
        End Function

        Public Sub RefreshData()
            Grid?.Refresh()
        End Sub

        Friend Sub ExportTo(sheet As Spreadsheet.Worksheet)
            If Columns.Count = 0 Then LayoutGrid()
            Dim cols = VisibleColumns()
            For c = 0 To cols.Count - 1
                sheet.SetValue(0, c, cols(c).HeaderText)
            Next
            For r = 0 To RowCount - 1
                For c = 0 To cols.Count - 1
                    Dim value = GetRowCellValue(r, cols(c))
                    If TypeOf value Is Image Then value = Nothing
                    sheet.SetValue(r + 1, c, value)
                Next
            Next
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Class GridView
        Inherits ColumnView

        Public Property DetailHeight As Integer
        Public Property ViewCaption As String
    End Class
End Namespace
