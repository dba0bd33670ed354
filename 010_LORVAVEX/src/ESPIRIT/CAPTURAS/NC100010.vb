' Declares the instance state of a Windows Forms form: Boolean flags, references to three helper
' objects, lookup data held in DataTable fields plus one DataSet, scalar values, and input
' controls declared Friend WithEvents. No method appears here, so nothing fixes an order of calls.
' Each field keeps its language default until it is assigned: Nothing for object and String
' fields, False for Boolean and 0 for numbers. Any code that reads a field depends on that field
' having been filled first.
Imports ConsoftPresentation
Imports Espirit.Capturas

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All three flags start False, so any test on them reads as off until code sets them to True.
    ''' </summary>
    Private _activa_controles_info As Boolean
    Private _activa_controles_resg As Boolean
    Private _activa_controles_pens As Boolean
    ''' <summary>
    ''' These reference fields start as Nothing, so calling a member through any of them before an
    ''' instance is assigned throws NullReferenceException.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    Private mPARAMETROS As CLS_PARAMETROS
    Private mCATALOGOS As CLS_CATALOGOS

    ''' <summary>
    ''' Each table is Nothing until one is assigned, so reading rows or columns before that throws
    ''' NullReferenceException.
    ''' </summary>
    Private dtCATEMPRESAS As DataTable
    Private dtEMPRESAS As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    Private dtCENTROS As DataTable
    Private dtFACTORES As DataTable
    Private dtTURNOS As DataTable
    Private dtCAMBIoPUESTO As DataTable
    Private dtDEPToPUESTO As DataTable
    Private dtSUPERVISORES As DataTable
    Private dtKARDEXRELOJ As DataTable
    Private dtBANCOS As DataTable
    ''' <summary>
    ''' A DataSet holds its tables in its Tables collection. This field has no link to dtDEPToPUESTO
    ''' unless code assigns one from the other.
    ''' </summary>
    Private dsDEPToPUESTO As DataSet
    Private dtGRADO As DataTable
    Private dtCUOTASIMSS As DataTable
    Private dtINSTITUTOS As DataTable
    Private dtTIPOSJORNADA As DataTable
    Private dtREGIMENCONTRATA As DataTable
    Private dtProbatorios As DataTable
    Private lContinua As Boolean
    ''' <summary>
    ''' Starts at 0, the Integer default, until assigned.
    ''' </summary>
    Private band As Integer
    ''' <summary>
    ''' Like every String field here, this starts as Nothing, so calling a member such as Trim or
    ''' Length on it before assignment throws NullReferenceException.
    ''' </summary>
    Private _FiltroEmpresa As String
    Private _CamioSueldo As Boolean
    Private _TipoNominaActual As String
    Private _aplica_validacion As String
    ''' <summary>
    ''' Starts at 0, so a division by it before assignment gives Infinity or NaN instead of raising
    ''' an error; for example, 100 / 0.0 is Infinity.
    ''' </summary>
    Private _SueldoBase As Double
    Private _CveSupervisorAntes As String
    Private _EsTopado As Boolean
    Private _CveEmpresaAlta As String
    ''' <summary>
    ''' Both flags start False until assigned.
    ''' </summary>
    Private _ProcedeDia As Boolean
    Private _ProcedeHora As Boolean
    ''' <summary>
    ''' A DateTime cannot be Nothing. Until assigned, it holds Date.MinValue (1 January 0001,
    ''' midnight), so a test for "not set yet" has to compare against that value.
    ''' </summary>
    Private _cc_fecha_aplicar As DateTime
    Private _operacion As String
    Private _tpago_actual As String
    Private _Paso As String

    ''' <summary>
    ''' Declaring a control field WithEvents lets methods bind to it with a Handles clause.
    ''' Assigning a different control to the field moves those handlers to the new instance
    ''' automatically, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents txtCalle As System.Windows.Forms.TextBox
    Friend WithEvents txtColonia As System.Windows.Forms.TextBox
    ''' <summary>
    ''' SelectedValue and SelectedItem are Nothing while SelectedIndex is -1, so code that reads the
    ''' selection needs a null check.
    ''' </summary>
    Friend WithEvents cmbEstado As System.Windows.Forms.ComboBox
    Friend WithEvents txtNumero As System.Windows.Forms.TextBox
    Friend WithEvents txtMunicipio As System.Windows.Forms.TextBox
    Friend WithEvents txtCP As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A DateTimePicker always holds a date, so it cannot represent an unknown birth date unless
    ''' its check box is shown and cleared.
    ''' </summary>
    Friend WithEvents dtpFechaNacimiento As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbLugarNacimiento As System.Windows.Forms.ComboBox
    Friend WithEvents txtPadre As System.Windows.Forms.TextBox
    Friend WithEvents txtMadre As System.Windows.Forms.TextBox
    Friend WithEvents cmbSexo As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEstadoCivil As System.Windows.Forms.ComboBox
    Friend WithEvents txtNacionalidad As System.Windows.Forms.TextBox
    Friend WithEvents cmbEscolaridad As System.Windows.Forms.ComboBox
    Friend WithEvents tpNomina As System.Windows.Forms.TabPage
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    ''' <summary>
    ''' A TextBox enforces no pattern on its Text, so any format or length rule for this value has
    ''' to be checked in code or set through properties such as MaxLength.
    ''' </summary>
    Friend WithEvents txtRFC As System.Windows.Forms.TextBox
    Friend WithEvents cmbTipoNomina As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTipoPago As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Text is always a String, so using this value as a number needs a conversion. For example,
    ''' Double.TryParse returns False for input such as "12a" instead of throwing an error.
    ''' </summary>
    Friend WithEvents txtComisiones As System.Windows.Forms.TextBox
    Friend WithEvents txtCuentaBanco As System.Windows.Forms.TextBox
    Friend WithEvents cmbCuotaSindical As System.Windows.Forms.ComboBox
    Friend WithEvents txtControlInterno As System.Windows.Forms.TextBox
    Friend WithEvents tpExtras As System.Windows.Forms.TabPage
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents cmbCalcularNomina As System.Windows.Forms.ComboBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents pnlLinea4 As System.Windows.Forms.Panel
    Friend WithEvents pnlLinea5 As System.Windows.Forms.Panel
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents cmbInduccion As System.Windows.Forms.ComboBox
    Friend WithEvents txtLocker As System.Windows.Forms.TextBox
    Friend WithEvents txtReferencia As System.Windows.Forms.TextBox
    Friend WithEvents txtNombreAccidente As System.Windows.Forms.TextBox
    Friend WithEvents txtTelefonoAccidente As System.Windows.Forms.TextBox
    Friend WithEvents cmbDerechoPTU As System.Windows.Forms.ComboBox
    Friend WithEvents tpImssInfonavit As System.Windows.Forms.TabPage
    Friend WithEvents pnlLinea6 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label59 As System.Windows.Forms.Label
    ''' <summary>
    ''' Like the other text boxes, this one has no built-in format check.
    ''' </summary>
    Friend WithEvents txtAfiliacion As System.Windows.Forms.TextBox
    Friend WithEvents txtCurp As System.Windows.Forms.TextBox
    Friend WithEvents txtAfore As System.Windows.Forms.TextBox
    ''' <summary>
    ''' As with the other combo boxes, code that reads the selection has to allow for SelectedIndex
    ''' being -1.
    ''' </summary>
    Friend WithEvents cmbSemanaReducida As System.Windows.Forms.ComboBox
    Friend WithEvents txtUnidadMedica As System.Windows.Forms.TextBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
End Class
End Namespace
