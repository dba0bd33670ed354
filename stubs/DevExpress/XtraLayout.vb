' Stand-in for DevExpress.XtraLayout: a LayoutControl is a panel whose controls keep the places
' the designer gave them; each LayoutControlItem of its Root shows its Text as a label at the
' left of its control.

Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraLayout
    Public Class LayoutOptionsView
        Public Property UseDefaultDragAndDropRendering As Boolean = True
    End Class

    Public Class OptionsCustomizationForm
        Public Property DesignTimeCustomizationFormPositionAndSize As Rectangle?
    End Class

    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Private m_Labelled As Boolean

        Public Property Root As LayoutControlGroup
        Public ReadOnly Property OptionsView As New LayoutOptionsView
        Public ReadOnly Property OptionsCustomizationForm As New OptionsCustomizationForm

        ''' <summary>
        ''' Unlike DevExpress, which places each control by its layout item, this stub ignores each
        ''' item's Location and Size, leaves the controls where the designer put them, and adds each
        ''' caption only once, as a Label ending 3 pixels left of its control, with a width from
        ''' TextSize or else measured in this panel's Font.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            If m_Labelled OrElse Root Is Nothing Then Return
            m_Labelled = True
            For Each item In Root.AllItems().OfType(Of LayoutControlItem)()
                Dim c = item.Control
                If c Is Nothing OrElse Not item.TextVisible OrElse String.IsNullOrEmpty(item.Text) Then Continue For
                Dim width = If(item.TextSize.Width > 0, item.TextSize.Width, TextRenderer.MeasureText(item.Text, Font).Width)
                Controls.Add(New Label With {.Text = item.Text, .AutoSize = False, .Width = width,
                                             .Height = c.Height, .TextAlign = ContentAlignment.MiddleLeft,
                                             .Location = New Point(c.Left - width - 3, c.Top)})
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public MustInherit Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Text As String
        Public Property TextVisible As Boolean = True
        Public Property TextSize As Size
        Public Property Location As Point
        Public Property Size As Size
        Public Property AllowHotTrack As Boolean = True
        Public ReadOnly Property AppearanceItemCaption As New AppearanceObject

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New ItemCollection(Of BaseLayoutItem)
        Public Property EnableIndentsWithoutBorders As DefaultBoolean
        Public Property GroupBordersVisible As Boolean = True

        ''' <summary>The items of this group and of the groups within it.</summary>
        Friend Function AllItems() As IEnumerable(Of BaseLayoutItem)
            Return Items.SelectMany(Function(i) If(TypeOf i Is LayoutControlGroup,
                                                   DirectCast(i, LayoutControlGroup).AllItems(),
                                                   {i}))
        End Function
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Public Property Control As Control
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
    End Class
End Namespace
