' Windows form that deletes every payroll row of one worker after a confirmation. The user picks
' the worker by typing a key, or by choosing from a name lookup opened with F4 or a double-click.
' The worker catalog is read once at load into dtTRABAJADORES. When the key box loses focus, the
' key is checked against that cached table and the worker's full name is shown. lContinua turns
' this check off while the lookup is open. The delete button confirms the choice, calls BajarBase_
' to run a parameterized DELETE, and then clears the fields.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Public Class EliminaNomina

    ''' <summary>
    ''' Cached catalog of all workers. Key checks and the lookup read only this table, so a worker
    ''' added after the form opened is not found here.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Set to False while the name lookup is open, so that the key box losing focus to the lookup
    ''' window does not validate a half-typed key.
    ''' </summary>
    Dim lContinua As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub EliminaNomina_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Must run before any focus event reads dtTRABAJADORES.
        SetCatalogoTrabajadores_()

        lblNombre.Text = ""
        txtClave.Text = ""

    End Sub

    Private Sub EliminaNomina_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus on like Tab, which fires the key box's LostFocus check.
            Me.ProcessTabKey(True)
        End If

    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown

        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If

    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus

        Dim oRow As DataRow
        Dim oRows() As DataRow

        Try

            ' Skipped while the lookup runs; the key is then set from the chosen catalog row.
            If lContinua Then

                staBar.Panels(1).Text = ""

                If Not txtClave.Text.Trim = String.Empty Then
                    ' Exact match on the trimmed key, so " 00123 " is looked up as '00123'.
                    oRows = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'")

                    If oRows.Length > 0 Then
                        oRow = oRows(0)

                        ' Rewrites the key from the catalog row, dropping any padding stored with
                        ' it.
                        txtClave.Text = Trim(oRow.Item("CLAVE_TRABAJADOR"))
                        lblNombre.Text = "(" & Trim(oRow.Item("nombre_completo")) & ")"

                    Else
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' Focus goes back to the key box so the user can correct an unknown key.
                        txtClave.Enabled = True
                        txtClave.Focus()
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Try
            If Not txtClave.Text.Trim = String.Empty Then

                ' Button2 (No) is the default, so pressing Enter on this dialog does not delete.
                If MessageBox.Show("Seguro desea eliminar todo registro de la NOMINA del Trabajador " & txtClave.Text.Trim & " " & lblNombre.Text + " ?",
                              "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                    Cursor.Current = Cursors.WaitCursor

                    ' BajarBase_ reads txtClave at run time, so the fields are cleared only after
                    ' it returns. If it throws, control jumps to Catch and the entries are kept.
                    Call BajarBase_()

                    Cursor.Current = Cursors.Default

                    MessageBox.Show("Registro de NOMINA del Trabajador " & txtClave.Text.Trim & " ha sido Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtClave.Text = ""
                    lblNombre.Text = ""
                    txtClave.Focus()

                End If

            Else
                MessageBox.Show("Especifique Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtClave.Text = ""
                lblNombre.Text = ""
                txtClave.Focus()
            End If

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        Finally
            ' Restores the cursor even when the delete throws.
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogoTrabajadores_()

        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodos()

    End Sub

    Private Sub ayudaTrabajadoresByNombre_()

        Try

            Dim Row As DataRow

            ' Shows the catalog by name and key. A Nothing result means no row came back, and the
            ' key is left unchanged.
            Row = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores",
                                                "nombre_completo", "Nombre",
                                                "CLAVE_TRABAJADOR", "Clave",
                                                "", "", "", "")

            If Not Row Is Nothing Then
                txtClave.Text = Trim(Row.Item("CLAVE_TRABAJADOR"))
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try

    End Sub

    Private Sub BajarBase_()
        ' Baja Nomina del Trabajador

        Dim connection As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim cdmSP As New SqlClient.SqlCommand

        Try
        connection.Open()

        Dim strSql As String

        cdmSP.Connection = connection
        ' Timeout in seconds.
        cdmSP.CommandTimeout = 500
        cdmSP.CommandType = CommandType.Text

        ' Removes every row for the key. If no row matches, nothing happens and no error is
        ' raised.
        strSql = "DELETE FROM dbTRABNOMI_ACT where CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR "
        cdmSP.CommandText = strSql
        cdmSP.Parameters.AddWithValue("@CLAVE_TRABAJADOR", txtClave.Text.Trim)
        Dim sResultado As String = cdmSP.ExecuteScalar()

        Finally
        ' Runs on success and on failure; a failure still reaches btnBorrar_Click's Catch.
        connection.Close()
        cdmSP.Dispose()
        connection.Dispose()
        End Try

    End Sub

End Class
End Namespace
