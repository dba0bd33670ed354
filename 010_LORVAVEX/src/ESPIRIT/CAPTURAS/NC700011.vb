' A Windows Forms dialog adds or edits one bank catalog record and writes user audit entries. On
' load it fills the SAT reference combo through CLS_GENERAL. Only when Operacion is "E" does it
' also load the record keyed by CveBancos into the text boxes and log the opening. Accept checks
' that Clave and Nombre are filled, copies every field into a new CLS_GENERAL, calls
' ActualizaBancos and then logs the save through CreaBitacora. Leaving the Clave box checks the
' catalog for that key and clears the box on a match.
Namespace ESPIRIT.CAPTURAS
Public Class NC700011
    ''' <summary>
    ''' Holds the rows returned for the single key loaded in edit mode; dtBANCOS2 holds the catalog
    ''' used for the duplicate check and dtBANCOSSAT backs the SAT combo.
    ''' </summary>
    Dim dtBANCOS As DataTable = New DataTable
    Dim dtBANCOS2 As DataTable = New DataTable
    Dim dtBANCOSSAT As DataTable = New DataTable
    Private _operacion As String
    Private _usuario As String
    Private _CveBancos As String
    ''' <summary>
    ''' Audit text built by TomaDatos or the Accept handler and consumed by CreaBitacora, which cuts
    ''' it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String
    Dim mBANCOS As CLS_GENERAL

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
    Public Property CveBancos() As String
        Get
            Return _CveBancos
        End Get
        Set(ByVal Value As String)
            _CveBancos = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub NC700011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()

            SetCatalogosGenerales()
            txtClave.Focus()
        Catch ex As Exception
            MessageBox.Show("NC700011_Load : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Close only hides a modal dialog so its caller can still read it, while a modeless form
        ' is disposed here explicitly.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        dtBANCOSSAT = CLS_GENERAL.GetReferenciaBancosSAT()
        cmbReferenciaSAT.DataSource = dtBANCOSSAT
        cmbReferenciaSAT.DisplayMember = "DESCRIPCION"
        cmbReferenciaSAT.ValueMember = "CLAVE"
        ' Throws when the SAT table has no rows, which the Load handler catches and reports.
        cmbReferenciaSAT.SelectedIndex = 0

        ' Any other value, including "A", leaves the fields blank for a new entry.
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub
    Private Sub TomaDatos()
        ' The key is locked in edit mode, so the record saved keeps the key it was loaded with.
        txtClave.Enabled = False
        dtBANCOS = CLS_GENERAL.GetCatBancos(_CveBancos.ToUpper.Trim)
        ' The key is upper-cased and trimmed, and single quotes are doubled for the Select filter,
        ' so O'B becomes 'O''B'. Taking element 0 throws when no row matches, and the Load handler
        ' catches that.
        Dim dr As DataRow = dtBANCOS.Select("clave = '" + _CveBancos.ToUpper.Trim.Replace("'", "''") + "'")(0)
        txtClave.Text = If(Not (IsDBNull(dr("clave"))), Trim(dr("clave")), "")
        txtNombre.Text = If(Not (IsDBNull(dr("nombre"))), Trim(dr("nombre")), "")
        txtClaveBanco.Text = If(Not (IsDBNull(dr("clave_banco"))), Trim(dr("clave_banco")), "")
        txtClaveSucursal.Text = If(Not (IsDBNull(dr("clave_sucursal"))), Trim(dr("clave_sucursal")), "")
        txtNumContrato.Text = If(Not (IsDBNull(dr("numero_contrato"))), Trim(dr("numero_contrato")), "")
        txtNumCliente.Text = If(Not (IsDBNull(dr("numero_cliente"))), Trim(dr("numero_cliente")), "")
        txtCuentaCargo.Text = If(Not (IsDBNull(dr("cuenta_cargo"))), Trim(dr("cuenta_cargo")), "")
        txtOficinaGestora.Text = If(Not (IsDBNull(dr("clave_gestora"))), Trim(dr("clave_gestora")), "")
        txtProdVales.Text = If(Not (IsDBNull(dr("clave_prod_vales"))), Trim(dr("clave_prod_vales")), "")
        txtProdNomina.Text = If(Not (IsDBNull(dr("clave_prod_nomina"))), Trim(dr("clave_prod_nomina")), "")
        txtSucursalKit.Text = If(Not (IsDBNull(dr("sucursal_kit"))), Trim(dr("sucursal_kit")), "")
        ' A null SAT key falls back to "000" before the combo is set by value.
        Dim refSAT As String = If(Not (IsDBNull(dr("CLAVE_SAT"))), Trim(dr("CLAVE_SAT")), "000")
        cmbReferenciaSAT.SelectedValue = refSAT

        ' Here Operacion is "E", so the label reads "EDITAR", as it does for any value but "A".
        _descripcionBITA = "CATALOGO BANCOS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Clave: " & txtClave.Text.Trim & "-" & txtNombre.Text.Trim
        _descripcionBITA += ", Clave de Banco: " & txtClaveBanco.Text.Trim
        _descripcionBITA += ", Clave de Sucursal: " & txtClaveSucursal.Text.Trim
        _descripcionBITA += ", Numero de Contrato: " & txtNumContrato.Text.Trim
        _descripcionBITA += ", Numero de Cliente: " & txtNumCliente.Text.Trim
        _descripcionBITA += ", Cuenta de Cargo: " & txtCuentaCargo.Text.Trim
        _descripcionBITA += ", Oficina Gestora: " & txtOficinaGestora.Text.Trim
        _descripcionBITA += ", Producto Vales: " & txtProdVales.Text.Trim
        _descripcionBITA += ", Producto Nomina: " & txtProdNomina.Text.Trim
        _descripcionBITA += ", Sucursal Kit: " & txtSucursalKit.Text.Trim
        _descripcionBITA += ", Referencia SAT: " & cmbReferenciaSAT.Text.Trim
        ' An audit row is written just for opening a record in edit mode, before anything is
        ' changed.
        CreaBitacora()

    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        ' A fresh instance on each click, so no values carry over from an earlier save.
        mBANCOS = New CLS_GENERAL
        If ValidaCapturas() = True Then
            Try

                With mBANCOS
                    .CveBanco = txtClave.Text.Trim
                    .NombreBanco = txtNombre.Text.Trim
                    .CveBancoBanco = txtClaveBanco.Text.Trim
                    .CveSucursalBanco = txtClaveSucursal.Text.Trim
                    .CveOficinaGestora = txtOficinaGestora.Text.Trim
                    .NumContratoBanco = txtNumContrato.Text.Trim
                    .NumClienteBanco = txtNumCliente.Text.Trim
                    .NumCuentaBanco = txtCuentaCargo.Text.Trim
                    .CveProdVales = txtProdVales.Text.Trim
                    .CveProdNomina = txtProdNomina.Text.Trim
                    .SucursalKit = txtSucursalKit.Text.Trim
                    .Usuario = _usuario.Trim
                    ' Passes the combo's CLAVE value, not the description that is shown.
                    .ReferenciaSAT = cmbReferenciaSAT.SelectedValue
                End With
                mBANCOS.ActualizaBancos()

                ' Logging comes after ActualizaBancos, so a save that throws skips straight to the
                ' Catch and writes no audit row.
                _descripcionBITA = "CATALOGO BANCOS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Clave: " & txtClave.Text.Trim & "-" & txtNombre.Text.Trim
                _descripcionBITA += ", Clave de Banco: " & txtClaveBanco.Text.Trim
                _descripcionBITA += ", Clave de Sucursal: " & txtClaveSucursal.Text.Trim
                _descripcionBITA += ", Numero de Contrato: " & txtNumContrato.Text.Trim
                _descripcionBITA += ", Numero de Cliente: " & txtNumCliente.Text.Trim
                _descripcionBITA += ", Cuenta de Cargo: " & txtCuentaCargo.Text.Trim
                _descripcionBITA += ", Oficina Gestora: " & txtOficinaGestora.Text.Trim
                _descripcionBITA += ", Producto Vales: " & txtProdVales.Text.Trim
                _descripcionBITA += ", Producto Nomina: " & txtProdNomina.Text.Trim
                _descripcionBITA += ", Sucursal Kit: " & txtSucursalKit.Text.Trim
                _descripcionBITA += ", Referencia SAT: " & cmbReferenciaSAT.Text.Trim
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                ' Catches failures from the save or from building the log text; CreaBitacora
                ' reports its own errors separately.
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    Private Sub ValidaExiste()
        Dim clave As String
        clave = txtClave.Text.Trim

        ' The empty key is passed and the result is then filtered here by clave.
        dtBANCOS2 = CLS_GENERAL.GetCatBancos("")
        If dtBANCOS2.Select("clave='" & txtClave.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("La clave de banco ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Clearing the box sends the user back to it, and ValidaCapturas then rejects an empty
            ' Clave if Accept is pressed.
            txtClave.Text = ""
            txtClave.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Checks stop at the first missing field, so each click shows at most one message and focuses
    ''' that box.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim blnValidaCapturas As Boolean
        blnValidaCapturas = True
        If txtClave.Text.Trim = "" Then
            blnValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtClave.Focus()
        ElseIf txtNombre.Text.Trim = "" Then
            blnValidaCapturas = False
            MessageBox.Show("Debe capturar : Nombre", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtNombre.Focus()
        End If

        Return blnValidaCapturas
    End Function


    ''' <summary>
    ''' Runs every time the box loses focus, so the duplicate check repeats each time the user
    ''' leaves the field.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        ValidaExiste()


    End Sub
    Private Sub CreaBitacora()
        Try
            Dim _CLS_PARAMETROS As CLS_PARAMETROS = New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            _CLS_PARAMETROS.Bita_Fecha = Now.Date()
            ' Date and time are stored separately, the hour in 24-hour form, e.g. 14:05:09.
            _CLS_PARAMETROS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ' The logged user comes from the global gUSUARIO, not from the usuario property that
            ' is sent with the save.
            _CLS_PARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            _CLS_PARAMETROS.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            _CLS_PARAMETROS.Bita_Descripcion = _descripcionBITA
            _CLS_PARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            _CLS_PARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' A logging failure is only shown and does not undo a save that already ran.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub
End Class
End Namespace
