' Windows form for creating or editing one department record of a company. The caller sets
' CveEmpresa, usuario, Operacion and, for editing, cveDepto before the form loads, because
' SetCatalogosGenerales and TomaDatos read them. On load it fills the cost center, division,
' supervisor and category combos from catalog queries, and when Operacion is "E" it copies the
' stored department row into the controls and writes an audit entry. Accepting validates the key
' and description, copies the controls into a CLS_GENERAL instance, calls ActualizaDepartamentos
' and writes a second audit entry through CreaBitacora.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CORE

#End Region

Namespace ESPIRIT.CAPTURAS
Public Class NC610011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the rows fetched for the department being edited; the duplicate-key check fills
    ''' dtDEPARTAMENTOS2 instead, so that check leaves this lookup untouched.
    ''' </summary>
    Private dtDEPARTAMENTOS As New DataTable
    Private dtDEPARTAMENTOS2 As New DataTable
    Private dtCENTROSCOSTO As New DataTable
    Private dtSUPERVISORES As New DataTable
    Private dtDIVISIONES As New DataTable
    Private dtCATEGORIADEPTO As New DataTable
    ''' <summary>
    ''' "E" makes the load fill the controls from an existing record; in the audit text "A" is
    ''' labelled ALTA and any other value EDITAR.
    ''' </summary>
    Private _operacion As String
    Private _usuario As String 'Clave del usuario
    Private _cveempresa As String 'clave de la empresa
    Private _cveDepto As String ' clave del departamento

    Private mCENTROCOSTO As CLS_GENERAL
    ''' <summary>
    ''' Supervisor key read from the stored record, sent as ClaveAnterior on save; it stays empty
    ''' for a new record.
    ''' </summary>
    Private _JefeAnterior As String
    ''' <summary>
    ''' Audit text built by TomaDatos and btnAceptar_Click, then truncated and written by
    ''' CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String


    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Public Property cveDepto() As String
        Get
            Return _cveDepto
        End Get
        Set(ByVal Value As String)
            _cveDepto = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Me.Show runs before the catalogs load, so the window is already visible during the queries;
    ''' exceptions from SetCatalogosGenerales or TomaDatos are reported here instead of propagating.
    ''' </summary>
    Private Sub NC610011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            Call SetCatalogosGenerales()
            txtcveDepto.Focus()
        Catch ex As Exception
            MessageBox.Show("NC610011_Load : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A modal caller receives Cancel; a modeless instance is disposed explicitly after closing.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Cost center and category are bound without a row check, while divisions and supervisors fall
    ''' back to a disabled, unbound combo when the query returns Nothing or no rows. With no
    ''' divisions the accept button is disabled too. All binding finishes before TomaDatos, which
    ''' sets SelectedValue on these combos.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtCENTROSCOSTO = CLS_GENERAL.GetCatDeptosCCostos(_cveempresa.ToUpper.Trim)

        With cmbCentroCosto

            .DataSource = dtCENTROSCOSTO
            .DisplayMember = "descripcion"
            .ValueMember = "cve1"
            .SelectedIndex = 0
        End With
        dtDIVISIONES = CLS_GENERAL.GetCatDivisiones(CveEmpresa.Trim, "")

        If Not dtDIVISIONES Is Nothing AndAlso dtDIVISIONES.Rows.Count > 0 Then
            cmbDivision.DataSource = dtDIVISIONES
            cmbDivision.DisplayMember = "DESCRIPCION"
            cmbDivision.ValueMember = "CLAVE"
            cmbDivision.SelectedIndex = 0
        Else
            cmbDivision.DataSource = Nothing
            cmbDivision.Enabled = False
            btnAceptar.Enabled = False
        End If

        dtSUPERVISORES = CLS_CATALOGOS.GetRelojSupervisores(_cveempresa.ToUpper.Trim)
        dtCATEGORIADEPTO = CLS_GENERAL.GetCatCategoriaDepto("", 0)
        CmbCategoriaDepto.DataSource = dtCATEGORIADEPTO
        CmbCategoriaDepto.DisplayMember = "DESCRIPCION"
        CmbCategoriaDepto.ValueMember = "CLAVE_CAT"
        ' "00" is the default category, the same value TomaDatos uses when the stored category is
        ' null.
        CmbCategoriaDepto.SelectedValue = "00"

        If Not dtSUPERVISORES Is Nothing AndAlso dtSUPERVISORES.Rows.Count > 0 Then
            With cmbSupervisores
                .DataSource = dtSUPERVISORES
                .DisplayMember = "Nombre"
                .ValueMember = "clave_trabajador"
                ' Preselects the supervisor whose clave_trabajador is "9".
                .SelectedValue = "9"
            End With
        Else
            cmbSupervisores.DataSource = Nothing
            cmbSupervisores.Enabled = False
            ' Without supervisors the relation box is unchecked and locked, so a save sends
            ' AplicaRel "N".
            chkAplicaRel.Enabled = False
            chkAplicaRel.Checked = False
        End If
        ' Reset here so a new record sends an empty ClaveAnterior; TomaDatos overwrites it when
        ' editing.
        _JefeAnterior = ""

        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub
    ''' <summary>
    ''' Locks the key field, fetches the company's departments filtered by the key, and takes the
    ''' first row whose cve3 equals it; Select(...)(0) throws when no row matches, and the Load
    ''' handler reports that.
    ''' </summary>
    Private Sub TomaDatos()
        txtcveDepto.Enabled = False
        dtDEPARTAMENTOS = CLS_GENERAL.GetCatDepartamentos(_cveempresa.ToUpper.Trim, _cveDepto.ToUpper.Trim)

        ' Single quotes are doubled so a key such as O'X stays a valid literal in the DataTable
        ' filter expression.
        Dim row As DataRow = dtDEPARTAMENTOS.Select("cve3 = '" + _cveDepto.ToUpper.Trim.Replace("'", "''") + "'")(0)
        Dim Jefe As String

        ' Each field falls back to "" on DBNull, except the factor ("0") and the category ("00").
        txtcveDepto.Text = If(Not IsDBNull(row("cve3")), Trim(row.Item("cve3")), "")
        txtDescripcion.Text = If(Not IsDBNull(row("txt2")), Trim(row.Item("txt2")), "")
        txtCuenta.Text = If(Not IsDBNull(row("txt3")), Trim(row.Item("txt3")), "")
        cmbCentroCosto.SelectedValue = If(Not IsDBNull(row("cve4")), Trim(row.Item("cve4")), "")
        cmbDivision.SelectedValue = If(Not IsDBNull(row("cve_division")), Trim(row.Item("cve_division")), "")
        Jefe = If(Not IsDBNull(row("clave_supervisor")), Trim(row.Item("clave_supervisor")), "")
        ' Kept so the save can pass both the previous and the newly chosen supervisor.
        _JefeAnterior = Jefe.Trim
        cmbSupervisores.SelectedValue = Jefe
        txtConceptos.Text = If(Not IsDBNull(row("conceptos")), Trim(row.Item("conceptos")), "")
        txtFactorSd.Text = If(Not IsDBNull(row("FACTOR_SD")), Trim(row.Item("FACTOR_SD")), "0")
        CmbCategoriaDepto.SelectedValue = If(Not IsDBNull(row("CVE_CATEGORIADEPTO")), Trim(row.Item("CVE_CATEGORIADEPTO")), "00")


        ' TomaDatos runs only when Operacion is "E", so this label resolves to EDITAR.
        _descripcionBITA = "CATALOGO DEPARTAMENTOS, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Empresa: " & Me.CveEmpresa.Trim


        _descripcionBITA &= ", Departamento: " & txtcveDepto.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA &= ", Cuenta : " & txtCuenta.Text.Trim

        ' The cost center and division combos must have a selected value here. A Nothing SelectedValue makes Trim throw.
        _descripcionBITA &= ", Centro de Costo : " & cmbCentroCosto.SelectedValue.Trim & "-" & cmbCentroCosto.Text.Trim
        _descripcionBITA &= ", Division : " & cmbDivision.SelectedValue.Trim & "-" & cmbDivision.Text.Trim

        ' VB Trim returns an empty string for Nothing, so an unbound supervisor combo yields an
        ' empty key here instead of an exception.
        _descripcionBITA &= ", Supervisor : " & Trim(CStr(cmbSupervisores.SelectedValue)) & "-" & cmbSupervisores.Text.Trim

        _descripcionBITA &= ", Conceptos : " & txtConceptos.Text.Trim
        _descripcionBITA &= ", Factor SD : " & Me.txtFactorSd.Text.Trim
        _descripcionBITA &= ", Categoria Departamento : " & Me.CmbCategoriaDepto.Text.Trim

        ' The audit entry records what was displayed even though nothing has been saved yet.
        Call CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mCENTROCOSTO = New CLS_GENERAL
        ' A blank factor is written back as "0" before validation, so the later CDbl receives a
        ' number.
        txtFactorSd.Text = IIf(txtFactorSd.Text.Trim = String.Empty, "0", txtFactorSd.Text.Trim)

        ' When validation fails nothing is saved; ValidaCapturas has already shown the message.
        If (ValidaCapturas()) Then
            Try
                With mCENTROCOSTO
                    .CveDepartamento = txtcveDepto.Text.Trim
                    .CveEmpresa = _cveempresa.Trim
                    .CveCentroCosto = cmbCentroCosto.SelectedValue
                    .CveDivision = cmbDivision.SelectedValue
                    .Descripcion = txtDescripcion.Text.Trim
                    .Cuenta = txtCuenta.Text.Trim
                    .Usuario = _usuario.Trim
                    .ClaveJefe = cmbSupervisores.SelectedValue
                    ' The checkbox becomes "S" or "N" for the save.
                    .AplicaRel = IIf(chkAplicaRel.Checked, "S", "N")
                    .ClaveAnterior = _JefeAnterior.Trim
                    .CveConceptos = txtConceptos.Text.Trim
                    ' Text with two dots, such as "1..2", passes the keystroke filter but makes
                    ' CDbl throw; the Catch reports it before ActualizaDepartamentos is called.
                    .FactorSD = CDbl(txtFactorSd.Text.Trim)
                    .CveCategoriaDepto = CmbCategoriaDepto.SelectedValue

                    ' The audit text is built only after this call returns without an exception,
                    ' so a failed save leaves no "GRABAR" entry.
                    Call mCENTROCOSTO.ActualizaDepartamentos()

                    ' The text is rebuilt from scratch rather than appended to the load entry, and
                    ' adds the Integrar flag.
                    _descripcionBITA = "CATALOGO DEPARTAMENTOS, GRABAR Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
                    _descripcionBITA &= ", Empresa: " & Me.CveEmpresa.Trim

                    _descripcionBITA &= ", Departamento: " & txtcveDepto.Text.Trim & "-" & txtDescripcion.Text.Trim
                    _descripcionBITA &= ", Cuenta : " & txtCuenta.Text.Trim
                    _descripcionBITA &= ", Centro de Costo : " & cmbCentroCosto.SelectedValue.Trim & "-" & cmbCentroCosto.Text.Trim
                    _descripcionBITA &= ", Division : " & cmbDivision.SelectedValue.Trim & "-" & cmbDivision.Text.Trim

                    _descripcionBITA &= ", Supervisor : " & Trim(CStr(cmbSupervisores.SelectedValue)) & "-" & cmbSupervisores.Text.Trim

                    _descripcionBITA &= ", Integrar : " & IIf(chkAplicaRel.Checked, "SI", "NO")
                    _descripcionBITA &= ", Conceptos : " & txtConceptos.Text.Trim
                    _descripcionBITA &= ", Factor SD : " & Me.txtFactorSd.Text.Trim
                    _descripcionBITA &= ", Categoria Departamento : " & Me.CmbCategoriaDepto.Text.Trim

                    Call CreaBitacora()
                    ' CreaBitacora catches its own errors, so this confirmation appears even when
                    ' the audit insert fails.
                    MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " + ex.Message)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Runs on every LostFocus of the key; if any department of the company already has exactly the
    ''' typed key, it warns, clears the field and puts the focus back.
    ''' </summary>
    Private Sub ValidaExiste()

        txtcveDepto.Text.Trim()

        dtDEPARTAMENTOS2 = CLS_GENERAL.GetCatDepartamentos(_cveempresa.ToUpper.Trim, txtcveDepto.Text.Trim)

        If dtDEPARTAMENTOS2.Select("cve3='" & txtcveDepto.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("El Departamento ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveDepto.Text = ""
            txtcveDepto.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Returns False at the first empty required field, after showing a message and focusing that
    ''' field; only the key and the description are checked.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True

        If txtcveDepto.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveDepto.Focus()
            Exit Function
        End If

        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
            Exit Function
        End If


    End Function

    Private Sub txtcveDepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveDepto.LostFocus
        Call ValidaExiste()
    End Sub

    ''' <summary>
    ''' Mid keeps characters 1–2000, so a 2500-character text loses its last 500. The entry is
    ''' stamped with the date, the time as HH:mm:ss, the global login, the executable path plus form
    ''' name, and the machine name. Errors are shown, not rethrown.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mBita As CLS_PARAMETROS

            mBita = New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mBita.Bita_Fecha = Now.Date
            mBita.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            mBita.Bita_Usuario = gUSUARIO.Login.Trim
            mBita.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mBita.Bita_Descripcion = _descripcionBITA
            mBita.Bita_NombrePc = Environ("COMPUTERNAME")
            mBita.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A zero from SoloNumeros marks the key as handled, which discards the character.
    ''' </summary>
    Private Sub txtFactorSd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFactorSd.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, DirectCast(sender, System.Windows.Forms.TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Backspace (8) and any character in ".1234567890" come back unchanged; anything else becomes
    ''' 0. For example "5" is kept and "a" becomes 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        ElseIf InStr(".1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function
End Class
End Namespace
