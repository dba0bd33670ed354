' Validates the manual commission box on focus loss, warning when its value falls outside 0–100.
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

    Private Sub txtComMan_LostFocus(sender As Object, e As System.EventArgs) Handles txtComMan.LostFocus
        ' Blank becomes "0" so CDbl below has a number to convert.
        If txtComMan.Text.Trim = vbNullString Then txtComMan.Text = "0"
        ' Bounds are inclusive, so 100 passes but 100.5 warns; the text is never changed here.
        If CDbl(txtComMan.Text.Trim) < 0 Or CDbl(txtComMan.Text.Trim) > 100 Then
            MessageBox.Show("Comision fuera de rango.", "Presione el botón para continuar", MessageBoxButtons.OK,MessageBoxIcon.Error)
        End If
    End Sub
End Class
End Namespace
