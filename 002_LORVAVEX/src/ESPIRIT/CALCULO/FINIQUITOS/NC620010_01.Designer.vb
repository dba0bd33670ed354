Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Class NC620010_01
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents lblFolioUUID As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents lblFecTimbrado As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents tpSaldos As System.Windows.Forms.TabPage
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgSaldos As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dtpFechaPago As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents chkAplicaSubs As System.Windows.Forms.CheckBox
    Friend WithEvents pnlExcel As System.Windows.Forms.Panel
    Friend WithEvents btnExcel As System.Windows.Forms.Button
    Friend WithEvents chkPagarVac As System.Windows.Forms.CheckBox
    Dim lContinua As Boolean = True

#Region " Windows Form Designer generated code "

    Private _modo_operacion As String = "", _ClaveEmpresa As String = "", _Modo As String = "MANUAL"
    Private _ID_FINIQUITO As Integer

    ''' <summary>
    ''' Determina si es Alta o Cambio
    ''' </summary>
    ''' <value>String ALTAS, CAMBIOS</value>
    ''' <returns>String ALTAS, CAMBIOS</returns>
    Public Property ModoOperacion() As String
        Get
            Return _modo_operacion
        End Get
        Set(ByVal Value As String)
            _modo_operacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtiene la clave de la Empresa
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public Property ClaveEmpresa() As String
        Get
            Return _ClaveEmpresa
        End Get
        Set(ByVal Value As String)
            _ClaveEmpresa = Value
        End Set
    End Property

    ''' <summary>
    ''' Obtiene o Establece la CLAVE del finiquito
    ''' </summary>
    Public Property IdFiniquito() As Integer
        Get
            Return _ID_FINIQUITO
        End Get
        Set(value As Integer)
            _ID_FINIQUITO = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _ID_FINIQUITO = 0
        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Sub New(ByVal IdFiniquito)
        MyBase.New()

        InitializeComponent()
        _ID_FINIQUITO = IdFiniquito
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblNombreDepto As System.Windows.Forms.Label
    Friend WithEvents lblNombrePuesto As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents dtpFechaBaja As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveFiniquito As System.Windows.Forms.TextBox
    Friend WithEvents lblNombreFiniquito As System.Windows.Forms.Label
    Friend WithEvents txtClaveCausa As System.Windows.Forms.TextBox
    Friend WithEvents chkConsideraNomina As System.Windows.Forms.CheckBox
    Friend WithEvents txtCheque As System.Windows.Forms.TextBox
    Friend WithEvents dtpFiniquito As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSueldoDiario As System.Windows.Forms.Label
    Friend WithEvents lblPercepcion As System.Windows.Forms.Label
    Friend WithEvents lblRFC As System.Windows.Forms.Label
    Friend WithEvents lblISPT As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents lblNombreTrabajador As System.Windows.Forms.Label
    Friend WithEvents lblDias As System.Windows.Forms.Label
    Friend WithEvents lblMeses As System.Windows.Forms.Label
#End Region
End Class
End Namespace
