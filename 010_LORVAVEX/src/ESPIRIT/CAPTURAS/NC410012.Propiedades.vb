' Part of a Windows form class that builds its controls in the constructor, releases its component
' container on disposal, and exposes four string properties for setting and reading values on the
' form. Each property only stores and returns its backing field with no checks, so empty or
' Nothing values pass through unchanged.
Imports System.Windows.Forms
Imports System.Math
Imports Minetra.Aplicacion
Imports LORVAVEX.Datos
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.Reportes
Imports System.Drawing.Printing
Imports System
Imports LORVAVEX.BaseDeDatos

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts False for each new form instance.
    ''' </summary>
    Dim lContinua As Boolean = False

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeComponent must run here so that the controls exist before any other code touches
    ''' them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' This guard skips disposal when no components were created.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Base disposal runs whether disposing is True or False.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

#End Region

    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Public Property CveSucursal() As String
        Get
            Return _CveSucursal
        End Get
        Set(ByVal Value As String)
            _CveSucursal = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As String)
            _Operacion = Value
        End Set
    End Property

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
End Class
End Namespace
