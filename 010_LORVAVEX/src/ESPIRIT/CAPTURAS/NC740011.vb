' Dialog for adding or editing one academic grade under a school level. The caller sets Operacion,
' usuario, CveNivelEsco and CveGradoEsco before showing it. On load, edit mode ("E") reads the
' grade through CLS_GENERAL.GetCatGradoAcademico, fills both text boxes and locks the key box.
' Leaving the key box checks the level's grades for a duplicate key. Aceptar validates the fields,
' saves through CLS_GENERAL.ActualizaGradoAcademico, then writes an audit record via CreaBitacora.
' Each audit text is built in _descripcionBITA before CreaBitacora is called.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Strings
Imports System.Windows.Forms

Namespace ESPIRIT.CAPTURAS
Public Class NC740011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the rows read for the grade being edited; dtGRADOS2 holds the rows used by the
    ''' duplicate-key check.
    ''' </summary>
    Dim dtGRADOS As New DataTable
    Dim dtGRADOS2 As New DataTable
    Private _operacion As String
    Private _usuario As String
    Private _cveNivelEsco As String
    Private _cveGradoEsco As String
    Private _descripcionBITA As String
    ''' <summary>
    ''' Recreated on every Aceptar click, so no field values carry over from an earlier save.
    ''' </summary>
    Dim mNIVEL As CLS_GENERAL
    '-----------------------------------------------------------------------------
    ' Nombre        : NC740011
    ' Descripción   : Catalogo de Grado Academio
    ' Fecha         : Febrero 2013
    '-----------------------------------------------------------------------------

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(value As String)
            _usuario = value
        End Set
    End Property


    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(value As String)
            _operacion = value
        End Set
    End Property

    Public Property CveNivelEsco() As String
        Get
            Return _cveNivelEsco
        End Get
        Set(value As String)
            _cveNivelEsco = value
        End Set
    End Property

    Public Property CveGradoEsco() As String
        Get
            Return _cveGradoEsco
        End Get
        Set(value As String)
            _cveGradoEsco = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    '-----------------------------------------------------------------------------
    ' Nombre      : NC740011_Load
    ' Descripción : Al cargar la pantalla
    ' Fecha       : Febrero 2013
    '-----------------------------------------------------------------------------
    Private Sub NC740011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Showing the form first lets the later Focus call take effect, since a control on a
            ' hidden form cannot receive focus.
            Me.Show()
            SetCatalogosGenerales()
            txtCveNivelEsco.Focus()
        Catch ex As Exception
            MessageBox.Show("NC740011_Load : " + ex.Message)
        End Try
    End Sub

    '-----------------------------------------------------------------------------
    ' Nombre      : btnCerrar_Click
    ' Descripción : Cerrar la pantalla
    ' Fecha       : Febrero 2013
    '-----------------------------------------------------------------------------
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' The Cancel result tells a modal caller nothing was saved here; only a modeless form
        ' disposes itself, because a ShowDialog caller owns disposal.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    '-----------------------------------------------------------------------------
    ' Nombre      : SetCatalogosGenerales
    ' Descripción : LLenado los catalogos
    ' Fecha       : Febrero 2013
    '-----------------------------------------------------------------------------
    Private Sub SetCatalogosGenerales()
        ' Only "E" loads existing data; any other value, such as "A", leaves both boxes empty for
        ' a new entry.
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub

    '-----------------------------------------------------------------------------
    ' Nombre      : TomaDatos
    ' Descripción : Toma los datos de la capa
    ' Fecha       : Febrero 2013
    '-----------------------------------------------------------------------------
    Private Sub TomaDatos()
        Dim Fila As DataRow

        txtCveNivelEsco.Enabled = False
        ' Both keys must be set before loading, or Trim on Nothing throws and Load's handler shows
        ' the error.
        dtGRADOS = CLS_GENERAL.GetCatGradoAcademico(_cveNivelEsco.Trim(), _cveGradoEsco.Trim)
        ' Quotes are doubled so a key such as O'B cannot break the filter expression; indexing (0)
        ' throws when no row matches, and Load reports it.
        Fila = dtGRADOS.Select("clave = '" & _cveGradoEsco.ToUpper.Trim.Replace("'", "''") & "'")(0)
        txtCveNivelEsco.Text = If(Not IsDBNull(Fila("clave")), Trim(Fila("clave")), "")
        txtDescripcion.Text = If(Not IsDBNull(Fila("descripcion")), Trim(Fila("descripcion")), "")

        ' Operacion is always "E" on this path, so merely opening a record for editing is logged
        ' as EDITAR.
        Me._descripcionBITA = "CATALOGO GRADO ACADEMICO, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        Me._descripcionBITA &= ", Nivel Academico: " & CveNivelEsco.Trim
        Me._descripcionBITA &= ", Grado Escolar: " & txtCveNivelEsco.Text.Trim & "-" & txtDescripcion.Text.Trim

        CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mNIVEL = New CLS_GENERAL
        ' ValidaCapturas shows its own message, so a False result just skips the save.
        If ValidaCapturas() Then
            Try
                With mNIVEL
                    .CveNivelEsco = _cveNivelEsco.Trim
                    ' The key comes from the text box; in edit mode the box is disabled and still
                    ' holds the loaded key.
                    .CveGradoEsco = txtCveNivelEsco.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Usuario = _usuario.Trim
                End With
                mNIVEL.ActualizaGradoAcademico()
                ' The audit entry is written only after the update returns; if it throws, the
                ' audit and success message are both skipped.
                Me._descripcionBITA = "CATALOGO GRADO ACADEMICO, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                Me._descripcionBITA &= ", Nivel Academico: " & CveNivelEsco.Trim
                Me._descripcionBITA &= ", Grado Escolar: " & txtCveNivelEsco.Text.Trim & "-" & txtDescripcion.Text.Trim
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " + ex.Message)
            End Try
        End If
    End Sub

    Private Sub ValidaExiste()

        Dim vlNcve As String = txtCveNivelEsco.Text.Trim

        ' Passes an empty grade key, then compares the typed key against every returned row.
        dtGRADOS2 = CLS_GENERAL.GetCatGradoAcademico(_cveNivelEsco.Trim, "")

        ' For example, typing 3 when a row with clave 3 already exists clears the box and puts
        ' focus back on it.
        If dtGRADOS2.Select("clave='" & txtCveNivelEsco.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("Grado de nivel escolar ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveNivelEsco.Text = ""
            txtCveNivelEsco.Focus()
        End If
    End Sub

    Private Function ValidaCapturas() As Boolean
        Dim pParametro As Boolean = True

        ' Fields are checked in order, so only the first empty one is reported and focused.
        If txtCveNivelEsco.Text.Trim = "" Then
            pParametro = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveNivelEsco.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            pParametro = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If

        Return pParametro
    End Function


    ''' <summary>
    ''' Runs on every focus loss, including when the user tabs away or clicks Cerrar.
    ''' </summary>
    Private Sub txtCveNivelEsco_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCveNivelEsco.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS_BIT As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            Me._descripcionBITA = Mid(Me._descripcionBITA, 1, 2000)
            mPARAMETROS_BIT.Bita_Fecha = Now.Date
            ' A 24-hour time string, for example 14:05:09, stored apart from the date.
            mPARAMETROS_BIT.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ' The login comes from the global gUSUARIO, not from this form's usuario property.
            mPARAMETROS_BIT.Bita_Usuario = gUSUARIO.Login.Trim
            mPARAMETROS_BIT.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            mPARAMETROS_BIT.Bita_Descripcion = Me._descripcionBITA
            mPARAMETROS_BIT.Bita_NombrePc = Environ("COMPUTERNAME")
            mPARAMETROS_BIT.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' An audit failure is only shown to the user; it does not undo a save that already
            ' completed.
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

End Class
End Namespace
