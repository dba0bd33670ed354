' Holds the state of one Windows Forms dialog: a CLS_PARAMETROS object, six DataTable fields, four
' String fields, and labels, combo boxes, text boxes, panels, buttons, a tab control and a status
' bar. None of the data fields is assigned here, so each starts as Nothing, and calling a method
' on one before it is set throws a NullReferenceException. Each control is declared WithEvents, so
' handlers with a Handles clause attach whenever a control instance is assigned to its field.
Imports NAActividades.Actividades
Imports ProcNomNet
Imports CapaNegocios
Imports Presentacion
Imports System.String

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

    Private mPARAMETROS As CLS_PARAMETROS
    ''' <summary>
    ''' A table assigned to one of these DataTable fields stays reachable for as long as the form
    ''' object is. To reload it, either assign a new table or clear the old one.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtCRITERIOSISR As DataTable
    Private dtMODOOPERACION As DataTable
    Private dtEJERCICIO As DataTable
    Private dtTIPONOMINA As DataTable
    ''' <summary>
    ''' These String fields also default to Nothing rather than an empty string. In VB, the =
    ''' operator treats Nothing and "" as equal, but calling a method such as Trim on Nothing
    ''' throws.
    ''' </summary>
    Private _CveSucursal As String
    Private _CveEmpresa As String
    Private _Operacion As String
    Private _usuario As String
    ''' <summary>
    ''' These four controls are declared outside the designer region but in the same Friend
    ''' WithEvents form as the rest. A Handles clause on one of them binds when its field is
    ''' assigned, and assigning Nothing detaches those handlers.
    ''' </summary>
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents cmbFiniBaja As System.Windows.Forms.ComboBox

#Region "Declaraciones"
    ''' <summary>
    ''' Dim at class level declares a Private field, so this is reachable only inside this class,
    ''' like the fields at the top.
    ''' </summary>
    Dim _descripcionBITA As String
#End Region

#Region " Windows Form Designer generated code "

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend makes these controls reachable from any code in the same assembly, not only from this
    ''' form.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' If a control object is replaced at run time, WithEvents moves every Handles-bound handler to
    ''' the new instance. Handlers added with AddHandler stay on the old instance.
    ''' </summary>
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    ''' <summary>
    ''' A StatusBar shows its StatusBarPanel items only while ShowPanels is True; otherwise it shows
    ''' its own Text instead.
    ''' </summary>
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    ''' <summary>
    ''' Controls on a TabPage that is not selected still exist and keep their values, so their Text
    ''' can be read while another page is shown.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txt2pSn As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtPolizaInfonavit As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbDestoComedor As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrimaDomAuto As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtPremioAsistenciaCc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistenciaPc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistenciaCs As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistenciaPs As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtPremioPuntualidadCc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioPuntualidadPc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioPuntualidadCs As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtFondoAhorroCc As System.Windows.Forms.TextBox
    Friend WithEvents txtFondoAhorroCs As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSeguroVidaSindicato As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtAlimentos As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtCuartosExtras As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtFactorSubcidio As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtPremioPuntualidadPs As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtPrimaDominical As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtValesDespensaCc As System.Windows.Forms.TextBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents txtPremioPunt As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsis As System.Windows.Forms.TextBox

#End Region

End Class
End Namespace
