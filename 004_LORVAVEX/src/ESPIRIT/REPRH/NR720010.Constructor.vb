' Declares the controls and working state of a Windows Forms form whose code is split across
' partial class files. The constructor builds the controls, and Dispose releases the shared
' components container before handing off to the base form.
Imports Procesos
Imports Generales.Funciones
Imports System.Windows.Forms

Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtarchivo As System.Windows.Forms.TextBox
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents btnexportar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbCatalogo As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresaDes As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEmpresaOri As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkMismaEmp As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents chkReclaTrab As System.Windows.Forms.CheckBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnExcel As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbPersonal As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

    ''' <summary>
    ''' Field initializers run before the constructor body, so this table (named "Resultado") and
    ''' the table style below already exist when InitializeComponent runs.
    ''' </summary>
    Dim dt As System.Data.DataTable = New System.Data.DataTable("Resultado")
    Private TableStyle1 As DataGridTableStyle = New DataGridTableStyle

    Private path As String
    Private campollave As String
    Private _linea As Integer

    Private dtEMPRESAORI As DataTable
    Private dtEMPRESADES As DataTable
    Private CveEmpresaOri As String
    Private CveEmpresaDes As String
    ''' <summary>
    ''' Starts False explicitly, so the flag is cleared for every new form instance.
    ''' </summary>
    Private lcontinua As Boolean = False 'CR20113214

    ''' <summary>
    ''' The WithEvents control fields stay Nothing, and their handlers stay unattached, until
    ''' InitializeComponent assigns them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The container is disposed only when disposing is True and it was created. The base call runs
    ''' in every case, so the form and its child controls are still released.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
