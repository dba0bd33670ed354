' Shows and replaces the stored logo of either a company or one of its branches, depending on the
' Operacion value. The caller sets Operacion, CveEmpresa and CveSucursal before the form loads. On
' load, SetCatalogosGenerales looks the key up in the user's catalog, shows its name and current
' logo, and enables the buttons. btnLogo lets the user pick an image file and keeps its path in
' picLogo.Tag. btnGrabar sends that path, after FormatPicture, to InsertLogo along with the keys
' and names, and a Tag of Nothing means no new image was chosen.
Imports Proyecto_Base.clsGeneral.clsDbase

Namespace ESPIRIT.CAPTURAS
Public Class NC440011
    Dim mGENERAL As CLS_GENERAL
    Private dtEMPRESAS As DataTable
    Private dtSUCURSALES As DataTable
    Dim lContinua As Boolean = True
    Private _CveEmpresa As String
    Private _DesEmpresa As String
    Private _CveSucursal As String
    Private _DesSucursal As String
    Private _Operacion As String
    Private _titulo As String
    ''' <summary>
    ''' "E" selects company mode and "S" selects branch mode. Any other value shows the "Sucursal"
    ''' title but loads no catalog data.
    ''' </summary>
    Public Property Operacion() As String
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As String)
            _Operacion = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form loads, because Load trims it outside any Try block. CveSucursal
    ''' is likewise trimmed during loading in both modes.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property CveSucursal() As String
        Get
            Return _CveSucursal
        End Get
        Set(ByVal Value As String)
            _CveSucursal = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Code "
    Private Sub NC440011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any value other than "E" yields "Sucursal". The result feeds both the label and the
        ' confirmation message after saving.
        _titulo = IIf(_Operacion = "E", "Empresa", "Sucursal")
        Label1.Text = "Logo " + _titulo.Trim()
        mGENERAL = New CLS_GENERAL()
        ' Clearing first means a failed lookup later leaves an empty picture and no pending file
        ' for btnGrabar.
        Call LimpiaCampos()
        SetCatalogosGenerales()
    End Sub
    Private Sub SetCatalogosGenerales()
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
        ' The company name is resolved once here because both modes and the save call use
        ' _DesEmpresa. It stays empty when the company is not in the user's profile catalog.
        Dim aFilas() As DataRow = dtEMPRESAS.Select("CLAVE_COMPANIA='" & _CveEmpresa.Trim() & "'")
        If aFilas.Length > 0 Then
            _DesEmpresa = aFilas(0)("nombre_compania")
        Else
            _DesEmpresa = ""
        End If
        Try
            If _Operacion = "E" Then
                Label2.Text = "Empresa : "
                txtClaveCompania.Text = _CveEmpresa.Trim()
                If lContinua Then
                    If Not txtClaveCompania.Text.Trim() = String.Empty Then
                        sbpMensaje.Text = ""
                        aFilas = dtEMPRESAS.Select("CLAVE_COMPANIA='" & _CveEmpresa.Trim() & "'")
                        If aFilas.Length > 0 Then
                            lblNombreCompania.Text = _DesEmpresa.Trim()
                            _DesSucursal = ""
                            ' In company mode the branch name is blanked but the current branch
                            ' key is still passed to GetLogo.
                            picLogo.Image = mGENERAL.GetLogo(_CveEmpresa.Trim(), _CveSucursal.Trim())
                            picLogo.SizeMode = PictureBoxSizeMode.StretchImage
                            btnLogo.Enabled = True
                            btnGrabar.Enabled = True
                        Else
                            LimpiaCampos()
                        End If
                    End If
                End If
            End If
            If _Operacion = "S" Then
                Label2.Text = "Sucursal : "
                ' The branch catalog is reloaded for the chosen company each time, with "N" as the
                ' third argument.
                dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesOpcionalByGrupoPfl(gUSUARIO.Login.Trim(), _CveEmpresa.Trim(), "N")
                txtClaveCompania.Text = _CveSucursal.Trim()
                If lContinua Then
                    If Not txtClaveCompania.Text.Trim() = String.Empty Then
                        sbpMensaje.Text = ""
                        ' A branch matches only when both the company and the branch key agree, so
                        ' the same branch key under another company is not found.
                        aFilas = dtSUCURSALES.Select("CLAVE_COMPANIA='" & _CveEmpresa.Trim() & "' AND CLAVE_SUCURSAL ='" & _CveSucursal.Trim() & "'")
                        If aFilas.Length > 0 Then
                            _DesSucursal = aFilas(0)("nombre_sucursal")
                            lblNombreCompania.Text = _DesSucursal.Trim()
                            picLogo.Image = mGENERAL.GetLogo(_CveEmpresa.Trim(), _CveSucursal.Trim())
                            picLogo.SizeMode = PictureBoxSizeMode.StretchImage
                            btnLogo.Enabled = True
                            btnGrabar.Enabled = True
                        Else
                            ' An unknown key only clears the picture and Tag, and the buttons keep
                            ' whatever state they already had.
                            LimpiaCampos()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub
    Private Sub NC440011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub
    Private Sub btnLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogo.Click
        ayudaLogo()
    End Sub
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        If ValidaCampos() Then
            ' Tag is filled only by ayudaLogo after a file is chosen, so the stored logo shown at
            ' load does not count as a new one.
            If Not picLogo.Tag = Nothing Then
                ' Tag is overwritten with FormatPicture's result, and that value is what
                ' InsertLogo receives.
                picLogo.Tag = FormatPicture(picLogo.Tag)
                mGENERAL.InsertLogo(picLogo.Tag, _CveEmpresa.Trim(), _DesEmpresa.Trim, _CveSucursal.Trim(), _DesSucursal.Trim())
                MessageBox.Show("El logo de la " & _titulo.Trim() & " se ha actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Seleccione un nuevo logo para actualizar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
        ' A modeless form is additionally disposed after closing.
        If Not Me.Modal Then Me.Dispose(False)
    End Sub
    Private Sub ayudaLogo()
        Try
            With ofdLogo
                .AddExtension = True
                .DefaultExt = "jpg"
                .Filter = "Archivo de Imagen (*.jpg,*.bmp,*.gif)|*.jpg;*.bmp;*.gif"
            End With
            If ofdLogo.ShowDialog(Me) = DialogResult.OK Then
                ' Image.FromFile keeps the chosen file open for as long as the image is in use.
                picLogo.Image = Image.FromFile(ofdLogo.FileName)
                picLogo.SizeMode = PictureBoxSizeMode.StretchImage
                ' The path, not the image, is what btnGrabar later saves.
                picLogo.Tag = ofdLogo.FileName
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaLogo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Always returns True, so saving depends only on the Tag check.
    ''' </summary>
    Function ValidaCampos() As Boolean
        '---------------------------------------------------------------------------------------
        ' Procedimiento : ValidaCampos
        ' Purpose   : esta función determina si el usuario ha capturado la información esperada
        '---------------------------------------------------------------------------------------
        '
        ValidaCampos = True
    End Function
    Private Sub LimpiaCampos()
        picLogo.Image = Nothing
        ' Resetting Tag makes btnGrabar treat the form as having no new logo.
        picLogo.Tag = Nothing
    End Sub
#End Region
End Class
End Namespace
