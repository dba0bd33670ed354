' Lists every worker key in a list box and, on request, loads each worker's "<key>.jpg" photo from
' a typed folder into the database through a stored procedure. Loading the form fills lstImagenes
' through GetTrabajadores_, and the update button hands control to ActualizaImagenes_, which reads
' that same data source back as a DataTable. Workers with no matching file are skipped but still
' advance the progress bar. The form disposes itself after a successful update or on cancel.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports System.IO
Namespace ZALBENO.CAPTURAS
Partial Public Class NC370010
    Inherits System.Windows.Forms.Form

    Private Sub NC370010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetTrabajadores_()
    End Sub


    Private Sub NC370010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub NC370010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        Try
            ' Inputs stay disabled during the loop, where DoEvents would otherwise let the user
            ' change the list or folder mid-run.
            btnActualizar.Enabled = False
            btnCancelar.Enabled = False
            lstImagenes.Enabled = False
            lstActualiza.Enabled = False
            txtDirectorio.Enabled = False

            ActualizaImagenes_()

            MessageBox.Show("Información actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Reached only when ActualizaImagenes_ returns normally, because its Catch rethrows.
            Me.Dispose(True)

        Catch ex As Exception
            ' ActualizaImagenes_ has already shown its own message, so a failure produces two
            ' message boxes.
            MessageBox.Show("btnActualizar_Click : " & ex.Message)
        Finally
            btnActualizar.Enabled = True
            btnCancelar.Enabled = True
            lstImagenes.Enabled = True
            lstActualiza.Enabled = True
            txtDirectorio.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub GetTrabajadores_()
        Try
            lstImagenes.DataSource = CLS_TRABAJADOR.GetTrabajadoresTodos()
            ' The key column is both shown and used as the value, and ActualizaImagenes_ reads the
            ' same column from each row.
            lstImagenes.DisplayMember = "CLAVE_TRABAJADOR"
            lstImagenes.ValueMember = "CLAVE_TRABAJADOR"
        Catch ex As Exception
            MessageBox.Show("SetTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ActualizaImagenes_()
        Dim dtTrab As DataTable
        Dim cnCONN As SqlConnection
        Dim cmcmd As SqlCommand
        Dim pmPARM1 As SqlParameter
        Dim pmPARM2 As SqlParameter
        Dim strClaveTrabajador As String
        Dim strDirectorioImagenes As String
        Dim strArchivo As String
        Dim fsMyFile As IO.FileStream

        Try
            ' Every row of the table is processed, not just the selected items, and the cast
            ' requires the data source to be a DataTable.
            dtTrab = CType(lstImagenes.DataSource, DataTable)
            strDirectorioImagenes = txtDirectorio.Text.Trim()

            cnCONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnCONN.Open()

            cmcmd = New SqlCommand
            cmcmd.Connection = cnCONN
            cmcmd.CommandTimeout = 30000
            cmcmd.CommandType = CommandType.StoredProcedure
            cmcmd.CommandText = "sp_ACT_ActualizaFotografiaTrabajador_"
            ' This later assignment overrides the earlier one, so the timeout is 300 seconds.
            cmcmd.CommandTimeout = 300

            pbProgreso.Minimum = 0
            ' The extra one leaves the bar one step short: 5 rows give Maximum 6 and a final value
            ' of 5.
            pbProgreso.Maximum = dtTrab.Rows.Count + 1
            pbProgreso.Step = 1

            For Each drTRABAJ As DataRow In dtTrab.Rows

                strClaveTrabajador = Trim(CStr(drTRABAJ("CLAVE_TRABAJADOR")))
                ' The folder text is combined with the key, with or without a trailing separator:
                ' "C:\Fotos" and key "00123" give "C:\Fotos\00123.jpg".
                strArchivo = Path.Combine(strDirectorioImagenes, strClaveTrabajador & ".jpg")

                If File.Exists(strArchivo) Then
                    fsMyFile = New IO.FileStream(strArchivo, FileMode.Open, FileAccess.Read)
                    ' The upper bound is Length - 1, so a 2048-byte file gives indices 0 to 2047.
                    Dim myData(CType(fsMyFile.Length, Integer) - 1) As Byte

                    fsMyFile.Read(myData, 0, myData.Length)
                    fsMyFile.Close()

                    pmPARM1 = New SqlParameter("@CLAVE_TRABAJADOR", SqlDbType.NVarChar, 10)
                    pmPARM1.Value = strClaveTrabajador
                    cmcmd.Parameters.Add(pmPARM1)

                    pmPARM2 = New SqlParameter("@foto", SqlDbType.Image)
                    pmPARM2.Value = myData
                    cmcmd.Parameters.Add(pmPARM2)

                    cmcmd.ExecuteNonQuery()
                    ' The parameters are cleared so the next row can add @CLAVE_TRABAJADOR and
                    ' @foto again without duplicating the names.
                    cmcmd.Parameters.Clear()
                End If
                pbProgreso.PerformStep()
                ' This lets the progress bar repaint while the loop holds the UI thread.
                Application.DoEvents()
            Next

        Catch ex As Exception
            MessageBox.Show("ActualizaImagenes_ : " & ex.Message)
            ' The rethrow lets btnActualizar_Click skip its success message and Dispose.
            Throw
        Finally
            cnCONN.Close()
            If Not cmcmd Is Nothing Then cmcmd.Dispose()
            cnCONN.Dispose()
        End Try
    End Sub

End Class
End Namespace
