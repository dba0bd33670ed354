' Windows form whose constructor builds its controls and whose Dispose releases its component
' container. It also holds eight DataTables and four string properties that store their values
' unchanged.
Imports LORVAVEX.ESPIRIT.SEGURIDAD

Imports System.Data.SqlClient
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports Procnasa.v5
Imports LORVAVEX.ESPIRIT.EspiritCore
Imports LORVAVEX.ESPIRIT.CAPTURAS
Imports DevExpress.XtraEditors.Repository

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each table is created empty along with the form instance, so every form gets its own
    ''' separate tables.
    ''' </summary>
    Dim dtEMPRESAS As New DataTable
    Dim dtEMPRESAS2 As New DataTable
    Dim dtPERFILES As New DataTable
    Dim dtBANCOS As New DataTable
    Dim dtBANCOSFA As New DataTable
    Dim dtGRUPOS As New DataTable
    Dim dtREGIMENSAT As New DataTable
    Dim dtORIGENRECURSOS As New DataTable

    ''' <summary>
    ''' Get and Set pass the value straight through with no check, so Nothing or an empty string is
    ''' kept as given.
    ''' </summary>
    Public Property usuario As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Public Property Operacion As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property CveEmpresa As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property
    Public Property CveGrupo As String
        Get
            Return _cvegrupo
        End Get
        Set(ByVal Value As String)
            _cvegrupo = Value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent runs first so the controls exist before any other code uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only on an explicit Dispose call, not during finalization, and
        ' only when it exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case so the form releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
