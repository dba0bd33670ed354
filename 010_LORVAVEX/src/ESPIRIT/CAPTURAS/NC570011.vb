' A form for adding or editing a record keyed by txtRegistro, validating it and saving it through
' CLS_GENERAL, with each load and save written to a log through CLS_PARAMETROS. The caller sets
' Operacion, CveRegPat and usuario before showing it. On load the form fills defaults and, when
' Operacion is "E", reads the row for CveRegPat into the controls and logs that view. Accept
' copies the controls into a new CLS_GENERAL, calls ActualizaRegPatronal and logs again. The
' shared _descripcionBITA string is rebuilt just before each CreaBitacora call, which reads it.
Namespace ESPIRIT.CAPTURAS
Public Class NC570011
    ''' <summary>
    ''' Holds the rows fetched by CveRegPat in TomaDatos; only the row whose cve13 matches the key
    ''' is used.
    ''' </summary>
    Dim dtREGPATRONAL As New DataTable
    ''' <summary>
    ''' Holds the table fetched by ValidaExiste for the duplicate check; refilled on every check.
    ''' </summary>
    Dim dtREGPATRONAL2 As New DataTable

    Private _operacion As String
    Private _usuario As String
    Private _CveRegPat As String
    ''' <summary>
    ''' Log text assembled by TomaDatos or btnAceptar_Click and consumed by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String
    ''' <summary>
    ''' Replaced with a fresh instance on every Accept click, so no values carry over between saves.
    ''' </summary>
    Dim mREGPAT As CLS_GENERAL
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property
    Public Property CveRegPat() As String
        Get
            Return _CveRegPat
        End Get
        Set(ByVal value As String)
            _CveRegPat = value
        End Set
    End Property

    Private Sub NC570011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any error raised while loading, including a missing row in TomaDatos, is caught here and
        ' shown rather than closing the form.
        Try
            Me.Show()
            SetCatalogosGenerales()

            txtRegistro.Focus()
        Catch ex As Exception
            MessageBox.Show("NC570011_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modeless form is disposed explicitly; a modal one is left for the caller, which may
        ' still read DialogResult.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Defaults are set first so edit mode can overwrite them; both combos need at least one item
    ''' or SelectedIndex = 0 throws.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        cmbZona.SelectedIndex = 0
        cmbClase.SelectedIndex = 0
        txtGuiaMagnetica.Text = "0"
        txtRiesgoTrab.Text = "0"
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub
    Private Sub TomaDatos()
        Dim dr As DataRow
        ' Disabling the key box means it can never get or lose focus, so the duplicate check in
        ' txtRegistro_LostFocus only runs when adding.
        txtRegistro.Enabled = False

        dtREGPATRONAL = CLS_GENERAL.GetCatRegPatronal(_CveRegPat.ToUpper.Trim)
        ' Single quotes are doubled so the key is a valid DataTable filter literal; index (0)
        ' throws if no row matches, and NC570011_Load catches that.
        dr = dtREGPATRONAL.Select("cve13 = '" + _CveRegPat.ToUpper.Trim.Replace("'", "''") + "'")(0)

        txtRegistro.Text = If(Not IsDBNull(dr("cve13")), Trim(dr("cve13")), "") '//Nombre Catalogo
        txtDescripcion.Text = If(Not IsDBNull(dr("txt8")), Trim(dr("txt8")), "") '//Nombre Catalogo
        txtActividad.Text = If(Not IsDBNull(dr("txt10")), Trim(dr("txt10")), "") '//Nombre Catalogo
        txtCalle.Text = If(Not IsDBNull(dr("txt323")), Trim(dr("txt323")), "") '//Nombre Catalogo
        txtColonia.Text = If(Not IsDBNull(dr("txt324")), Trim(dr("txt324")), "") '//Nombre Catalogo
        txtPoblacion.Text = If(Not IsDBNull(dr("txt320")), Trim(dr("txt320")), "") '//Nombre Catalogo
        txtMunicipio.Text = If(Not IsDBNull(dr("txt321")), Trim(dr("txt321")), "") '//Nombre Catalogo
        txtEstado.Text = If(Not IsDBNull(dr("txt322")), Trim(dr("txt322")), "") '//Nombre Catalogo
        txtCp.Text = If(Not IsDBNull(dr("num154")), Trim(dr("num154")), "") '//Nombre Catalogo
        txtTelefono1.Text = If(Not IsDBNull(dr("txt330")), Trim(dr("txt330")), "") '//Nombre Catalogo
        txtTelefono2.Text = If(Not IsDBNull(dr("txt331")), Trim(dr("txt331")), "") '//Nombre Catalogo
        txtTelefono3.Text = If(Not IsDBNull(dr("txt332")), Trim(dr("txt332")), "") '//Nombre Catalogo
        txtRepresentante.Text = If(Not IsDBNull(dr("txt11")), Trim(dr("txt11")), "") '//Nombre Catalogo
        txtOcupacion.Text = If(Not IsDBNull(dr("txt319")), Trim(dr("txt319")), "") '//Nombre Catalogo
        txtGuiaMagnetica.Text = If(Not IsDBNull(dr("txt9")), Trim(dr("txt9")), "") '//Nombre Catalogo
        txtRiesgoTrab.Text = If(Not IsDBNull(dr("num156")), Trim(dr("num156")), "") '//Nombre Catalogo

        ' Zone letters map to combo positions, so "B" selects index 1; an empty or unknown value
        ' falls back to index 0.
        Dim strValor As String = If(Not IsDBNull(dr("cve14")), Trim(dr("cve14")), "")
        If strValor.Trim = "A" Then
            cmbZona.SelectedIndex = 0
        ElseIf strValor.Trim = "B" Then
            cmbZona.SelectedIndex = 1
        ElseIf strValor.Trim = "C" Then
            cmbZona.SelectedIndex = 2
        Else
            cmbZona.SelectedIndex = 0
        End If

        ' Class numerals map in order, so "III" selects index 2; anything else, including DBNull,
        ' selects index 0.
        strValor = If(Not IsDBNull(dr("txt329")), Trim(dr("txt329")), "")
        If strValor.Trim = "I" Then
            cmbClase.SelectedIndex = 0
        ElseIf strValor.Trim = "II" Then
            cmbClase.SelectedIndex = 1
        ElseIf strValor.Trim = "III" Then
            cmbClase.SelectedIndex = 2
        ElseIf strValor.Trim = "IV" Then
            cmbClase.SelectedIndex = 3
        ElseIf strValor.Trim = "V" Then
            cmbClase.SelectedIndex = 4
        Else
            cmbClase.SelectedIndex = 0
        End If
        ' TomaDatos only runs when Operacion is "E", so this always yields "EDITAR" here.
        _descripcionBITA = "CATALOGO REGISTRO PATRONAL, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Registro: " & txtRegistro.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA += ", Zona: " & cmbZona.Text.Trim
        _descripcionBITA += ", Clase: " & cmbClase.Text.Trim
        _descripcionBITA += ", Factor Riesgo: " & txtRiesgoTrab.Text.Trim
        _descripcionBITA += ", Representante: " & txtRepresentante.Text.Trim
        _descripcionBITA += ", Ocupacion: " & txtOcupacion.Text.Trim
        ' Logs that the record was opened for editing, before any change is saved.
        CreaBitacora()
    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        mREGPAT = New CLS_GENERAL
        ' Nothing is saved unless Registro and Descripcion are both filled.
        If ValidaCapturas() Then
            Try
                With mREGPAT
                    .CveRegPatronal = txtRegistro.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Actividad = txtActividad.Text.Trim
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
                    .Guia = txtGuiaMagnetica.Text.Trim
                    .Zona = cmbZona.Text.Trim
                    .Clase = cmbClase.Text.Trim
                    .Riesgo = txtRiesgoTrab.Text.Trim
                    ' usuario must have been set by the caller; if it is Nothing, Trim throws and
                    ' the catch below reports it instead of saving.
                    .Usuario = _usuario.Trim
                End With
                ' The log and success message follow the save, so they are skipped when
                ' ActualizaRegPatronal throws.
                mREGPAT.ActualizaRegPatronal()
                ' Operacion "A" is logged as "ALTA"; every other value, including "E", as
                ' "EDITAR".
                _descripcionBITA = "CATALOGO REGISTRO PATRONAL, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Registro: " & txtRegistro.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA += ", Zona: " & cmbZona.Text.Trim
                _descripcionBITA += ", Clase: " & cmbClase.Text.Trim
                _descripcionBITA += ", Factor Riesgo: " & txtRiesgoTrab.Text.Trim
                _descripcionBITA += ", Representante: " & txtRepresentante.Text.Trim
                _descripcionBITA += ", Ocupacion: " & txtOcupacion.Text.Trim
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs whenever the key box loses focus; on a match it warns, clears the key and puts focus
    ''' back so a duplicate cannot be left typed in.
    ''' </summary>
    Private Sub ValidaExiste()
        Dim wREP As String = txtRegistro.Text.Trim
        dtREGPATRONAL2 = CLS_GENERAL.GetCatRegPatronal("")
        ' Same quote doubling as in TomaDatos; the comparison uses the trimmed text as typed, not
        ' uppercased.
        If dtREGPATRONAL2.Select("cve13='" & txtRegistro.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("El registro patronal ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtRegistro.Text = ""
            txtRegistro.Focus()
        End If
    End Sub
    Private Function ValidaCapturas() As Boolean
        Dim wOK As Boolean = True
        ' Exit Function returns the function's default False, so the wOK assignment only documents
        ' intent; the first empty field stops the remaining checks.
        If txtRegistro.Text.Trim = "" Then wOK = False : MessageBox.Show("Debe capturar : Registro", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error) : txtRegistro.Focus() : Exit Function
        If txtDescripcion.Text.Trim = "" Then wOK = False : MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error) : txtDescripcion.Focus() : Exit Function
        ' Reached only when both fields are non-blank, returning True.
        Return wOK
    End Function

    Private Sub txtRegistro_LostFocus(sender As Object, e As EventArgs) Handles txtRegistro.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim _BITACORA As CLS_PARAMETROS = New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters; shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            _BITACORA.Bita_Fecha = Now.Date
            ' Date and time are stored separately; the time uses a 24-hour clock, for example
            ' 14:05:09.
            _BITACORA.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            ' The logged user comes from the global gUSUARIO, not from the usuario property used
            ' for the save.
            _BITACORA.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the running executable path plus the form name so the entry can be traced to
            ' this screen.
            _BITACORA.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            _BITACORA.Bita_Descripcion = _descripcionBITA
            _BITACORA.Bita_NombrePc = Environ("COMPUTERNAME")
            _BITACORA.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
