' Lets the user pick a company by key and edit the message printed on its payroll receipts.
' Loading the form clears the fields and reads the company catalog into dtEMPRESAS. Leaving the
' key box looks the key up there, shows the company name, loads the stored message and enables
' saving. F4 or a double-click opens a lookup over the same table, with lContinua cleared so the
' focus change it causes does not validate the box. Saving sends the message, key and name to
' mGENERAL and then clears the form.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Imports LORVAVEX.LIBCLASS

Namespace ESPIRIT.CAPTURAS
Public Class NC490010
    Inherits System.Windows.Forms.Form

    Private mGENERAL As CLS_GENERAL
    Private dtEMPRESAS As DataTable
    Private dtMensajesRecibos As DataTable
    ''' <summary>
    ''' Gate for the key box's LostFocus check: True in normal use, False only while the company
    ''' lookup is open, so leaving the box to show the lookup does not validate a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub NC490010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mGENERAL = New CLS_GENERAL

        ' dtEMPRESAS must be loaded before the user can leave the key box, because the LostFocus
        ' handler filters it directly.
        LimpiaCampos()
        SetCatalogosGenerales()
        txtClaveCompania.Focus()
    End Sub
    Private Sub NC490010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turning Enter into Tab moves focus on, which fires the key box's LostFocus validation
        ' just as Tab does.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub txtClaveCompania_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveCompania.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaCompanias_()
            ' Restored after the lookup returns, so the next time focus leaves the box the chosen
            ' key is validated.
            lContinua = True
        End If
    End Sub
    Private Sub txtClaveCompania_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCompania.DoubleClick
        lContinua = False
        ayudaCompanias_()
        lContinua = True
    End Sub
    Private Sub txtClaveCompania_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCompania.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Empresas"
    End Sub
    Private Sub txtClaveCompania_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCompania.LostFocus
        Dim dr As DataRow()
        Try
            If lContinua = True Then
                If txtClaveCompania.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' Apostrophes are doubled so the filter stays valid: a key A'B becomes
                    ' CLAVE_COMPANIA='A''B'.
                    dr = dtEMPRESAS.Select("CLAVE_COMPANIA='" & txtClaveCompania.Text.Trim.Replace("'", "''") & "'")
                    If dr.Length > 0 Then
                        lblNombreCompania.Text = dr(0).Item("nombre_compania")
                        btnGrabar.Enabled = True

                        ' The message table is fetched again for each company entered, and its
                        ' first matching row supplies the text; if no row matches, dr1(0) raises
                        ' and the Catch below reports it.
                        dtMensajesRecibos = CLS_GENERAL.GetCatalogoMensajeRecibos(txtClaveCompania.Text.Trim)
                        Dim dr1 As DataRow()
                        dr1 = dtMensajesRecibos.Select("CLAVE_COMPANIA='" & txtClaveCompania.Text.Trim.Replace("'", "''") & "'")
                        txtmensaje.Text = Trim(dr1(0).Item("mensaje"))
                        txtmensaje.Focus()
                    Else
                        MessageBox.Show("Clave de Empresa no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' An unknown key clears the name and message and leaves btnGrabar
                        ' disabled.
                        LimpiaCampos()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveCompania_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LimpiaCampos()
    End Sub
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        If ValidaCampos() = True Then
            ' The message is sent as typed, while the key and name are trimmed.
            mGENERAL.UpdateMensajeRecibo(txtmensaje.Text, txtClaveCompania.Text.Trim, lblNombreCompania.Text.Trim)
            MessageBox.Show("El mensaje para los Recibos de Nomina se ha actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            LimpiaCampos()
        End If
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
        ' Close on a form that is not modal releases it; a modal form is only hidden, so it is
        ' left for its caller to dispose.
        If Not Me.Modal Then Me.Dispose(False)
    End Sub

    '*************************************************************************************************
    '*************************************************************************************************
    '*************************************************************************************************
    Private Sub SetCatalogosGenerales()
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompanias()
    End Sub
    Private Sub ayudaCompanias_()
        Dim dr As DataRow
        Try
            ' Returns the row the user picked, or Nothing if none was chosen, in which case the
            ' key box keeps its text.
            dr = Funciones.ayudaF4x_(dtEMPRESAS, txtClaveCompania.Text.Trim, "Catalogo Empresas", "CLAVE_COMPANIA", "Clave", "nombre_compania", "Nombre", "", "", "", "")
            If Not dr Is Nothing Then
                txtClaveCompania.Text = Trim(dr.Item("CLAVE_COMPANIA"))
                txtClaveCompania.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaCompanias_ : " & ex.Message)
        End Try
    End Sub
    '*************************************************************************************************
    '*************************************************************************************************
    '*************************************************************************************************
    Public Function ValidaCampos() As Boolean
        ' Only an empty key is rejected here; btnGrabar is enabled only after a key was found in
        ' dtEMPRESAS.
        If txtClaveCompania.Text = String.Empty Then
            MessageBox.Show("Debe capturar la Clave Compania", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveCompania.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns the form to its starting state: nothing can be saved until a valid key is looked up
    ''' again.
    ''' </summary>
    Private Sub LimpiaCampos()
        txtClaveCompania.Text = ""
        lblNombreCompania.Text = ""
        txtmensaje.Text = ""
        btnGrabar.Enabled = False
        txtClaveCompania.Focus()
    End Sub

    Private Sub txtmensaje_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtmensaje.KeyUp
        Label5.ForeColor = Color.Green
        Label5.Text = "Caracteres Totales: (" & Len(txtmensaje.Text) & ")"
        ' The count shown is the text length after each key release. From 200 to 250 characters it
        ' is red, from 100 to 199 orange, and any other length light salmon, so 150 shows orange
        ' and 260 light salmon.
        If Len(txtmensaje.Text) >= 200 And Len(txtmensaje.Text) <= 250 Then
            Label5.ForeColor = Color.Red
        ElseIf Len(txtmensaje.Text) >= 100 And Len(txtmensaje.Text) <= 199 Then
            Label5.ForeColor = Color.Orange
        Else
            Label5.ForeColor = Color.LightSalmon
        End If
    End Sub
End Class
End Namespace
