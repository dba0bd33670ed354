' A fixed-size dialog that adds or edits one change reason of one company. The caller sets
' Operacion, CveEmpresa, CveMotivo and usuario before showing it. In edit mode, load fills both
' boxes from CLS_GENERAL.GetCatMotivosCambio and locks the key. In add mode, the same lookup runs
' on each typed key when its box loses focus. Aceptar saves through a CLS_GENERAL instance, writes
' a user-log entry and closes.
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Capture of one of the company's change reasons, opened by NC670010 (no file of the first commit
''' holds it; written from its caller in its plainest form, as NC680011 is for termination types):
''' "E" edits the reason CveMotivo, any other operation adds one.
''' </summary>
Public Class NC670011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the value "E" is tested: it switches the load, the key lock and the duplicate check.
    ''' The log reads ALTA only for "A".
    ''' </summary>
    Property Operacion As String
    Property CveEmpresa As String
    Property CveMotivo As String
    Property usuario As String

    ''' <summary>
    ''' Typed keys turn upper case and are capped at 10 characters, so the lookups and the save both
    ''' see the upper-case form.
    ''' </summary>
    Friend WithEvents txtClave As New TextBox With {.Location = New Point(100, 15), .Width = 80, .MaxLength = 10, .CharacterCasing = CharacterCasing.Upper}
    Friend WithEvents txtDescripcion As New TextBox With {.Location = New Point(100, 45), .Width = 300, .MaxLength = 100}
    Friend WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Location = New Point(240, 85)}
    Friend WithEvents btnCerrar As New Button With {.Text = "Cerrar", .Location = New Point(325, 85)}

    Public Sub New()
        Text = "Motivos de Cambio"
        Name = "NC670011"
        ClientSize = New Size(420, 125)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Controls.AddRange({New Label With {.Text = "Clave", .Location = New Point(15, 18), .AutoSize = True}, txtClave,
                           New Label With {.Text = "Descripcion", .Location = New Point(15, 48), .AutoSize = True}, txtDescripcion, btnAceptar, btnCerrar})
    End Sub

    Private Sub NC670011_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Operacion = "E" Then
            ' The key names the reason being edited, so it is not changed.
            txtClave.Enabled = False
            Dim dt As DataTable = CLS_GENERAL.GetCatMotivosCambio(CveEmpresa, CveMotivo)
            ' If no row comes back, both boxes stay empty while the key box stays disabled.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                txtClave.Text = Convert.ToString(dt.Rows(0)("clave")).Trim
                txtDescripcion.Text = Convert.ToString(dt.Rows(0)("descripcion")).Trim
            End If
        End If
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.LostFocus
        ' Edit mode and an empty key skip the lookup. Any returned row means the key is already
        ' taken, so the key is cleared and focus goes back for another one.
        If Operacion = "E" OrElse txtClave.Text.Trim = "" Then Exit Sub
        Dim dt As DataTable = CLS_GENERAL.GetCatMotivosCambio(CveEmpresa, txtClave.Text.Trim)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            MessageBox.Show("Motivo de Cambio ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtClave.Text = ""
            txtClave.Focus()
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        ' A box holding only spaces counts as empty, because "   " trims to "", so nothing is
        ' written.
        If txtClave.Text.Trim = "" OrElse txtDescripcion.Text.Trim = "" Then
            MessageBox.Show("Debe capturar : Clave y Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The caller must set CveEmpresa and usuario, since Trim on Nothing throws here.
        Dim mMOTIVO As New CLS_GENERAL With {.CveEmpresa = CveEmpresa.Trim, .CveMotivo = txtClave.Text.Trim, .Descripcion = txtDescripcion.Text.Trim, .Usuario = usuario.Trim}
        ' The save runs before the log, so an exception from it leaves no log entry and the dialog
        ' stays open.
        mMOTIVO.ActualizaMotivosCambio()
        ' The log takes its user from gUSUARIO.Login, not from usuario. The time is stored as
        ' 24-hour text such as 14:05:09, the date goes in as its date part only, and the
        ' description ends in KEY-DESCRIPTION.
        Dim oParam As New CLS_PARAMETROS With {.Bita_Fecha = Now.Date, .Bita_Hora = Format(DateTime.Now, "HH:mm:ss"), .Bita_Usuario = gUSUARIO.Login.Trim,
            .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name, .Bita_NombrePc = Environ("COMPUTERNAME"),
            .Bita_Descripcion = "CATALOGO TIPOS DE CAMBIO, GRABAR Operacion: " & IIf(Operacion = "A", "ALTA", "EDITAR") & ", Empresa: " & CveEmpresa.Trim &
                                ", Tipo de Cambio: " & txtClave.Text.Trim & "-" & txtDescripcion.Text.Trim}
        oParam.InsertBitacoraUsuarios()
        MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCerrar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
End Namespace
