' A form for choosing a company by its key and replacing the logo stored for it. On load, it
' creates the helper object, clears the fields and reads the company catalog into dtEMPRESAS. When
' focus leaves the key box, the key is looked up in that table; a match shows the company name and
' its current logo and enables the logo and save buttons. The logo button stores the chosen file's
' path in picLogo.Tag, and save passes the FormatPicture result for that path to InsertLogo.
' lContinua suppresses the lookup while the F4 help is open.
Imports LORVAVEX.PROCNASA
Imports System.Windows.Forms
Imports System.Data.DataTable

Namespace ESPIRIT.CAPTURAS
Public Class NC440010

#Region "Variables Globales"
    Dim mGENERAL As CLS_GENERAL
    Dim dtEMPRESAS As DataTable
    ''' <summary>
    ''' While this is False, LostFocus skips the lookup. F4 and double-click set it False only for
    ''' the duration of the help call, so focus moving to the help window does not validate a
    ''' half-typed key.
    ''' </summary>
    Dim lContinua As Boolean = True

#End Region

#Region "Programa Principal"
  
    Private Sub NC440010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mGENERAL = New CLS_GENERAL
        LimpiaCampos()
        SetCatalogosGenerales()
    End Sub

    Private Sub NC440010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab, so pressing Enter in the key box also fires its LostFocus
        ' lookup.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub txtClaveCompania_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveCompania.KeyDown
        If (e.KeyCode = Keys.F4) Then
            lContinua = False
            ayudaCompanias_()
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
        Try
            If (lContinua) Then
                ' An empty key skips the lookup entirely, leaving the name, logo and buttons as
                ' they were.
                If (txtClaveCompania.Text.Trim <> String.Empty) Then
                    sbpMensaje.Text = ""
                    Dim dtrCompania() As Data.DataRow
                    ' Single quotes are doubled for the filter syntax, so a key O'X becomes
                    ' CLAVE_COMPANIA='O''X'.
                    dtrCompania = dtEMPRESAS.Select("CLAVE_COMPANIA='" + txtClaveCompania.Text.Trim.Replace("'", "''") + "'")
                    If (dtrCompania.Length > 0) Then
                        lblNombreCompania.Text = dtrCompania(0).Item("nombre_compania")
                        picLogo.Image = mGENERAL.GetLogo(txtClaveCompania.Text.Trim, "")
                        ' Clearing Tag means saving needs a newly picked file; the logo just
                        ' loaded is never written back.
                        picLogo.Tag = Nothing
                        picLogo.SizeMode = PictureBoxSizeMode.StretchImage
                        btnLogo.Enabled = True
                        btnGrabar.Enabled = True
                    Else
                        MessageBox.Show("Clave de Empresa no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' An unknown key resets the form and disables the logo and save buttons
                        ' again.
                        LimpiaCampos()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveCompania_LostFocus : " + ex.Message)
        End Try

    End Sub
   
    Private Sub btnLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogo.Click
        ayudaLogo()
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        LimpiaCampos()
    End Sub
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        If (ValidaCampos() = True) Then
            ' Tag holds the chosen file path. It is Nothing until a file is picked, and
            ' LimpiaCampos and loading a company's logo reset it.
            If Not (picLogo.Tag = Nothing) Then
                picLogo.Tag = FormatPicture(picLogo.Tag)
                mGENERAL.InsertLogo(picLogo.Tag, txtClaveCompania.Text.Trim, lblNombreCompania.Text.Trim, "", "")
                MessageBox.Show("El logo de la compañia se ha actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Seleccione un nuevo logo para actualizar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
        ' A modal form is not disposed by Close, so disposal is left to whoever showed it.
        If Not Me.Modal Then Me.Dispose(False)
    End Sub

#End Region

#Region "Subrutinas"
    Private Sub SetCatalogosGenerales()
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompanias
    End Sub
    Private Sub ayudaCompanias_()
        Try
            Dim dtrAyuda As Data.DataRow
            ' The current key text seeds the help. A Nothing result means no row was picked, and
            ' the typed key is kept.
            dtrAyuda = Funciones.ayudaF4x_(dtEMPRESAS, txtClaveCompania.Text.Trim, "Catalogo Empresas", _
                "CLAVE_COMPANIA", "Clave", _
                "nombre_compania", "Nombre", "", "", "", "")
            If Not (dtrAyuda Is Nothing) Then
                txtClaveCompania.Text = Trim(dtrAyuda.Item("CLAVE_COMPANIA"))
                ' Focus returns to the key box so the lookup runs when the user next leaves it,
                ' after lContinua is True again.
                txtClaveCompania.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaCompanias_ : " + ex.Message)
        End Try
    End Sub
    Private Sub ayudaLogo()
        Try
            ofdLogo.AddExtension = True
            ofdLogo.DefaultExt = "jpg"
            ofdLogo.Filter = "Archivo de Imagen (*.jpg,*.bmp,*.gif)|*.jpg;*.bmp;*.gif"
            If ofdLogo.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' Tag is set only after the image loads, so a file that fails to load leaves the
                ' previous path in place.
                picLogo.Image = Image.FromFile(ofdLogo.FileName)
                picLogo.SizeMode = PictureBoxSizeMode.StretchImage
                picLogo.Tag = ofdLogo.FileName
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaLogo : " + ex.Message)
        End Try
    End Sub
#End Region

#Region "Funciones"
    Function ValidaCampos() As Boolean
        If txtClaveCompania.Text = String.Empty Then
            MessageBox.Show("Debe capturar la Clave Compania", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveCompania.Focus()
            ValidaCampos = False
        Else
            ValidaCampos = True
        End If

    End Function

    ''' <summary>
    ''' Restores the initial state. It is used on load, by Aceptar, and when a key is not found.
    ''' </summary>
    Private Sub LimpiaCampos()
        txtClaveCompania.Text = ""
        lblNombreCompania.Text = ""
        picLogo.Image = Nothing
        picLogo.Tag = Nothing
        btnLogo.Enabled = False
        btnGrabar.Enabled = False
        txtClaveCompania.Focus()
    End Sub

#End Region

End Class
End Namespace
