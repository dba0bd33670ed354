' Holds the state of a Windows Forms window that works on a worker's settlement: a worker
' component, a settlement object, several DataTable fields, two WithEvents user controls, and
' labelled combo boxes.
Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

    '01.        CONTROLES DEL COMPONENTE GENÉRICO PARA EXTRAER INFORMACIÓN DEL TRABAJADOR
    '-------------------------------------------------------------------------------------
    Private mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
    'Para control del Finiquito
    Private mFINIQUITO As CLS_FINIQUITO
    Private dtTRABAJADORES As DataTable
    Private dtLIQUIDACIONES As DataTable
    Private dtCAUSAS As DataTable
    Private dtVALIDAFIN As DataTable
    Private dtSALDOS As DataTable
    ''' <summary>
    ''' WithEvents lets methods of this form handle these controls' events through Handles clauses,
    ''' and assigning a new instance moves those handlers to it.
    ''' </summary>
    Private WithEvents usrAFILIATORIOS As CTRL_AFILIATORIOS
    Private WithEvents usrAUSENTISMOS As CTRL_AUSENTISMOS


    'Indica si el form se abre nuevo (T) o se va actualizar (F)
    Public Operacion As String

    ''' <summary>
    ''' Friend makes these controls reachable from any code in the same assembly, not only from this
    ''' form.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Private _descripcion As String
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents cmbCategoria As System.Windows.Forms.ComboBox
    Private NomArchivoXLS As String

    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents cmbConcFijos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCatPago As System.Windows.Forms.ComboBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents cmbEstadoCalculo As System.Windows.Forms.ComboBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    ''' <summary>
    ''' Starts as False until something assigns it.
    ''' </summary>
    Private _mostrarmensaje As Boolean

    Private dtTRABFINI As DataTable
    Private _FINIcvetra As String
    Private _FINIusuario As String
    Private _FINIopcion As String
    Private _FINIenLinea As Boolean

End Class
End Namespace
