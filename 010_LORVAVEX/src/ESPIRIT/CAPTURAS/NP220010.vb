' Lets a user unlock a worker's record for a chosen company and origin, then writes a user-log
' entry. FiltraTrab loads the workers that can be unlocked into dtTRABAJADORES and keeps the
' company key in _filtroCveEmpresa. The key box checks typed keys against that table, and the F4
' or double-click lookup picks from it; the unlock button then reuses both. lContinua turns off
' key checking while the lookup is open. lContinua2 stays False until loading ends, so combo
' changes made during setup do not reload the list.
Imports LORVAVEX.ESPIRIT.CAPTURAS
Imports LORVAVEX.PROCNASA
Imports Procnasa.VB.Utilitarios
Imports LORVAVEX.ESPIRIT.FUNCIONESTRABAJADORES_NP

Namespace ESPIRIT.CAPTURAS
Partial Public Class NP220010

    ''' <summary>
    ''' Unlockable workers for the current company and origin, replaced on every FiltraTrab call
    ''' that has a company selected.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' False only while the lookup runs, so focus moving to the lookup does not check an incomplete
    ''' key.
    ''' </summary>
    Dim lContinua As Boolean = True
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Company key captured by FiltraTrab and reused by the unlock call, so it always matches the
    ''' loaded list.
    ''' </summary>
    Dim _filtroCveEmpresa As String
    Dim _descripcionBITA As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NP220010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sVersion As String
        Dim dFechaActualizacion As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
        sVersion = "19.11.11.1652"
        sbpMensaje.Text = sVersion.Trim
        ' Binds the companies and runs a first filter; the combo change handlers do nothing yet
        ' because lContinua2 is still False.
        SetCatalogoTrabajadores_()
        cmbOrigen.SelectedIndex = 0
        ' Filters again now that origin index 0 is set, so the list matches the origin shown.
        FiltraTrab()
        lblNombre.Text = ""
        lblUltUsuario.Text = ""
        txtClave.Text = ""
        btnGrabar.Enabled = False
        lContinua2 = True
    End Sub

    Private Sub NP220010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus forward as Tab would, which also triggers the key check on leaving
            ' txtClave.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            ' Skips the check while the lookup has focus; the lookup fills the fields itself.
            If lContinua = True Then
                staBar.Panels(1).Text = ""
                If txtClave.Text.Trim <> String.Empty Then
                    Dim DRsEncontrados() As DataRow
                    Dim RowEncontrada As DataRow
                    ' Single quotes are doubled so the key stays inside the filter literal, e.g.
                    ' O'NEIL becomes CLAVE_TRABAJADOR='O''NEIL'. Only the first match is used.
                    DRsEncontrados = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim.Replace("'", "''") & "'")
                    If DRsEncontrados.Length > 0 Then
                        RowEncontrada = DRsEncontrados(0)
                        txtClave.Text = Trim(RowEncontrada("CLAVE_TRABAJADOR"))
                        lblNombre.Text = Trim(RowEncontrada("nombre_completo"))
                        lblUltUsuario.Text = "Ultimo usuario : " & Trim(RowEncontrada("USUARIO")) & "     Opcion : " & Trim(RowEncontrada("OPCION"))
                        btnGrabar.Enabled = True
                    Else
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        btnGrabar.Enabled = False
                        txtClave.Enabled = True
                        txtClave.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    '
    'Rutina de Grabar/Desbloquear 
    '
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' Origin index 0 maps to "A"; any other index, including -1 for no selection, maps to "F".
        Dim _Origen As String = IIf(cmbOrigen.SelectedIndex = 0, "A", "F")
        Try
            If txtClave.Text.Trim <> "" Then
                Dim result As DialogResult
                ' Button2 makes No the default, so pressing Enter does not unlock.
                result = MessageBox.Show("Seguro desea desbloquear registro del Trabajador " & txtClave.Text.Trim & " " & lblNombre.Text & " ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                If _
                    result = DialogResult.Yes Then

                    Dim dtElimina As DataTable
                    ' Uses the company key and origin from the last filter, together with the key
                    ' currently in the box.
                    dtElimina = CLS_TRABAJADOR.DesbloqueoRegistro(_filtroCveEmpresa.Trim, txtClave.Text.Trim, _Origen.Trim)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    _descripcionBITA = "DESBLOQUEO TRABAJADOR"
                    _descripcionBITA &= "Origen: " & cmbOrigen.Text.Trim
                    _descripcionBITA &= ", Clave Empresa: " & _filtroCveEmpresa.Trim
                    _descripcionBITA &= ", Clave Trabajador: " & txtClave.Text.Trim

                    ' The log entry is written after the unlock call returns, and the list is then
                    ' reloaded for the same company and origin; FiltraTrab also clears the fields
                    ' and disables the button.
                    CreaBitacora()
                    filtraporempresa()

                    Cursor.Current = Cursors.Default
                    MessageBox.Show("Registro Desbloqueado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtClave.Text = ""
                    lblNombre.Text = ""
                    lblUltUsuario.Text = ""
                    btnGrabar.Enabled = False
                    txtClave.Focus()
                End If
            Else
                MessageBox.Show("Especifique Clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtClave.Text = ""
                lblNombre.Text = ""
                txtClave.Focus()
            End If

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Private Sub btnAyuda_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub
    Private Sub SetCatalogoTrabajadores_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' If the user has no companies, the inputs are disabled and no worker list is loaded.
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            filtraporempresa()
        Else
            HabilitaDesa(False)
        End If
    End Sub
    Private Sub ayudaTrabajadores_()
        Try
            Dim RowCatalogo As DataRow
            ' Opens a lookup over the current worker table showing key and name columns; if it
            ' returns Nothing, the fields stay as they were.
            RowCatalogo = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not RowCatalogo Is Nothing Then
                txtClave.Text = Trim(RowCatalogo("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(RowCatalogo("nombre_completo"))
                lblUltUsuario.Text = "Ultimo usuario : " & Trim(RowCatalogo("USUARIO")) & "     Opcion : " & Trim(RowCatalogo("OPCION"))
                btnGrabar.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    Private Sub filtraporempresa()
        FiltraTrab()
    End Sub
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the change made while binding during Load.
        If lContinua2 Then
            filtraporempresa()
        End If
    End Sub
    ''' <summary>
    ''' Turns the company combo, key box and unlock button on or off together.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        txtClave.Enabled = Valor
        btnGrabar.Enabled = Valor
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim oParam As New CLS_PARAMETROS
            ' Mid is 1-based, so this keeps at most the first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            oParam.Bita_Fecha = Now.Date
            ' 24-hour time, e.g. 14:05:09.
            oParam.Bita_Hora = Format(DateTime.Now(), "HH:mm:ss")
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            oParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oParam.Bita_Descripcion = _descripcionBITA
            ' Machine name taken from the COMPUTERNAME environment variable.
            oParam.Bita_NombrePc = Environ("COMPUTERNAME")
            oParam.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message())
        End Try
    End Sub

    Private Sub cmbOrigen_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOrigen.SelectedIndexChanged

        If lContinua2 Then
            FiltraTrab()
        End If
    End Sub

    Private Sub FiltraTrab()
        ' Same origin mapping as the unlock button: index 0 gives "A", otherwise "F".
        Dim _Origen As String = IIf(cmbOrigen.SelectedIndex = 0, "A", "F")
        txtClave.Text = ""
        lblNombre.Text = ""
        lblUltUsuario.Text = ""
        btnGrabar.Enabled = False
        _filtroCveEmpresa = cmbEmpresa.SelectedValue
        ' With no company selected, the previous worker table is kept, but the fields are still
        ' cleared.
        If _filtroCveEmpresa Is Nothing Then Exit Sub
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresDesbloqueo(_filtroCveEmpresa.Trim, _Origen.Trim)
    End Sub
End Class
End Namespace
