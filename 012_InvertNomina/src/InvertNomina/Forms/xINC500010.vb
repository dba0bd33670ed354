' Refreshes a rules catalog: clicking the path field opens an Excel picker that fills the field,
' and the import button passes that path to ReglasConceptosVisor_BAL.UpDateCatConceptVisorSAt. A
' blank path is sent only after the user confirms the web-service download prompt.
Imports InvertNominaCore.BusinessLayer
Namespace InvertNomina.Forms
Public Class xINC500010

    Private Sub ImportarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ImportarBarButtonItem.ItemClick
        Try
            If String.IsNullOrWhiteSpace(DirectorioButtonEdit.Text) Then
                If MessageBox.Show("Se descargará las reglas por WS. ¿Desea continuar?", "Importación actualizada",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return
                End If

            End If

            Dim oCatReglas As New ReglasConceptosVisor_BAL
            ' The text is passed unchanged, so a whitespace-only path reaches the business layer
            ' as is.
            oCatReglas.UpDateCatConceptVisorSAt(DirectorioButtonEdit.Text)
            MessageBox.Show("Información actualizada", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' The new exception carries only the original message, prefixed with "Importar:".
            Throw New Exception($"Importar: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' This handler runs on Click of the field, not when its value changes.
    ''' </summary>
    Private Sub DirectorioButtonEdit_EditValueChanged(sender As Object, e As EventArgs) Handles DirectorioButtonEdit.Click
        Try
            ' Casting the sender lets the handler write back to whichever ButtonEdit raised the
            ' click.
            Dim oButton As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
            Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()
            openFileDialog1.Filter = "Excel|*.xls;*.xlsx"

            ' Cancelling the dialog keeps the previous path.
            If openFileDialog1.ShowDialog() = DialogResult.OK Then
                oButton.Text = openFileDialog1.FileName
            End If

        Catch ex As Exception
            MessageBox.Show($"ButtonEditFile_ButtonClick:{ex.Message}")
        End Try
    End Sub
End Class
End Namespace
