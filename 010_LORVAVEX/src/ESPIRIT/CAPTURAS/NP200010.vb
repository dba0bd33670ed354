' Windows Forms screen that permanently deletes a worker's records within a company chosen from
' those the logged-in user's profile allows. On load the company combo is bound and the worker
' table for the selected company is cached in dtTRABAJADORES; changing company reloads it. A typed
' worker key is checked against that cached table when the key box loses focus, except while the
' F4 or double-click lookup is open. The delete button reads the worker's affected-data flags,
' asks for one or two confirmations, deletes, writes an audit-log entry and reloads the worker
' table.
Namespace ESPIRIT.CAPTURAS
Public Class NP200010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Dim dtTRABAJADORES As DataTable
    Dim dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Cleared while the lookup dialog is open, because the dialog takes focus and raises
    ''' txtClave.LostFocus, which must not validate a half-entered key.
    ''' </summary>
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until Load ends, so SelectedIndexChanged raised by binding and preselecting the
    ''' combo does not reload workers or clear the fields.
    ''' </summary>
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Company key that dtTRABAJADORES was loaded for; the delete check, the deletion and the audit
    ''' text all use it.
    ''' </summary>
    Private _filtroCveEmpresa As String
    ''' <summary>
    ''' Audit text built by the delete handler and written by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String

    Private Sub NP200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must run before lContinua2 is set, so the combo binding happens while change events are
        ' still ignored.
        SetCatalogoTrabajadores_()
        lblNombre.Text = ""
        txtClave.Text = ""
        lContinua2 = True

    End Sub

#Region "Teclas_Function"
    Private Sub NP200010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Enter moves focus like Tab, which in turn fires txtClave.LostFocus validation.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub
#End Region

    Private Sub NP200010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

#Region "Control Clave Trabajador"

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub
    Private Sub txtClave_KeyDown(ByVal sender As Object,
                   ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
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
        Try
            If lContinua Then
                staBar.Panels(1).Text = ""
                If txtClave.Text.Trim <> String.Empty Then
                    Dim drSeleccion As DataRow
                    ' Doubling single quotes keeps the Select filter well formed, e.g. key O'X
                    ' becomes CLAVE_TRABAJADOR='O''X'.
                    Dim drDatos() As DataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim.Replace("'", "''") & "'")
                    If drDatos.Length > 0 Then
                        drSeleccion = drDatos(0)
                        txtClave.Text = Trim(drSeleccion("CLAVE_TRABAJADOR"))
                        lblNombre.Text = "(" & Trim(drSeleccion("nombre_completo")) & ")"
                    Else
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Returns focus to the box so the user corrects the unknown key.
                        txtClave.Enabled = True : txtClave.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Wired to btnGrabar. Needs a key; the worker's name shown in the prompt comes from lblNombre
    ''' as filled by validation.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If txtClave.Text.Trim <> String.Empty Then
                Dim Borrar As Boolean = False
                ' The result's first row carries two Boolean flags, Acumulado and Nomina, used to
                ' pick the warning below.
                Dim dt As DataTable = CLS_GENERAL.ValidaTrabBorradoFisico(_filtroCveEmpresa.Trim, txtClave.Text.Trim)
                Dim tieneAcumuladosAfectados As Boolean = dt.Rows(0)("Acumulado")
                Dim tieneNominaAfectada As Boolean = dt.Rows(0)("Nomina")
                ' The four flag combinations are handled separately: each mix with a flag set
                ' shows its own Yes/No warning defaulting to No, and only when neither is set does
                ' deletion proceed without a warning.
                If tieneAcumuladosAfectados And tieneNominaAfectada Then
                    If MessageBox.Show("El trabajador tiene Acumulados y Nomina Actual afectados ... Desea Continuar ? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        Borrar = True
                    End If
                End If
                If tieneAcumuladosAfectados And Not tieneNominaAfectada Then
                    If MessageBox.Show("El trabajador solo tiene Acumulados afectados ... Desea Continuar ? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        Borrar = True
                    End If
                End If
                If Not tieneAcumuladosAfectados And tieneNominaAfectada Then
                    If MessageBox.Show("El trabajador solo tiene Nomina Actual afectada ... Desea Continuar ? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        Borrar = True
                    End If
                End If

                If Not tieneAcumuladosAfectados And Not tieneNominaAfectada Then
                    Borrar = True
                End If

                ' A second, final confirmation is asked in every case that passed the first step.
                If Borrar Then
                    If MessageBox.Show("Seguro desea eliminar todo registro del Trabajador " & txtClave.Text.Trim & " " & lblNombre.Text & " ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        Cursor.Current = Cursors.WaitCursor
                        Dim item As New CLS_TRABAJADOR With {
                            .Clave = txtClave.Text.Trim,
                            .ClaveCompania = _filtroCveEmpresa.Trim
                        }

                        item.BorradoFisico()

                        ' Example result: "BORRADO FISICO DE TRABAJADOR, Clave Empresa: 01, Clave
                        ' Trabajador: 123, Acumulados: SI, Nomina: NO, Usuario: ..." followed by
                        ' the login.
                        _descripcionBITA = "BORRADO FISICO DE TRABAJADOR"

                        _descripcionBITA &= ", Clave Empresa: " & _filtroCveEmpresa.Trim
                        _descripcionBITA &= ", Clave Trabajador: " & txtClave.Text.Trim
                        _descripcionBITA &= ", Acumulados: " & IIf(tieneAcumuladosAfectados, "SI", "NO")
                        _descripcionBITA &= ", Nomina: " & IIf(tieneNominaAfectada, "SI", "NO")
                        _descripcionBITA &= ", Usuario: " & gUSUARIO.Login.Trim

                        CreaBitacora()


                        ' Reloads the cached workers so the deleted key no longer validates or
                        ' shows in the lookup.
                        Call filtraporempresa()
                        Cursor.Current = Cursors.Default
                        MessageBox.Show("Registro de Trabajador " & txtClave.Text.Trim & " ha sido Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        txtClave.Text = ""
                        lblNombre.Text = ""
                        txtClave.Focus()

                    End If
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
            ' Restores the cursor even when the deletion or the check throws.
            Cursor.Current = Cursors.Default
        End Try
    End Sub
#End Region


    Private Sub btnAyuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Loads the companies for the user's login; when none come back, the combo, key box and delete
    ''' button are disabled so nothing can be deleted.
    ''' </summary>
    Private Sub SetCatalogoTrabajadores_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' The SelectedIndexChanged this raises is skipped during load, so the worker table is
            ' loaded by the explicit call below.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            Call filtraporempresa()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    ''' <summary>
    ''' Lookup listing name and key; a chosen row fills both the key and the bracketed name. A
    ''' Nothing result is treated as no selection.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try
            Dim drSeleccion As DataRow
            drSeleccion = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If drSeleccion IsNot Nothing Then
                txtClave.Text = Trim(drSeleccion("CLAVE_TRABAJADOR"))
                lblNombre.Text = "(" & Trim(drSeleccion("nombre_completo")) & ")"
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Lookup by name, paternal and maternal surname columns; it writes the name label without
    ''' brackets.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre2_()
        Try
            Dim drSeleccion As DataRow
            drSeleccion = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")
            If drSeleccion IsNot Nothing Then
                txtClave.Text = Trim(drSeleccion("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(drSeleccion("nombre_completo"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets only the key; the name label is filled when the box next loses focus with lContinua
    ''' back to True.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim drSeleccion As DataRow
            drSeleccion = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If drSeleccion IsNot Nothing Then
                txtClave.Text = Trim(drSeleccion("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' SelectedValue is the CLAVE_COMPANIA column because of the combo's ValueMember.
    ''' </summary>
    Private Sub filtraporempresa()
        _filtroCveEmpresa = cmbEmpresa.SelectedValue
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(_filtroCveEmpresa.Trim)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Changing company invalidates any entered worker, so key and name are cleared after the
        ' reload.
        If lContinua2 Then
            Call filtraporempresa()
            txtClave.Text = ""
            lblNombre.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Enables or disables together the three controls needed to choose and delete a worker.
    ''' </summary>
    Private Sub HabilitaDesa(Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        txtClave.Enabled = Valor
        btnGrabar.Enabled = Valor
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim bitacora As New CLS_PARAMETROS
            ' Keeps the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            bitacora.Bita_Fecha = Now.Date
            ' 24-hour time, e.g. 14:05:09.
            bitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            bitacora.Bita_Usuario = gUSUARIO.Login.Trim
            bitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            bitacora.Bita_Descripcion = _descripcionBITA
            ' Reads the COMPUTERNAME environment variable.
            bitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            bitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the caller still reports the deletion as done.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
