' Declares the private state and the controls of a Windows Forms form class that is split across
' partial declarations. The state is one CLS_CONCEPTO reference, a group of String fields and one
' Integer field, each starting at its type's default until code assigns it: Nothing for the
' reference and the strings, 0 for the Integer. Every control field is declared WithEvents, so
' methods of this class can bind to its events through Handles clauses. Assigning a new control to
' such a field moves those bindings to the new instance.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A class-level Dim is Private, so only code in this class, across all its partial
    ''' declarations, can read or set these fields. Using a member of mCONCEPTO before an instance
    ''' is assigned raises a NullReferenceException.
    ''' </summary>
    Dim mCONCEPTO As CLS_CONCEPTO
    Dim _cve_concepto As String
    Dim _operacion As String
    ''' <summary>
    ''' The fields from here down to desglozar store their values as text, not Boolean, so any test
    ''' on them depends on the exact string stored. Each one is Nothing until it is set.
    ''' </summary>
    Dim Tipo_pdc As String
    Dim Vigente As String
    Dim Frecuencia As String
    Dim Finiquitos As String
    Dim Variabilidad As String
    Dim Saldos As String
    Dim Resta As String
    Dim Impresion As String
    Dim Totaliza As String
    Dim AplicaPoliza As String
    Dim desglozar As String
    ''' <summary>
    ''' This is the only numeric field in the group. It defaults to 0, so a stored zero cannot be
    ''' told apart from a value that was never assigned.
    ''' </summary>
    Dim Reglamento As Integer
    Dim _descripcionBITA As String

    ''' <summary>
    ''' These control fields sit outside the designer region. A #Region only groups lines in the
    ''' editor and does not change how they compile, so they behave like the controls declared
    ''' inside it.
    ''' </summary>
    Friend WithEvents cmbAplicaIETU As System.Windows.Forms.ComboBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbReferenciaSAT As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cmbAplicaFondoAhorro As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaEspecial As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaNomina As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaPtu As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaAguinaldo As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents txtEXsm As System.Windows.Forms.TextBox
    Friend WithEvents txtEXpesos As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' From here some declarations use unqualified type names such as TextBox. These resolve to the
    ''' same System.Windows.Forms types only while that namespace is imported.
    ''' </summary>
    Friend WithEvents txtCriterio As TextBox
    Friend WithEvents GroupBox13 As GroupBox
    Friend WithEvents cmbRecSIN As ComboBox
    Friend WithEvents cmbRecPA As ComboBox
    Friend WithEvents cmbRecNom As ComboBox
    Friend WithEvents Label37 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents Label38 As Label
    Friend WithEvents cmbCategoria As ComboBox
    Friend WithEvents chkAplicaDepto As CheckBox
    Friend WithEvents Label40 As Label
    Friend WithEvents Label39 As Label
    Friend WithEvents txtAuxiliar2 As TextBox
    Friend WithEvents txtAuxiliar1 As TextBox
    Friend WithEvents chkDesglozar As CheckBox
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents cmbClase As ComboBox
    Friend WithEvents Label41 As Label
    Friend WithEvents cmbPSFiscal As System.Windows.Forms.ComboBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents cmbAplicaUMA As System.Windows.Forms.ComboBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents txtTopeCap1 As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents txtTopeCap3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTopeCap2 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSegmento As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRefNeg As System.Windows.Forms.ComboBox
    Friend WithEvents cmbExentoUma As System.Windows.Forms.ComboBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents cmbAplicaEspecial2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaCont As ComboBox
    Friend WithEvents GroupBox16 As GroupBox
    Friend WithEvents cmbAtfin As ComboBox
    Friend WithEvents cmbAtnom As ComboBox
    Friend WithEvents Label49 As Label
    Friend WithEvents Label48 As Label
    Friend WithEvents chkAplicaPoliza As CheckBox

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' StatusBar and StatusBarPanel are the older Windows Forms status bar types, separate from
    ''' StatusStrip and its items.
    ''' </summary>
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
#End Region
End Class
End Namespace
