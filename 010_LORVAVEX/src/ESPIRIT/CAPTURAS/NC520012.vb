' Shows and edits four receipt report file paths and a preference flag for one company and payroll
' type, given by CveEmp and CveNom. On load, TomaValoresRecibos reads these settings through
' CLS_PERIODO and fills the text boxes and checkbox. The four browse buttons pick .rpt files
' through one shared open-file dialog, and Aceptar writes all five values back through
' CLS_PERIODO. Both properties must be set before the form loads, because they are trimmed and a
' Nothing value throws.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CAPTURAS
Public Class NC520012


#Region "PROPIEDADES"
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    Private _CveEmp As String
    Public Property CveEmp() As String
        Get
            Return _CveEmp
        End Get
        Set(ByVal value As String)
            _CveEmp = value
        End Set
    End Property

    Private _CveNom As String
    Public Property CveNom() As String
        Get
            Return _CveNom
        End Get
        Set(ByVal value As String)
            _CveNom = value
        End Set
    End Property
#End Region

    Dim DTRecibos As DataTable
    Dim rows() As DataRow

    Dim _RECIBO_ORIGINAL As String
    Dim _RECIBO_COPIA As String
    Dim _RECIBOPEN_ORIGINAL As String
    Dim _RECIBOPEN_COPIA As String

    Private Sub NC520012_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TomaValoresRecibos()
    End Sub

    Private Sub TomaValoresRecibos()
        DTRecibos = CLS_PERIODO.GetRecibosByTipoNomina(_CveEmp.Trim(), _CveNom.Trim())
        ' Only rows with a non-blank RECIBO_ORIGINAL count, and only the first of them is shown;
        ' if none match, the controls keep their designer values.
        rows = DTRecibos.Select("RECIBO_ORIGINAL <> ''")
        If rows.Length > 0 Then

            _RECIBO_ORIGINAL = Trim(rows(0)("RECIBO_ORIGINAL"))
            _RECIBO_COPIA = Trim(rows(0)("RECIBO_COPIA"))
            _RECIBOPEN_ORIGINAL = Trim(rows(0)("RECIBOPEN_ORIGINAL"))
            _RECIBOPEN_COPIA = Trim(rows(0)("RECIBOPEN_COPIA"))

            ' The trimmed value "SI" checks the box and any other value clears it;
            ' btnAceptar_Click saves it back as "SI" or "NO".
            Dim PREFERENCIA As String = Trim(rows(0)("PREFERENCIA"))

            txtOriginal.Text = _RECIBO_ORIGINAL.Trim()
            txtCopia.Text = _RECIBO_COPIA.Trim()
            txtPensionOriginal.Text = _RECIBOPEN_ORIGINAL.Trim()
            txtPensionCopia.Text = _RECIBOPEN_COPIA.Trim()

            chkPreferencia.Checked = IIf(PREFERENCIA = "SI", True, False)

        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control the way Tab does, so the fields can be filled in from
    ''' the keyboard.
    ''' </summary>
    Private Sub NC520012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Me.ProcessTabKey(True)
        End Select
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
        ' Only a modeless form is disposed here; a modal one is left to the code that called
        ' ShowDialog.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        'Notifica y registra el cambio en esta sección
        CLS_PERIODO.ActualizaRecibosByTipoNomina(_CveEmp.Trim(), _CveNom.Trim(), txtOriginal.Text.Trim(), txtCopia.Text.Trim(), txtPensionOriginal.Text.Trim(), txtPensionCopia.Text.Trim(), IIf(chkPreferencia.Checked, "SI", "NO"))
        MessageBox.Show("Registro Actualizado")
    End Sub

    ''' <summary>
    ''' Each of the four browse handlers resets the shared dialog's file name and filter, so nothing
    ''' carries over from another button. The current path seeds the dialog, OK stores the full
    ''' chosen path, and Cancel writes back the trimmed text.
    ''' </summary>
    Private Sub btnPensionOriginal_Click(sender As Object, e As EventArgs) Handles btnPensionOriginal.Click
        Dim strNombre As String = txtPensionOriginal.Text.Trim()
        odAbrirArchivo.FileName = strNombre
        odAbrirArchivo.Filter = "RPT Files (*.rpt)|*.rpt"
        odAbrirArchivo.FilterIndex = 1
        ' Restores the current directory after the dialog closes, so browsing does not change how
        ' relative paths resolve elsewhere.
        odAbrirArchivo.RestoreDirectory = True
        If odAbrirArchivo.ShowDialog() = DialogResult.OK Then
            txtPensionOriginal.Text = odAbrirArchivo.FileName
        Else
            txtPensionOriginal.Text = strNombre
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as btnPensionOriginal_Click, for the pension copy path.
    ''' </summary>
    Private Sub btnPensionCopia_Click(sender As Object, e As EventArgs) Handles btnPensionCopia.Click
        Dim strNombre As String = txtPensionCopia.Text.Trim()
        odAbrirArchivo.FileName = strNombre
        odAbrirArchivo.Filter = "RPT Files (*.rpt)|*.rpt"
        odAbrirArchivo.FilterIndex = 1
        odAbrirArchivo.RestoreDirectory = True
        If odAbrirArchivo.ShowDialog() = DialogResult.OK Then
            txtPensionCopia.Text = odAbrirArchivo.FileName
        Else
            txtPensionCopia.Text = strNombre
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, for the original receipt path.
    ''' </summary>
    Private Sub btnOriginal_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOriginal.Click
        Dim strNombre As String = txtOriginal.Text.Trim()
        odAbrirArchivo.FileName = strNombre
        odAbrirArchivo.Filter = "RPT Files (*.rpt)|*.rpt"
        odAbrirArchivo.FilterIndex = 1
        odAbrirArchivo.RestoreDirectory = True
        If odAbrirArchivo.ShowDialog() = DialogResult.OK Then
            txtOriginal.Text = odAbrirArchivo.FileName
        Else
            txtOriginal.Text = strNombre
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, for the receipt copy path.
    ''' </summary>
    Private Sub btnCopia_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopia.Click
        Dim strNombre As String = txtCopia.Text.Trim()
        odAbrirArchivo.FileName = strNombre
        odAbrirArchivo.Filter = "RPT Files (*.rpt)|*.rpt"
        odAbrirArchivo.FilterIndex = 1
        odAbrirArchivo.RestoreDirectory = True
        If odAbrirArchivo.ShowDialog() = DialogResult.OK Then
            txtCopia.Text = odAbrirArchivo.FileName
        Else
            txtCopia.Text = strNombre
        End If
    End Sub

End Class
End Namespace
