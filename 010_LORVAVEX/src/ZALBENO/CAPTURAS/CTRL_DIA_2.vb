' A user control that shows one day as a cell, with the day number in lblDia and an incidence key
' in lblInsidencia. A click on the control or any child gives it focus, which turns it tan, and
' losing focus restores the colour saved in old_color. A double-click on the control or any child
' raises MouseDobleClick.
Namespace ZALBENO.CAPTURAS
Public Class CTRL_DIA_2
    Public Event MouseDobleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim _fecha As Date
    Dim _ID_INCIDENCIA As Integer
    Dim _CLAVE_INSIDENCIA As String

    Public Sub New()
        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        ' Agregar cualquier inicialización después de la llamada a InitializeComponent().
        _fecha = Date.Now
        _CLAVE_INSIDENCIA = ""
    End Sub


    Private _Bloqueado As Boolean

    Public Property Bloqueado() As Boolean
        Get
            Return _Bloqueado
        End Get
        Set(ByVal value As Boolean)
            _Bloqueado = value
        End Set
    End Property

    Public Property IdInsidencia() As Integer
        Get
            Return _ID_INCIDENCIA
        End Get
        Set(ByVal value As Integer)
            _ID_INCIDENCIA = value
        End Set
    End Property
    Public Property Fecha() As Date
        Get
            Return _fecha
        End Get
        Set(ByVal value As Date)
            _fecha = value
            ' A Date equal to Nothing is the default 01/01/0001 value and leaves the label empty.
            ' Any other date shows only its day, so the 15th of any month shows "15".
            Me.lblDia.Text = IIf(_fecha = Nothing, "", _fecha.Day.ToString)
        End Set
    End Property

    Public Property Insidencia() As String
        Get
            Return _CLAVE_INSIDENCIA
        End Get
        Set(ByVal value As String)
            _CLAVE_INSIDENCIA = value
            Me.lblInsidencia.Text = _CLAVE_INSIDENCIA
        End Set
    End Property

    Private Sub CTRL_DIA_2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Load clears the key and its label, so an Insidencia assigned before the control is first
        ' shown is lost. IdInsidencia and Fecha are not reset here.
        _CLAVE_INSIDENCIA = ""
        Me.lblInsidencia.Text = ""
        Me.BackColor = Color.White
    End Sub

    Private Sub CTRL_DIA_2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub CTRL_DIA_2_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub
    ''' <summary>
    ''' Holds the background colour saved when focus arrives, so LostFocus can put it back.
    ''' </summary>
    Dim old_color As Drawing.Color
    Private Sub CTRL_DIA_2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, pnlDia.GotFocus, lblInsidencia.GotFocus, lblDia.GotFocus
        old_color = Me.BackColor
        Me.BackColor = Color.Tan
    End Sub
    ''' <summary>
    ''' Only the control's own LostFocus is handled, not the children's.
    ''' </summary>
    Private Sub CTRL_DIA_2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        Me.BackColor = old_color
    End Sub
    Private Sub CTRL_DIA_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, pnlDia.Click, lblInsidencia.Click, lblDia.Click
        ' Focusing the control fires GotFocus, which applies the tan highlight.
        Me.Focus()
    End Sub
    Private Sub CTRL_DIA_2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick, pnlDia.DoubleClick, lblDia.DoubleClick, lblInsidencia.DoubleClick
        ' The sender is always the control itself, whichever child was double-clicked.
        RaiseEvent MouseDobleClick(Me, New System.EventArgs)
    End Sub

    Private Sub lblInsidencia_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblInsidencia.TextChanged

    End Sub
End Class
End Namespace
