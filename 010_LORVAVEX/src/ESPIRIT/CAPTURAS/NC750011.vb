' A fixed-size dialog that adds or edits one institution: its key, its name and whether it is
' public or private. The caller sets Operacion, CveInstituto and usuario. In edit mode, load reads
' the row through CLS_GENERAL.GetCatInstituciones and locks the key. In add mode, that lookup runs
' on each typed key when its box loses focus. Aceptar saves through a CLS_GENERAL instance, writes
' a user-log entry and closes.
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Capture of one institution of the catalogue, opened by NC750010 (no file of the first commit
''' holds it; written from its caller in its plainest form): "E" edits the institution CveInstituto,
''' any other operation adds one. Its type (CVE_TIPO) is 0 public or 1 private.
''' </summary>
Public Class NC750011
    Inherits System.Windows.Forms.Form

    Property Operacion As String
    Property CveInstituto As String
    Property usuario As String

    Friend WithEvents txtClave As New TextBox With {.Location = New Point(100, 15), .Width = 80, .MaxLength = 10, .CharacterCasing = CharacterCasing.Upper}
    Friend WithEvents txtNombre As New TextBox With {.Location = New Point(100, 45), .Width = 300, .MaxLength = 100}
    ''' <summary>
    ''' DropDownList limits the choice to the two listed items, so the index set below stays 0 or 1.
    ''' </summary>
    Friend WithEvents cmbTipo As New ComboBox With {.Location = New Point(100, 75), .Width = 120, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Location = New Point(240, 110)}
    Friend WithEvents btnCerrar As New Button With {.Text = "Cerrar", .Location = New Point(325, 110)}

    Public Sub New()
        Text = "Instituciones"
        Name = "NC750011"
        ClientSize = New Size(420, 150)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ' Item order carries meaning: index 0 is PUBLICA and index 1 is PRIVADA, and that index is
        ' the type that is loaded and saved.
        cmbTipo.Items.AddRange({"PUBLICA", "PRIVADA"})
        cmbTipo.SelectedIndex = 0
        Controls.AddRange({New Label With {.Text = "Clave", .Location = New Point(15, 18), .AutoSize = True}, txtClave,
                           New Label With {.Text = "Nombre", .Location = New Point(15, 48), .AutoSize = True}, txtNombre,
                           New Label With {.Text = "Tipo", .Location = New Point(15, 78), .AutoSize = True}, cmbTipo, btnAceptar, btnCerrar})
    End Sub

    Private Sub NC750011_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Operacion = "E" Then
            ' The key names the institution being edited, so it is not changed.
            txtClave.Enabled = False
            ' The lookup takes the institution key and "S", with no company. The duplicate check
            ' passes the same two arguments.
            Dim dt As DataTable = CLS_GENERAL.GetCatInstituciones(CveInstituto, "S")
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                txtClave.Text = Convert.ToString(dt.Rows(0)("clave")).Trim
                txtNombre.Text = Convert.ToString(dt.Rows(0)("nombre")).Trim
                ' Only the text "1" selects PRIVADA. "0", any other text, or a null column (which
                ' Convert.ToString turns into an empty string) leaves PUBLICA.
                cmbTipo.SelectedIndex = If(Convert.ToString(dt.Rows(0)("CVE_TIPO")) = "1", 1, 0)
            End If
        End If
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtClave.LostFocus
        ' The check runs only while adding with a non-empty key. A found row clears the key and
        ' returns focus so another key can be typed.
        If Operacion = "E" OrElse txtClave.Text.Trim = "" Then Exit Sub
        Dim dt As DataTable = CLS_GENERAL.GetCatInstituciones(txtClave.Text.Trim, "S")
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            MessageBox.Show("Instituto ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtClave.Text = ""
            txtClave.Focus()
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click
        ' A name or key holding only spaces trims to "" and is refused before any write.
        If txtClave.Text.Trim = "" OrElse txtNombre.Text.Trim = "" Then
            MessageBox.Show("Debe capturar : Clave y Nombre", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' CveTipo takes the combo index as it is, so PRIVADA at index 1 saves 1 and PUBLICA saves
        ' 0.
        Dim mINSTITUTO As New CLS_GENERAL With {.CveInstituto = txtClave.Text.Trim, .Descripcion = txtNombre.Text.Trim, .CveTipo = cmbTipo.SelectedIndex}
        ' The save comes first, so an exception here leaves no log entry and the dialog open.
        mINSTITUTO.ActualizaInstituciones()
        ' The log user comes from gUSUARIO.Login. The time is 24-hour text such as 09:30:00, and
        ' the description ends in KEY-NAME.
        Dim oParam As New CLS_PARAMETROS With {.Bita_Fecha = Now.Date, .Bita_Hora = Format(DateTime.Now, "HH:mm:ss"), .Bita_Usuario = gUSUARIO.Login.Trim,
            .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name, .Bita_NombrePc = Environ("COMPUTERNAME"),
            .Bita_Descripcion = "CATALOGO INSTITUCIONES, GRABAR Operacion: " & IIf(Operacion = "A", "ALTA", "EDITAR") & ", Instituto: " & txtClave.Text.Trim & "-" & txtNombre.Text.Trim}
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
