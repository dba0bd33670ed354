' Declares the state of a Windows form that shows a worker's accumulated figures on annual,
' bimonthly and monthly tab pages, each with a data grid, plus text boxes and buttons for editing
' entries. The form also keeps lookup tables for workers, companies, branches, departments and
' positions, and a few flags and a filter string. The constructor builds the controls, and Dispose
' releases the designer's component container before the base form cleans up.
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.POLIZAS

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Both helper objects start as Nothing and are not created here, so they must be assigned
    ''' before any member is called on them.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    Dim mGENERAL As CLS_GENERAL

    ''' <summary>
    ''' These lookup tables are only declared and stay Nothing until assigned, so code reading them
    ''' before they are loaded gets a NullReferenceException.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtPUESTOS As DataTable

    ''' <summary>
    ''' Unlike the lookup tables, the annual, bimonthly and monthly tables are created empty when
    ''' the form is constructed, so they can be bound to a grid or filled with rows without a null
    ''' check.
    ''' </summary>
    Dim dtANUAL As New DataTable

    Dim dtBIMESTRAL As New DataTable

    Dim dtMENSUAL As New DataTable
    Dim dtCATALOGO As DataTable
    ''' <summary>
    ''' The two flags start in opposite states: lContinua is True and lContinua2 is False until code
    ''' changes them.
    ''' </summary>
    Dim lContinua As Boolean = True
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' FiltroEmpresa starts as Nothing, not an empty string, so string code that does not accept
    ''' Nothing needs a prior assignment.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' Because these fields are WithEvents, assigning a control to them attaches any methods
    ''' declared with Handles on that field, and replacing the control moves those handlers to the
    ''' new instance.
    ''' </summary>
    Friend WithEvents Label38 As Label
    Friend WithEvents cmbOperacion As ComboBox
    Friend WithEvents Label39 As Label
    Friend WithEvents btnAceptar As Button
    ''' <summary>
    ''' OPERACION defaults to False, the Boolean default, until code sets it.
    ''' </summary>
    Dim OPERACION As Boolean

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tpAnual As System.Windows.Forms.TabPage
    Friend WithEvents tpBimestral As System.Windows.Forms.TabPage
    Friend WithEvents tpMensual As System.Windows.Forms.TabPage
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblClaveCompania As System.Windows.Forms.Label
    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents tapAcumulados As System.Windows.Forms.TabControl
    Friend WithEvents dgAnual As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgBimestral As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgMensual As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle3 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblAnio As System.Windows.Forms.Label
    Friend WithEvents txtAnio As System.Windows.Forms.TextBox
    Friend WithEvents picEstatusInactivo As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescPuesto As System.Windows.Forms.Label
    Friend WithEvents lblDescDepto As System.Windows.Forms.Label
    Friend WithEvents lblDescSucursal As System.Windows.Forms.Label
    Friend WithEvents lblDescCompania As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblFechaAlta As System.Windows.Forms.Label
    Friend WithEvents lblFechaIngreso As System.Windows.Forms.Label
    Friend WithEvents pnlBotones2 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnEditarAnual As System.Windows.Forms.Button
    Friend WithEvents lblEditarClave As System.Windows.Forms.Label
    Friend WithEvents txtEditarClave As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarConcepto As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtEditarAnual As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarAguinaldo As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarPTU As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarFiniquito As System.Windows.Forms.TextBox
    Friend WithEvents btnBorrarAnual As System.Windows.Forms.Button
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents pnlbotonesB1 As System.Windows.Forms.Panel
    Friend WithEvents pnlbotonesB2 As System.Windows.Forms.Panel
    Friend WithEvents btnAgregarBimestral As System.Windows.Forms.Button

    ''' <summary>
    ''' MyBase.New must run first so the base Form exists before InitializeComponent creates the
    ''' controls and adds them to it. Without InitializeComponent every WithEvents control field
    ''' stays Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call. On the finalizer path it is False,
        ' and managed objects such as the component container are left alone.
        If disposing Then
            ' The container is created only when the form has components that need it, so it can
            ' be Nothing and is checked before use.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs on both paths so the form still releases its window handle and child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
