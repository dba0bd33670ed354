' Captures one branch (sucursal) record for a company: Load binds three product combos and an
' employer-registration combo from catalog queries, and when Operacion is "E" it also copies the
' stored row into the controls. Accept checks the key and description, copies every control into a
' new CLS_GENERAL and calls ActualizaSucursales. CreaBitacora writes whatever text is in
' _descripcionBITA, so every caller builds that text first and then calls it. Leaving the key box
' looks for an existing record, and two numeric boxes filter keystrokes through SoloNumeros and
' range-check on exit.
Imports CAPTURAS.Clases
Imports GRIDS.General

Namespace ESPIRIT.CAPTURAS
Public Class NC580011

    Property usuario As String
    ''' <summary>
    ''' Read when the catalogs load, where "E" triggers TomaDatos, and in the audit text, where "A"
    ''' is logged as ALTA and any other value as EDITAR.
    ''' </summary>
    Property Operacion As String
    Property CveEmpresa As String
    Property CveSucursal As String
    ''' <summary>
    ''' Replaced with a fresh instance on each Accept click, so no value carries over between saves.
    ''' </summary>
    Private mSUCURSAL As CLS_GENERAL
    Private dtSUCURSALES As New DataTable()
    Private dtSUCURSALES2 As New DataTable()
    Private dtREGPATRONAL As New DataTable()
    Private dtRECIBONET As New DataTable()
    Private dtAUDITANET As New DataTable()
    Private dtGUARDATA As New DataTable()
    ''' <summary>
    ''' Shared audit text: TomaDatos and btnAceptar_Click fill it, and CreaBitacora trims and stores
    ''' it.
    ''' </summary>
    Dim _descripcionBITA As String

    Private Sub NC580011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim()

            Dim sVER As String
            sVER = "19.12.10.1418"
            ' The fixed version text goes to the status label.
            sbpMensaje.Text = sVER.Trim()

            ' Showing the form before loading lets the Focus call at the end take effect, because
            ' a control only accepts focus once it is visible.
            Me.Show()
            Call SetCatalogosGenerales()

            txtCveSucursal.Focus()

        Catch ex As Exception
            MessageBox.Show("NC580011_Load : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Closes the form without saving anything captured.
    ''' </summary>
    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Both numeric boxes start at "0", so a new record saves zeros unless the user types
    ''' otherwise.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        txtIDProyRn.Text = "0"
        txtComMan.Text = "0"

        dtRECIBONET = CLS_CATALOGOS.GetSatelitesByProductoId("R", 0)
        dtAUDITANET = CLS_CATALOGOS.GetSatelitesByProductoId("A", 0)
        dtGUARDATA = CLS_CATALOGOS.GetSatelitesByProductoId("G", 0)

        cmbReciboNet.DataSource = dtRECIBONET
        cmbReciboNet.DisplayMember = "REFERENCIA"
        cmbReciboNet.ValueMember = "ID"
        ' Assigning index 0 needs each catalog to return at least one row; an empty table makes
        ' the assignment throw, and Load's Try reports it.
        cmbReciboNet.SelectedIndex = 0

        cmbAuditaNet.DataSource = dtAUDITANET
        cmbAuditaNet.DisplayMember = "REFERENCIA"
        cmbAuditaNet.ValueMember = "ID"
        cmbAuditaNet.SelectedIndex = 0

        cmbGuardata.DataSource = dtGUARDATA
        cmbGuardata.DisplayMember = "REFERENCIA"
        cmbGuardata.ValueMember = "ID"
        cmbGuardata.SelectedIndex = 0

        dtREGPATRONAL = CLS_GENERAL.GetCatRegPatronalSuc()
        cmbRegPatronal.DataSource = dtREGPATRONAL
        cmbRegPatronal.DisplayMember = "descripcion"
        cmbRegPatronal.ValueMember = "cve13"
        cmbRegPatronal.SelectedIndex = 0

        ' Edit data is loaded only after every combo is bound, since TomaDatos sets SelectedValue
        ' and SelectedIndex against these lists.
        If Operacion = "E" Then Call TomaDatos()
    End Sub

    Private Sub TomaDatos()
        'Toma datos del registro a editar

        txtCveSucursal.Enabled = False

        ' Loads the branch named by the caller's key. The lookup below takes element (0), so a
        ' missing row throws instead of leaving the form blank.
        dtSUCURSALES = CLS_GENERAL.GetCatSucursales(_cveempresa.ToUpper.Trim, _cvesucursal.ToUpper.Trim)
        Dim Filas2 As DataRow
        Filas2 = dtSUCURSALES.Select("cve16 = '" & _cvesucursal.ToUpper.Trim & "'")(0)
        ' Picks the registration whose cve13 matches the stored txt163; a null gives "", which
        ' matches no entry.
        cmbRegPatronal.SelectedValue = IIf(IsDBNull(Filas2("txt163")) = False, Trim(Filas2("txt163")), "")

        txtCveSucursal.Text = IIf(IsDBNull(Filas2("cve16")) = False, Trim(Filas2("cve16")), "")
        txtDescripcion.Text = IIf(IsDBNull(Filas2("txt12")) = False, Trim(Filas2("txt12")), "")
        txtCalle.Text = IIf(IsDBNull(Filas2("txt318")) = False, Trim(Filas2("txt318")), "")
        txtNumero.Text = IIf(IsDBNull(Filas2("txt389")) = False, Trim(Filas2("txt389")), "")
        txtColonia.Text = IIf(IsDBNull(Filas2("txt317")) = False, Trim(Filas2("txt317")), "")
        txtPoblacion.Text = IIf(IsDBNull(Filas2("txt316")) = False, Trim(Filas2("txt316")), "")
        txtMunicipio.Text = IIf(IsDBNull(Filas2("txt315")) = False, Trim(Filas2("txt315")), "")
        txtEstado.Text = IIf(IsDBNull(Filas2("txt314")) = False, Trim(Filas2("txt314")), "")
        txtCp.Text = IIf(IsDBNull(Filas2("num148")) = False, Trim(Filas2("num148")), "")
        txtTelefono1.Text = IIf(IsDBNull(Filas2("num149")) = False, Trim(Filas2("num149")), "")
        txtTelefono2.Text = IIf(IsDBNull(Filas2("num150")) = False, Trim(Filas2("num150")), "")
        txtTelefono3.Text = IIf(IsDBNull(Filas2("num151")) = False, Trim(Filas2("num151")), "")
        txtNomComercial.Text = IIf(IsDBNull(Filas2("nomcomercial")) = False, Trim(Filas2("nomcomercial")), "")
        txtGerente.Text = IIf(IsDBNull(Filas2("txt13")) = False, Trim(Filas2("txt13")), "")
        txtRepresentante.Text = IIf(IsDBNull(Filas2("representante1")) = False, Trim(Filas2("representante1")), "")
        txtOcupacion.Text = IIf(IsDBNull(Filas2("ocupacion1")) = False, Trim(Filas2("ocupacion1")), "")
        txtRepresentante2.Text = IIf(IsDBNull(Filas2("representante2")) = False, Trim(Filas2("representante2")), "")
        txtOcupacion2.Text = IIf(IsDBNull(Filas2("ocupacion2")) = False, Trim(Filas2("ocupacion2")), "")
        txtCuenta.Text = IIf(IsDBNull(Filas2("num146")) = False, Trim(Filas2("num146")), "")
        txtSubClave.Text = IIf(IsDBNull(Filas2("subclave")) = False, Trim(Filas2("subclave")), "")
        txtSerieTimbrado.Text = IIf(IsDBNull(Filas2("SERIE_TIMBRADO")) = False, Trim(Filas2("SERIE_TIMBRADO")), "")
        ' Numeric fields fall back to "0" rather than "" when the column is null, matching the
        ' defaults set in SetCatalogosGenerales.
        txtIDProyRn.Text = IIf(IsDBNull(Filas2("ID_RECIBONET")) = False, Trim(Filas2("ID_RECIBONET")), "0")
        txtClaveStps.Text = IIf(IsDBNull(Filas2("CLAVE_STPS")) = False, Trim(Filas2("CLAVE_STPS")), "")

        ' The stored values are used as list positions, not ID values, and Accept writes the
        ' positions back the same way. For example, a stored 2 selects the third row of
        ' dtRECIBONET.
        cmbReciboNet.SelectedIndex = IIf(IsDBNull(Filas2("RECIBONET")) = False, Trim(Filas2("RECIBONET")), 0)
        cmbAuditaNet.SelectedIndex = IIf(IsDBNull(Filas2("AUDITANET")) = False, Trim(Filas2("AUDITANET")), 0)
        cmbGuardata.SelectedIndex = IIf(IsDBNull(Filas2("GUARDATA")) = False, Trim(Filas2("GUARDATA")), 0)

        txtComMan.Text = IIf(IsDBNull(Filas2("COMMAN")) = False, Trim(Filas2("COMMAN")), "0")

        ' Opening a record for edit writes its own audit entry, before any save happens.
        _descripcionBITA = "CATALOGO SUCURSALES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA += ", Sucursal: " & txtCveSucursal.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA += ", Comision: " & txtComMan.Text.Trim
        CreaBitacora()


    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        mSUCURSAL = New CLS_GENERAL()

        ' An emptied project box is saved as "0" instead of blank.
        If txtIDProyRn.Text.Trim = String.Empty Then txtIDProyRn.Text = "0"

        If ValidaCapturas() = True Then

            Try
                With mSUCURSAL
                    .CveSucursal = txtCveSucursal.Text.Trim
                    .CveEmpresa = _cveempresa.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Calle = txtCalle.Text.Trim
                    .Colonia = txtColonia.Text.Trim
                    .Poblacion = txtPoblacion.Text.Trim
                    .Municipio = txtMunicipio.Text.Trim
                    .Estado = txtEstado.Text.Trim
                    .Cp = txtCp.Text.Trim
                    .Telefono1 = txtTelefono1.Text.Trim
                    .Telefono2 = txtTelefono2.Text.Trim
                    .Telefono3 = txtTelefono3.Text.Trim
                    .Representante = txtRepresentante.Text.Trim
                    .Ocupacion = txtOcupacion.Text.Trim
                    .Representante2 = txtRepresentante2.Text.Trim
                    .Ocupacion2 = txtOcupacion2.Text.Trim
                    .Numero = txtNumero.Text.Trim
                    .NomComercial = txtNomComercial.Text.Trim
                    .Gerente = txtGerente.Text.Trim
                    .Cuenta = txtCuenta.Text.Trim
                    ' Receives the cve13 value bound as ValueMember, not the displayed
                    ' description.
                    .CveRegPatronal = cmbRegPatronal.SelectedValue()
                    .Usuario = _usuario.Trim
                    .SubCveEmresa = txtSubClave.Text.Trim
                    .Serie_Timbrado = txtSerieTimbrado.Text.Trim
                    .IdProyRn = txtIDProyRn.Text.Trim
                    .CveSTPS = txtClaveStps.Text.Trim
                    ' The combo position is saved, mirroring how TomaDatos restores it.
                    .IdReciboNet = cmbReciboNet.SelectedIndex
                    .IdAuditaNet = cmbAuditaNet.SelectedIndex
                    .IdGuardata = cmbGuardata.SelectedIndex
                    .ComMan = txtComMan.Text.Trim
                End With

                ' The audit entry and the success message run only if this call returns. An
                ' exception skips both and shows the message from the Catch.
                mSUCURSAL.ActualizaSucursales()

                _descripcionBITA = "CATALOGO SUCURSALES, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA += ", Sucursal: " & txtCveSucursal.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA += ", Comision: " & txtComMan.Text.Trim
                ' Text is the REFERENCIA display value, so the log records readable names rather
                ' than positions.
                _descripcionBITA += ", ReciboNet: " & cmbReciboNet.Text.Trim
                _descripcionBITA += ", AuditaNet: " & cmbAuditaNet.Text.Trim
                _descripcionBITA += ", Guardata: " & cmbGuardata.Text.Trim
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs when the key box loses focus. In edit mode the box is disabled and can't take focus, so
    ''' only new keys are checked.
    ''' </summary>
    Private Sub ValidaExiste()
        Dim mCveSucursal As String = txtCveSucursal.Text.Trim

        dtSUCURSALES2 = CLS_GENERAL.GetCatSucursales(_cveempresa.ToUpper.Trim, txtCveSucursal.Text.Trim)
        ' Single quotes are doubled for the filter syntax, so a key O'B becomes 'O''B'. On a match
        ' the box is cleared, and a later Accept then stops at the empty-key check.
        If dtSUCURSALES2.Select("cve16='" & txtCveSucursal.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("La sucursal ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveSucursal.Text = ""
            txtCveSucursal.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Starts as True, and the first empty required field sets False, focuses that box and exits,
    ''' so only one message appears per click.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True

        If txtCveSucursal.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveSucursal.Focus()
            Exit Function
        End If

        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
            Exit Function
        End If
    End Function

    Private Sub txtCveSucursal_LostFocus(sender As Object, e As EventArgs) Handles txtCveSucursal.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim clsBita As New CLS_PARAMETROS()

            ' Keeps at most the first 2000 characters of the text.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            'Datos de la bitacora
            clsBita.Bita_Fecha = Now.Date
            ' The time is stored separately as a 24-hour string, for example 14:05:09.
            clsBita.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            clsBita.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path plus this form's name, so entries can be traced to the
            ' screen that wrote them.
            clsBita.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            clsBita.Bita_Descripcion = _descripcionBITA
            clsBita.Bita_NombrePc = Environ("COMPUTERNAME")
            ' alta en bitacora
            clsBita.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' A logging failure only shows a message and doesn't undo the save that came before
            ' it.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub btnLogo_Click(sender As Object, e As EventArgs) Handles btnLogo.Click
        ' Opens NC440011 modally for this company and branch with operation "S", and disposes it
        ' once the dialog closes.
        Dim fml As New NC440011
        fml.CveEmpresa = _cveempresa.Trim
        fml.CveSucursal = _cvesucursal.Trim
        fml.Operacion = "S"
        fml.ShowDialog()
        fml.Dispose()
    End Sub

    Private Sub txtIDProyRn_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtIDProyRn.KeyPress
        Dim wcar As Short
        wcar = Asc(e.KeyChar)
        ' A zero from SoloNumeros marks the key as handled, which stops the character from
        ' reaching the box.
        wcar = SoloNumeros(wcar, DirectCast(sender, TextBox).Text)
        If wcar = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub txtComMan_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtComMan.KeyPress

        Dim wcar As Short
        wcar = Asc(e.KeyChar)
        wcar = SoloNumeros(wcar, DirectCast(sender, TextBox).Text)
        If wcar = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Backspace (8) always passes. Any other key passes only if its character is a digit or a
    ''' period; everything else returns 0. For example, "7" (55) returns 55, and "a" (97) returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function

    Private Sub txtComMan_LostFocus(sender As Object, e As EventArgs) Handles txtComMan.LostFocus
        If txtComMan.Text.Trim = String.Empty Then txtComMan.Text = "0"
        ' Accepts 0 through 100 inclusive. An out-of-range entry such as 150 only shows the
        ' warning, and the value stays in the box.
        If Not IsNumeric(txtComMan.Text.Trim) OrElse CDbl(txtComMan.Text.Trim) < 0 OrElse CDbl(txtComMan.Text.Trim) > 100 Then
            MessageBox.Show("Comision fuera de rango.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

End Class
End Namespace
