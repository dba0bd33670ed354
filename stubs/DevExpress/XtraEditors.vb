' Stand-in for DevExpress.XtraEditors: each editor is its WinForms counterpart (a TextEdit is a
' TextBox, a ComboBoxEdit and a LookUpEdit are ComboBoxes, a CheckEdit is a CheckBox, a
' RadioGroup is a panel of RadioButtons …) with the Properties, EditValue and events the callers use.

Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    Public Class XtraForm
        Inherits Form

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub

        Public ReadOnly Property IconOptions As FormIconOptions
    End Class

    Public Class FormIconOptions
        Private ReadOnly m_Form As Form

        Friend Sub New(form As Form)
            m_Form = form
        End Sub

        Public Property Icon As Icon
            Get
                Return m_Form.Icon
            End Get
            Set(value As Icon)
                If value IsNot Nothing Then m_Form.Icon = value
            End Set
        End Property
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox

        Public ReadOnly Property Properties As New RepositoryItemTextEdit
        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip

        Public Event EditValueChanged As EventHandler

        ''' <summary>
        ''' EditValue here is always the text as a string, and assigning Nothing leaves an empty
        ''' string; in DevExpress a TextEdit's EditValue keeps the object that was assigned, null
        ''' included.
        ''' </summary>
        Public Property EditValue As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = Convert.ToString(value)
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    Public Class ButtonEdit
        Inherits TextEdit

        ''' <summary>
        ''' The Buttons listed here are never drawn, and this stub has no button click event; a
        ''' DevExpress ButtonEdit shows them beside its text box.
        ''' </summary>
        Public Shadows ReadOnly Property Properties As New RepositoryItemButtonEdit
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox

        Public Sub New()
            Properties = New RepositoryItemComboBox(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox
        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip

        Public Event EditValueChanged As EventHandler

        Public Property EditValue As Object
            Get
                Return If(SelectedItem, Text)
            End Get
            Set(value As Object)
                SelectedItem = value
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    ''' <summary>A drop-down list of Properties.DataSource: shows DisplayMember, EditValue is ValueMember.</summary>
    Public Class LookUpEdit
        Inherits ComboBox

        Private m_Quiet As Boolean

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties = New RepositoryItemLookUpEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemLookUpEdit
        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip

        Public Event EditValueChanged As EventHandler

        ''' <summary>Binds anew without selecting a row: the edit stays empty until ItemIndex or EditValue is set.</summary>
        Friend Sub Rebind()
            ' Each change to DataSource, DisplayMember or ValueMember ends here with no row
            ' selected, so EditValue reads Nothing afterwards; a DevExpress LookUpEdit keeps its
            ' EditValue across such changes and shows the matching row.
            m_Quiet = True
            Try
                Dim source = Properties.DataSource
                Dim fields = Lists.FieldsOf(source)
                DataSource = Nothing
                DisplayMember = If(fields.Find(Properties.DisplayMember, True) Is Nothing, "", Properties.DisplayMember)
                ValueMember = If(fields.Find(Properties.ValueMember, True) Is Nothing, "", Properties.ValueMember)
                DataSource = source
                SelectedIndex = -1
            Finally
                m_Quiet = False
            End Try
        End Sub

        Public Property ItemIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public Property EditValue As Object
            Get
                If SelectedIndex < 0 Then Return Nothing
                Return If(ValueMember = "", SelectedItem, SelectedValue)
            End Get
            Set(value As Object)
                If ValueMember = "" Then SelectedItem = value Else SelectedValue = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If Not m_Quiet Then RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemCheckEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = CBool(If(value, False))
            End Set
        End Property

        ''' <summary>Click is raised before the edit toggles, so a Click handler reads the state it had.</summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            AutoCheck = False
            MyBase.OnClick(e)
            AutoCheck = True
            Checked = Not Checked
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
        End Sub

        ''' <summary>
        ''' These Appearance settings are never applied to the label in this stub, whereas
        ''' DevExpress uses them for the label's font and colors.
        ''' </summary>
        Public ReadOnly Property Appearance As New AppearanceObject
    End Class

    Public Class CheckedListBoxControl
        Inherits CheckedListBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub New()
            CheckOnClick = True
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property ToolTip As String
        Public ReadOnly Property Appearance As New AppearanceObject

        Public ReadOnly Property ItemCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Overloads Function GetItemText(index As Integer) As String
            Return GetItemText(Items(index))
        End Function

        ''' <summary>The ValueMember field of the item (the item itself with no ValueMember).</summary>
        Public Function GetItemValue(index As Integer) As Object
            Return FilterItemOnProperty(Items(index), ValueMember)
        End Function

        Public Sub CheckAll()
            For i = 0 To Items.Count - 1
                SetItemChecked(i, True)
            Next
        End Sub
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property AppearanceCaption As New AppearanceObject
        Public Property CaptionLocation As Locations
        Public Shadows Property BorderStyle As BorderStyles
    End Class

    ''' <summary>A row of RadioButtons, one for each item of Properties.Items.</summary>
    Public Class RadioGroup
        Inherits Panel

        Private m_SelectedIndex As Integer = -1

        Public Sub New()
            AddHandler Properties.Items.Changed, Sub() BuildButtons()
        End Sub

        Public ReadOnly Property Properties As New RepositoryItemRadioGroup
        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip

        Public Event SelectedIndexChanged As EventHandler
        Public Event EditValueChanged As EventHandler

        Public Property SelectedIndex As Integer
            Get
                Return m_SelectedIndex
            End Get
            Set(value As Integer)
                If value = m_SelectedIndex Then Return
                m_SelectedIndex = value
                For i = 0 To Controls.Count - 1
                    DirectCast(Controls(i), RadioButton).Checked = (i = value)
                Next
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return If(m_SelectedIndex < 0, Nothing, Properties.Items(m_SelectedIndex).Value)
            End Get
            Set(value As Object)
                SelectedIndex = Properties.Items.ToList().FindIndex(Function(i) Equals(i.Value, value))
            End Set
        End Property

        Private Sub BuildButtons()
            Controls.Clear()
            For i = 0 To Properties.Items.Count - 1
                Dim index = i
                Dim button As New RadioButton With {.Text = Properties.Items(i).Description, .Checked = (i = m_SelectedIndex)}
                AddHandler button.CheckedChanged, Sub(s, e) If DirectCast(s, RadioButton).Checked Then SelectedIndex = index
                Controls.Add(button)
            Next
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If Controls.Count = 0 Then Return
            Dim width = ClientSize.Width \ Controls.Count
            For i = 0 To Controls.Count - 1
                Controls(i).SetBounds(i * width, 0, width, ClientSize.Height)
            Next
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Enum ButtonPredefines
        Glyph
        Close
        Right
        Left
        Up
        Down
        Ellipsis
        Combo
        DropDown
        Plus
        Minus
        Delete
        OK
        Search
        Clear
    End Enum

    Public Enum PictureSizeMode
        Clip
        Stretch
        Zoom
        Squeeze
    End Enum

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
    End Enum

    Public Class EditorButton
        Public Sub New()
        End Sub

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
    End Class

    Public Class RadioGroupItem
        Public Sub New()
        End Sub

        Public Sub New(value As Object, description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public Property Value As Object
        Public Property Description As String
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Repository
    ''' <summary>An editor's settings (its Properties), or a grid column's editor.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        ''' <summary>
        ''' NullText is only stored and never shown here, while a DevExpress editor displays it
        ''' whenever its EditValue is null.
        ''' </summary>
        Public Property NullText As String
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public ReadOnly Property Buttons As New ItemCollection(Of EditorButton)
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private ReadOnly m_Owner As ComboBox

        Public Sub New()
            Me.New(New ComboBox)
        End Sub

        Friend Sub New(owner As ComboBox)
            m_Owner = owner
        End Sub

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return m_Owner.Items
            End Get
        End Property
    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemButtonEdit

        Private ReadOnly m_Owner As LookUpEdit
        Private m_DataSource As Object
        Private m_DisplayMember As String = ""
        Private m_ValueMember As String = ""

        Friend Sub New(owner As LookUpEdit)
            m_Owner = owner
        End Sub

        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(value As Object)
                m_DataSource = value
                m_Owner.Rebind()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return m_DisplayMember
            End Get
            Set(value As String)
                m_DisplayMember = If(value, "")
                m_Owner.Rebind()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return m_ValueMember
            End Get
            Set(value As String)
                m_ValueMember = If(value, "")
                m_Owner.Rebind()
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private ReadOnly m_Owner As CheckBox

        Friend Sub New(owner As CheckBox)
            m_Owner = owner
        End Sub

        Public Property Caption As String
            Get
                Return m_Owner.Text
            End Get
            Set(value As String)
                m_Owner.Text = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Public ReadOnly Property Items As New ItemCollection(Of RadioGroupItem)
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public Property ShowTitle As Boolean
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Public Property SizeMode As PictureSizeMode
    End Class
End Namespace
