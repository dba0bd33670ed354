' Shows one worker's basic record, position history and family list, either for a key passed to
' the constructor or for a key typed or picked in the key box. Load fetches the worker table for
' ClaveEmpresa and the passed key, builds mTRABAJADOR, then creates the history control from it
' and the family catalog bound to table dbTRABFAMI. When focus leaves the key box, the key is
' checked against that table and the labels are filled through LoadTrabajador. History and family
' are refreshed only when the key differs from the one kept in Tag. ClaveEmpresa must be set
' before the form loads, because Load calls Trim on it.
Namespace ZALBENO.CAPTURAS
Public Class NC480010
    Inherits System.Windows.Forms.Form

    ' variables que almacenan los valores del trabajador y del puesto
    Private mTRABAJADOR As CLS_TRABAJADOR
    Private mPUESTOsHISTRIAL As CTRL_PUESTOS
    Private mFAMILIARES As CTRL_CATALOGO
    Private dtTRABAJADORES As DataTable
    Private _claveempresa As String
    Private _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' False only while a lookup dialog is open, so the LostFocus raised when the dialog takes
    ''' focus does not validate a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal value As String)
            _CLAVE_TRABAJADOR = value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return _claveempresa
        End Get
        Set(ByVal value As String)
            _claveempresa = value
        End Set
    End Property

    Public Sub New()
        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        ' Agregar cualquier inicialización después de la llamada a InitializeComponent().
        _CLAVE_TRABAJADOR = ""
    End Sub

    ''' <summary>
    ''' With a non-blank key, Load shows that worker with the key box locked; the parameterless
    ''' constructor lets the user enter one.
    ''' </summary>
    Public Sub New(ClaveTrabajador As String)
        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        ' Agregar cualquier inicialización después de la llamada a InitializeComponent().
        _CLAVE_TRABAJADOR = ClaveTrabajador
    End Sub

    Private Sub NC480010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs before mPUESTOsHISTRIAL exists, so only the labels, photo, key box and Tag are
        ' reset here.
        LimpiaCampos()
        ' The worker table is fetched with both the company key and the passed worker key, and
        ' every later key check and lookup searches only this table.
        Call SetCatalogosGenerales()
        mTRABAJADOR = New CLS_TRABAJADOR
        If _CLAVE_TRABAJADOR.Trim <> String.Empty Then
            mTRABAJADOR.Clave = _CLAVE_TRABAJADOR
            Call LoadTrabajador(_CLAVE_TRABAJADOR)
            ' A passed key is fixed, so the box is locked and kept white, and btnGrabar is
            ' disabled because it only clears the form for another key.
            txtClaveTrabajador.Enabled = False
            txtClaveTrabajador.BackColor = Color.White
            btnGrabar.Enabled = False
            btnCancelar.Text = "      &Cerrar"
        Else
            ' Without a key, the family catalog and position history are built on the fixed key
            ' "xxx". mFAMILIARES.ClaveTrabajador is updated when a key is loaded later from the
            ' text box.
            mTRABAJADOR.Clave = "xxx"
        End If

        mPUESTOsHISTRIAL = New CTRL_PUESTOS(mTRABAJADOR)
        mPUESTOsHISTRIAL.EnableControles = True
        ' Each filled row holds a column name, its caption and the flag "True"; rows 0 to 4 and
        ' columns 0 to 2 are used.
        Dim fields(5, 3) As String
        fields(0, 0) = "nombre_familiar"
        fields(0, 1) = "Nombre"
        fields(0, 2) = "True"
        fields(1, 0) = "parentesco"
        fields(1, 1) = "Parentesco"
        fields(1, 2) = "True"
        fields(2, 0) = "sexo"
        fields(2, 1) = "Sexo"
        fields(2, 2) = "True"
        fields(3, 0) = "fecha_nacimiento"
        fields(3, 1) = "F.Nacimiento"
        fields(3, 2) = "True"
        fields(4, 0) = "finado"
        fields(4, 1) = "Finado"
        fields(4, 2) = "True"
        mFAMILIARES = New CTRL_CATALOGO
        mFAMILIARES.ClaveTrabajador = mTRABAJADOR.Clave
        mFAMILIARES.TableName = "dbTRABFAMI"
        mFAMILIARES.ClaveEmpresa = _claveempresa.Trim
        mFAMILIARES.FieldsList = fields
        mFAMILIARES.BringToFront()
        tpFamiliares.Controls.Add(mFAMILIARES)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub NC480010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter behaves like Tab, moving focus forward to the next control.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
        ' Close does not dispose a form shown with ShowDialog, so only a modeless instance is
        ' disposed here.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' Clearing also empties Tag, so the next valid key always refreshes the history and family
        ' controls.
        LimpiaCampos()
        txtClaveTrabajador.Focus()
    End Sub

    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            If lContinua Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' Quotes are doubled for the DataTable filter syntax: typing A'7 gives
                    ' CLAVE_TRABAJADOR='A''7', which matches the key A'7.
                    If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
                        Call LoadTrabajador(txtClaveTrabajador.Text.Trim)
                        ' Tag holds the last loaded key; the same key re-entered skips the history
                        ' reload and family key update.
                        If txtClaveTrabajador.Text <> txtClaveTrabajador.Tag Then
                            mPUESTOsHISTRIAL.ShowDatos()
                            mFAMILIARES.ClaveTrabajador = txtClaveTrabajador.Text.Trim
                        End If
                        txtClaveTrabajador.Tag = txtClaveTrabajador.Text.Trim
                    Else
                        ' An unknown key is blanked and focus returned to the box, while a blank
                        ' box is left without any check.
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveTrabajador.Text = ""
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are only shown in a message box, so the form stays open with whatever was
            ' already filled.
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub SetCatalogosGenerales()
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPflByTrabajador(_claveempresa.Trim, _CLAVE_TRABAJADOR.Trim)
    End Sub

    Private Sub SetViewHistSucursales_(ByVal ClaveTrabajador As String)
        If ClaveTrabajador <> "" Then
            Dim sFilter As String = "CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim & "'"
        End If
    End Sub

    Private Sub SetViewHistDeptos_(ByVal ClaveTrabajador As String)
        If ClaveTrabajador <> "" Then
            Dim sFilter As String = "CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim & "'"
        End If
    End Sub

    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            mTRABAJADOR.Clave = ClaveTrabajador
            ' Clave must be set before LoadKardexBasico so it reads that worker; the key box is
            ' then rewritten from .Clave.
            mTRABAJADOR.LoadKardexBasico()
            With mTRABAJADOR
                txtClaveTrabajador.Text = .Clave
                lblPaterno.Text = .Paterno
                lblMaterno.Text = .Materno
                lblNombre.Text = .Nombre
                ' With no FechaAlta (MinValue), the ingreso date moves into the alta label and the
                ' ingreso label is blank; otherwise each label shows its own date.
                lblFechaAlta.Text = IIf(.FechaAlta = DateTime.MinValue, .FechaIngreso.ToShortDateString, .FechaAlta.ToShortDateString)
                lblFechaIngreso.Text = IIf(.FechaAlta = DateTime.MinValue, "", .FechaIngreso.ToShortDateString)
                picEstatusActivo.Visible = .Activo
                picEstatusInactivo.Visible = Not .Activo
                picFoto.Image = .GetFotografia
            End With
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadores_()
        Dim drAYUDA As DataRow

        Try
            ' The lookup opens with the typed text as its start value; only the chosen row's key
            ' is copied back, and validation waits until focus leaves the box.
            drAYUDA = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, Me.txtClaveTrabajador.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If drAYUDA IsNot Nothing Then
                txtClaveTrabajador.Text = drAYUDA("CLAVE_TRABAJADOR")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub LimpiaCampos()
        txtClaveTrabajador.Text = ""
        txtClaveTrabajador.Tag = ""
        lblPaterno.Text = ""
        lblMaterno.Text = ""
        lblNombre.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        picEstatusActivo.Visible = False
        picEstatusInactivo.Visible = False
        picFoto.Image = Nothing
        ' Skipped on the first call from Load, before the history control has been created.
        If mPUESTOsHISTRIAL IsNot Nothing Then
            mPUESTOsHISTRIAL.ClearDatos()
        End If
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        Dim drAYUDA As DataRow

        Try
            ' The lookup opens empty for a search by name; the chosen key is trimmed before it
            ' goes into the box, and LostFocus validates it afterward.
            drAYUDA = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If drAYUDA IsNot Nothing Then
                txtClaveTrabajador.Text = Trim(drAYUDA("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
