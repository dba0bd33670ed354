' Holds the NC510011 form's working state, which is four DataTables created empty and a
' continuation flag set to False, plus two string properties over _cve_concepto and _operacion,
' construction and disposal.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form

    Private dtCONCEPTOS As New DataTable
    Private dtRENGLONESDEM As New DataTable
    Private dtREFERENCIASAT As New DataTable
    Private dtrefneg As New DataTable
    Private lcontinua As Boolean = False

    Public Property cve_concepto() As String
        Get
            Return _cve_concepto
        End Get
        Set(ByVal value As String)
            _cve_concepto = value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run here so the form's controls exist before any other code uses
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' components can be Nothing, so it is checked before calling Dispose.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Dispose runs whether disposing is True or False.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
