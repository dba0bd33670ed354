Namespace ESPIRIT.CAPTURAS
Partial Class NC100010
    Inherits System.Windows.Forms.Form

    Private _CLAVE_TRABAJADOR As String
    Private _modo_operacion As String
    Private _activa_controles_nota As Boolean
    Private _activa_controles_movs As Boolean
    Private _activa_controles_ause As Boolean
    Private WithEvents usrNOTAS As CTRL_NOTAS
    Private WithEvents usrAFILIATORIOS As CTRL_AFILIATORIOS
    Private WithEvents usrAUSENTISMOS As CTRL_AUSENTISMOS
    Private WithEvents usrINFONAVIT As CTRL_INFONAVIT
    Private WithEvents usrRESGUARDOS As CTRL_RESGUARDOS
    Private WithEvents usrPENSIONES As CTRL_PENSIONES
    Private _RegistroGuardado As Boolean = False
    Private _ReemSUC As Boolean = False
    Private _ReemDEP As Boolean = False
    Private _ReemPUE As Boolean = False
    Private _ConservaSaldo As Boolean = False
    Friend WithEvents txtSueldoMensual As System.Windows.Forms.TextBox
    Friend WithEvents Label104 As System.Windows.Forms.Label
    Friend WithEvents lblFecAntiguedad As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents txtCLABE As System.Windows.Forms.TextBox
    Friend WithEvents cmbJornada As System.Windows.Forms.ComboBox
    Friend WithEvents Label106 As System.Windows.Forms.Label
    Friend WithEvents Label107 As System.Windows.Forms.Label
    Friend WithEvents cmbRegimen As System.Windows.Forms.ComboBox
    Friend WithEvents Label108 As System.Windows.Forms.Label
    Friend WithEvents Label109 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents chkReqPersonal As System.Windows.Forms.CheckBox
    Friend WithEvents btnImp1 As System.Windows.Forms.Button
    Friend WithEvents btnImp18 As System.Windows.Forms.Button
    Friend WithEvents btnImp17 As System.Windows.Forms.Button
    Friend WithEvents btnImp16 As System.Windows.Forms.Button
    Friend WithEvents btnImp15 As System.Windows.Forms.Button
    Friend WithEvents btnImp14 As System.Windows.Forms.Button
    Friend WithEvents btnImp13 As System.Windows.Forms.Button
    Friend WithEvents btnImp12 As System.Windows.Forms.Button
    Friend WithEvents btnImp11 As System.Windows.Forms.Button
    Friend WithEvents btnImp10 As System.Windows.Forms.Button
    Friend WithEvents btnImp9 As System.Windows.Forms.Button
    Friend WithEvents btnImp8 As System.Windows.Forms.Button
    Friend WithEvents btnImp7 As System.Windows.Forms.Button
    Friend WithEvents btnImp6 As System.Windows.Forms.Button
    Friend WithEvents btnImp5 As System.Windows.Forms.Button
    Friend WithEvents btnImp4 As System.Windows.Forms.Button
    Friend WithEvents btnImp3 As System.Windows.Forms.Button
    Friend WithEvents btnImp2 As System.Windows.Forms.Button
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents txtTurnoActual As System.Windows.Forms.TextBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents chkResAnt As System.Windows.Forms.CheckBox
    Friend WithEvents mskFechaAntiguedad As System.Windows.Forms.MaskedTextBox

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
        _CLAVE_TRABAJADOR = ""
        _modo_operacion = "A"
        _activa_controles_nota = False
        _activa_controles_movs = False
        _activa_controles_ause = False
    End Sub

    Public Sub New(ByVal ClaveTrabajador As String)
        InitializeComponent()
        _CLAVE_TRABAJADOR = ClaveTrabajador
        _modo_operacion = "A"
        _activa_controles_nota = False
        _activa_controles_movs = False
        _activa_controles_ause = False
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pnlTitulo As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents btnFoto As System.Windows.Forms.Button
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensajes As System.Windows.Forms.StatusBarPanel
End Class
End Namespace
