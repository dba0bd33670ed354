' Stand-in for DevExpress.Utils, DevExpress.Data and DevExpress.Export: the enums, formats,
' appearances, tooltips and image collection that the parts' forms set.

Imports System.ComponentModel

Namespace DevExpress.Utils
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum Locations
        [Default]
        Top
        Bottom
        Left
        Right
    End Enum

    ''' <summary>How a column shows its values: a composite format such as "{0:c2}".</summary>
    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType

        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If FormatType = FormatType.None OrElse FormatString = "" Then Return Convert.ToString(value)
            Dim fmt = If(FormatString.Contains("{"), FormatString, "{0:" & FormatString & "}")
            Return String.Format(fmt, value)
        End Function
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    Public Class AppearanceObject
        Public Property Font As Font
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class

    Public Class BaseToolTipItem
        Public Property Text As String
    End Class

    Public Class ToolTipTitleItem
        Inherits BaseToolTipItem
    End Class

    Public Class ToolTipItem
        Inherits BaseToolTipItem
        Public Property LeftIndent As Integer
    End Class

    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of BaseToolTipItem)

        Public Overrides Function ToString() As String
            Return String.Join(Environment.NewLine, Items.Select(Function(i) i.Text))
        End Function
    End Class

    ''' <summary>The serialized images of an ImageCollection, as the designer's resources hold them.</summary>
    <Serializable>
    Public Class ImageCollectionStreamer
    End Class

    ''' <summary>
    ''' The images of an ImageCollection. The designer names each image its stream brought in
    ''' (SetKeyName); the stand-in's stream holds no pictures, so naming one past the end adds a
    ''' blank image for it.
    ''' </summary>
    Public Class ImageCollectionImages
        Private ReadOnly m_Images As ImageList.ImageCollection

        Friend Sub New(images As ImageList.ImageCollection)
            m_Images = images
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Images.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Image
            Get
                Return m_Images(index)
            End Get
        End Property

        Public Sub SetKeyName(index As Integer, name As String)
            While m_Images.Count <= index
                m_Images.Add(New Bitmap(1, 1))
            End While
            m_Images.SetKeyName(index, name)
        End Sub
    End Class

    ''' <summary>A list of images that ribbons and buttons pick by index; an ImageList underneath.</summary>
    Public Class ImageCollection
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_List As New ImageList With {.ColorDepth = ColorDepth.Depth32Bit}

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ImageSize As Size
            Get
                Return m_List.ImageSize
            End Get
            Set(value As Size)
                m_List.ImageSize = value
            End Set
        End Property

        ''' <summary>
        ''' The stream is only stored. Setting it adds no images, whereas a DevExpress
        ''' ImageCollection loads its pictures from it; here SetKeyName makes blank entries instead.
        ''' </summary>
        Public Property ImageStream As ImageCollectionStreamer

        Public ReadOnly Property Images As New ImageCollectionImages(m_List.Images)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Svg
    <Serializable>
    Public Class SvgImage
    End Class
End Namespace

Namespace DevExpress.Data
    Public Enum SummaryItemType
        Sum
        Min
        Max
        Count
        Average
        Custom
        None
    End Enum

    Public Enum UnboundColumnType
        Bound
        [Integer]
        [Decimal]
        DateTime
        [String]
        [Boolean]
        [Object]
    End Enum
End Namespace

Namespace DevExpress.Export
    Public Enum ExportType
        [Default]
        DataAware
        WYSIWYG
    End Enum
End Namespace

Namespace DevExpress.Utils
    ''' <summary>The designers' collections (Items, Columns, Pages …): a list with AddRange that tells its owner of each change.</summary>
    Public Class ItemCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Public Event Changed As EventHandler

        Public Sub AddRange(items As IEnumerable(Of T))
            For Each one As T In items
                Add(one)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils
    ''' <summary>The rows and fields of a data source (a DataTable, a DataView or a list).</summary>
    Friend Module Lists
        Public Function ListOf(source As Object) As IList
            If TypeOf source Is IListSource Then Return DirectCast(source, IListSource).GetList()
            Return TryCast(source, IList)
        End Function

        Public Function FieldsOf(source As Object) As PropertyDescriptorCollection
            Dim list = ListOf(source)
            If TypeOf list Is ITypedList Then Return DirectCast(list, ITypedList).GetItemProperties(Nothing)
            If list IsNot Nothing AndAlso list.Count > 0 AndAlso list(0) IsNot Nothing Then Return TypeDescriptor.GetProperties(list(0))
            Return PropertyDescriptorCollection.Empty
        End Function
    End Module
End Namespace
