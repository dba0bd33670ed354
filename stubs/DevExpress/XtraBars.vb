' Stand-in for DevExpress.XtraBars and DevExpress.XtraBars.Ribbon: a RibbonControl shows the item
' links of its pages' groups as buttons of a ToolStrip; clicking one raises its BarItem's ItemClick.
' A RibbonForm is a Form that holds a ribbon.

Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon

Namespace DevExpress.XtraBars
    Public Enum BarItemLinkAlignment
        [Default]
        Left
        Right
    End Enum

    Public Enum BarItemVisibility
        Always
        Never
        OnlyInCustomizing
        OnlyInRuntime
    End Enum

    Public Class BarItemImageOptions
        Public Property Image As Image
        Public Property LargeImage As Image
        Public Property ImageIndex As Integer = -1
        Public Property LargeImageIndex As Integer = -1
        Public Property SvgImage As Svg.SvgImage
        Public Property AllowGlyphSkinning As DefaultBoolean
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarItem
        Inherits Component

        Private m_Caption As String = ""
        Private m_Enabled As Boolean = True
        Private m_Visibility As BarItemVisibility
        Friend ReadOnly Links As New List(Of ToolStripItem)

        Public Property Name As String
        Public Property Id As Integer
        ''' <summary>
        ''' Setting the tooltip alone does not refresh the buttons. Its text reaches them only at
        ''' the next UpdateLinks, and then as plain joined lines rather than a formatted super tip
        ''' as in DevExpress.
        ''' </summary>
        Public Property SuperTip As SuperToolTip
        Public Property Alignment As BarItemLinkAlignment
        Public ReadOnly Property ImageOptions As New BarItemImageOptions

        Public Event ItemClick As ItemClickEventHandler

        Public Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(value As String)
                m_Caption = value
                UpdateLinks()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
                UpdateLinks()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return m_Visibility
            End Get
            Set(value As BarItemVisibility)
                m_Visibility = value
                UpdateLinks()
            End Set
        End Property

        Public Sub PerformClick()
            If m_Enabled Then RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        Friend Sub UpdateLinks()
            For Each link In Links
                link.Text = m_Caption
                link.Enabled = m_Enabled
                link.Visible = m_Visibility <> BarItemVisibility.Never AndAlso m_Visibility <> BarItemVisibility.OnlyInCustomizing
                link.ToolTipText = If(SuperTip?.ToString(), m_Caption)
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem
    End Class

    Public Class BarEditItem
        Inherits BarItem

        Public Property EditWidth As Integer
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon
    Public Class RibbonForm
        Inherits XtraEditors.XtraForm

        Public Property Ribbon As RibbonControl
    End Class

    Public Class RibbonPageGroup
        Inherits Component

        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property ItemLinks As New ItemCollection(Of BarItem)
    End Class

    Public Class RibbonPage
        Inherits Component

        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Groups As New ItemCollection(Of RibbonPageGroup)
    End Class

    Public Class RibbonQuickAccessToolbar
        Public Property ShowCustomizeItem As Boolean = True
    End Class

    Public Class RibbonControl
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_Strip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden,
                                                        .ImageScalingSize = New Size(32, 32)}

        Public Sub New()
            Dock = DockStyle.Top
            Controls.Add(m_Strip)
        End Sub

        Public ReadOnly Property Items As New ItemCollection(Of BarItem)
        Public ReadOnly Property Pages As New ItemCollection(Of RibbonPage)
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem
        Public ReadOnly Property SearchEditItem As New BarEditItem
        Public ReadOnly Property ApplicationButtonImageOptions As New BarItemImageOptions
        Public ReadOnly Property Toolbar As New RibbonQuickAccessToolbar
        Public Property LargeImages As Object
        Public Property Images As Object
        Public Property MaxItemId As Integer

        ''' <summary>Shows each group's item links as buttons, groups parted by separators.</summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            m_Strip.Items.Clear()
            For Each page In Pages
                For Each group In page.Groups
                    If m_Strip.Items.Count > 0 Then m_Strip.Items.Add(New ToolStripSeparator)
                    For Each item In group.ItemLinks
                        item.Links.RemoveAll(Function(l) l.Owner Is Nothing)
                        Dim button As New ToolStripButton With {.TextImageRelation = TextImageRelation.ImageAboveText,
                                                                .Image = ImageOf(item)}
                        Dim clicked = item
                        AddHandler button.Click, Sub() clicked.PerformClick()
                        item.Links.Add(button)
                        item.UpdateLinks()
                        m_Strip.Items.Add(button)
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' Only large images count here: ImageIndex and the Images collection are never read, so an
        ''' item given only a small image by index shows no picture.
        ''' </summary>
        Private Function ImageOf(item As BarItem) As Image
            Dim o = item.ImageOptions
            If o.LargeImage IsNot Nothing Then Return o.LargeImage
            If o.Image IsNot Nothing Then Return o.Image
            Dim images = TryCast(LargeImages, ImageCollection)?.Images
            If images Is Nothing OrElse o.LargeImageIndex < 0 OrElse o.LargeImageIndex >= images.Count Then Return Nothing
            Return images(o.LargeImageIndex)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
