' Provides a Windows Forms dialog for creating or editing one position record of a company's
' catalog, and for replicating that position to department categories. The caller sets CveEmpresa,
' cvePuesto and Operacion before showing the form. On load, SetCatalogosGenerales fills the combos
' and, in edit mode ("E"), TomaDatos reads the stored row, writes a log entry and checks the
' categories already related. btnAceptar validates the inputs, copies them into a CLS_GENERAL
' object, saves, logs and only then enables replication. btnReplicar checks two preconditions,
' rewrites the category relation rows and runs the replication routines, while the shared
' _descripcionBITA text is always built just before CreaBitacora sends it.
Imports PARAMETROS
Imports CLASE

Namespace ESPIRIT.CAPTURAS
Public Class NC890011
    'Variables   
    Dim dtPUESTOS As New DataTable
    ''' <summary>
    ''' Separate table for the duplicate-key check, so ValidaExiste does not replace the rows
    ''' TomaDatos loaded.
    ''' </summary>
    Dim dtPUESTOS2 As New DataTable

    Dim dtTIPOFACTOR As New DataTable
    Dim dtOCUPACIONSTPS As New DataTable
    Dim dtPUESTOSJERARQUICOS As New DataTable
    Dim dtCATEGORIADEPTO As New DataTable
    Dim dtRELMARCACAT As New DataTable

    ''' <summary>
    ''' _operacion "E" selects edit mode in SetCatalogosGenerales; "A" is written as ALTA in log
    ''' text, and any other value as EDITAR.
    ''' </summary>
    Dim _operacion, _usuario As String
    Dim _cveempresa, _cvePuesto As String
    ''' <summary>
    ''' Log text shared by TomaDatos and btnAceptar; each of them rebuilds it completely before
    ''' calling CreaBitacora.
    ''' </summary>
    Dim _descripcionBITA As String

    Dim mPUESTOS As CLS_GENERAL
    Dim _lcontinua As Boolean = False

#Region " Variables Publicas "

    Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form loads, because SetCatalogosGenerales calls _cveempresa.Trim; a
    ''' Nothing value throws and the Load handler reports it.
    ''' </summary>
    Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property
    ''' <summary>
    ''' Also required before load, for the same Trim call in the hierarchy lookup; in edit mode it
    ''' is the key TomaDatos searches for.
    ''' </summary>
    Property cvePuesto() As String
        Get
            Return _cvePuesto
        End Get
        Set(ByVal Value As String)
            _cvePuesto = Value
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shows the form before the catalog queries run. Any exception during loading is shown with
    ''' the handler name as a prefix, and _lcontinua stays False in that case.
    ''' </summary>
    Private Sub NC890011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()

            SetCatalogosGenerales()
            _lcontinua = True
            txtcvePuesto.Focus()
        Catch ex As Exception
            MessageBox.Show("NC890011_Load : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Modal forms are not disposed by Close, so only a non-modal instance is disposed here; the
    ''' ShowDialog caller keeps ownership otherwise.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Loaded once at startup; it is both the default salary shown for a new position and the lower
    ''' bound that ValidaCapturas enforces.
    ''' </summary>
    Dim _SALARIO_MINIMO As Double
    ''' <summary>
    ''' Order matters: defaults are set first, the catalogs are bound next, and TomaDatos runs last
    ''' so stored values overwrite the defaults. Setting SelectedIndex = 0 needs at least one item,
    ''' so an empty catalog throws an exception to the Load handler.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        _SALARIO_MINIMO = CLS_CATALOGOS.GetSalarioMinimoPuestos()

        cmbFrecuencia.SelectedIndex = 0
        cmbDiasMes.SelectedIndex = 0
        cmbTipoValor.SelectedIndex = 0
        txtValorI.Text = "0"
        chkActivo.Checked = True

        dtTIPOFACTOR = CLS_GENERAL.GetCatTipoFactor(CveEmpresa.Trim)
        cmbTipoFactor.DataSource = dtTIPOFACTOR
        cmbTipoFactor.DisplayMember = "descripcion"
        ' cve6 becomes SelectedValue, which is the key TomaDatos assigns from txt342 and
        ' btnAceptar saves as TipoFactor.
        cmbTipoFactor.ValueMember = "cve6"
        cmbTipoFactor.SelectedIndex = 0

        dtOCUPACIONSTPS = CLS_CATALOGOS.GetCatalogoSTPSOcupaciones()
        cmbOcupacionSTPS.DataSource = dtOCUPACIONSTPS
        cmbOcupacionSTPS.DisplayMember = "CLAVE_DESCRIPCION"
        cmbOcupacionSTPS.ValueMember = "CLAVE"
        cmbOcupacionSTPS.SelectedIndex = 0

        dtCATEGORIADEPTO = CLS_CATALOGOS.GetCategoriaDeptosByReplica()
        ' CLAVE_CAT becomes the list's ValueMember; MarcaRelReplica compares against it and
        ' CargaRelacionReplica sends it as the department key.
        infoLstconceptos(chlCatagoriasDepto, dtCATEGORIADEPTO, "DESCRIPCION", "CLAVE_CAT")

        ' The possible hierarchical parents depend on both the company and the current position
        ' key.
        dtPUESTOSJERARQUICOS = CLS_CATALOGOS.GetCatPuestosUnicoJerarquicos(_cveempresa.Trim, _cvePuesto.Trim)

        cmbDependJerar.DataSource = dtPUESTOSJERARQUICOS
        cmbDependJerar.DisplayMember = "DES_PUESTO"
        cmbDependJerar.ValueMember = "CLAVE"
        cmbDependJerar.SelectedIndex = 0
        txtSueldo.Text = _SALARIO_MINIMO.ToString
        txtPlazas.Text = "10"

        ' A new position cannot be replicated until it is saved, so the replication controls stay
        ' disabled until btnAceptar calls HabilitaReplica(True).
        If Me.Operacion = "E" Then
            TomaDatos()
        Else
            lblReplicado.Text = "NO REPLICADO"
            lblReplicado.ForeColor = Color.Red
            HabilitaReplica(False)
        End If

    End Sub

    ''' <summary>
    ''' Fills the controls from the stored row and disables the key box, so a save updates the same
    ''' key. The Select filter doubles single quotes, so a key O'X becomes 'O''X' in the expression.
    ''' Index (0) expects at least one match; with no match, an exception reaches the Load handler.
    ''' </summary>
    Private Sub TomaDatos()
        Dim _row As DataRow

        Me.txtcvePuesto.Enabled = False
        dtPUESTOS = CLS_GENERAL.GetCatPuestosUnico(CveEmpresa.Trim, Me.cvePuesto.Trim)
        _row = dtPUESTOS.Select("cve10 = '" & _cvePuesto.ToUpper.Trim.Replace("'", "''") & "'")(0)

        ' Each IIf substitutes a fallback text when the column is DBNull: empty for text fields,
        ' "0" for amounts.
        Me.txtcvePuesto.Text = IIf(Not IsDBNull(_row.Item("cve10")), Trim(_row.Item("cve10")), "")
        Me.txtDescripcion.Text = IIf(Not IsDBNull(_row.Item("txt6")), Trim(_row.Item("txt6")), "")
        Me.cmbTipoFactor.SelectedValue = IIf(Not IsDBNull(_row.Item("txt342")), Trim(_row.Item("txt342")), "")

        ' "0" is used as the parent key when the position has no hierarchical parent.
        Me.cmbDependJerar.SelectedValue = IIf(Not IsDBNull(_row.Item("cve_puesto_jerarquica")), Trim(_row.Item("cve_puesto_jerarquica")), "0")


        Me.txtSueldo.Text = IIf(Not IsDBNull(_row.Item("num9")), Trim(_row.Item("num9")), "")
        Me.txtPlazas.Text = IIf(Not IsDBNull(_row.Item("num10")), Trim(_row.Item("num10")), "")
        Me.txtCuenta.Text = IIf(Not IsDBNull(_row.Item("txt236")), Trim(_row.Item("txt236")), "")
        Me.txtActividad1.Text = IIf(Not IsDBNull(_row.Item("txt237")), Trim(_row.Item("txt237")), "")
        Me.txtActividad2.Text = IIf(Not IsDBNull(_row.Item("txt238")), Trim(_row.Item("txt238")), "")
        Me.txtCoutaSind.Text = IIf(Not IsDBNull(_row.Item("cuota_sindical")), Trim(_row.Item("cuota_sindical")), "0")
        Me.cmbOcupacionSTPS.SelectedValue = IIf(Not IsDBNull(_row.Item("CVE_STPS_OCUPACION")), Trim(_row.Item("CVE_STPS_OCUPACION")), "")
        Me.txtProy_Importe.Text = IIf(Not IsDBNull(_row.Item("PROY_IMPORTE")), Trim(_row.Item("PROY_IMPORTE")), "0")
        Me.txtProy_Dias.Text = IIf(Not IsDBNull(_row.Item("PROY_DIAS")), Trim(_row.Item("PROY_DIAS")), "0")
        Me.txtProy_Horas.Text = IIf(Not IsDBNull(_row.Item("PROY_HORAS")), Trim(_row.Item("PROY_HORAS")), "0")
        Me.txtProy_Pdom.Text = IIf(Not IsDBNull(_row.Item("PROY_PDOM")), Trim(_row.Item("PROY_PDOM")), "0")
        Me.txtProy_Cextra.Text = IIf(Not IsDBNull(_row.Item("PROY_CEXTRA")), Trim(_row.Item("PROY_CEXTRA")), "0")

        ' The VALES columns store list positions rather than texts, and btnAceptar saves
        ' SelectedIndex back. The item order of these three combos must therefore match the stored
        ' numbers.
        Me.cmbFrecuencia.SelectedIndex = IIf(Not IsDBNull(_row.Item("VALES_FRECUENCIA")), Trim(_row.Item("VALES_FRECUENCIA")), 0)
        Me.cmbDiasMes.SelectedIndex = IIf(Not IsDBNull(_row.Item("VALES_MES")), Trim(_row.Item("VALES_MES")), 0)
        Me.cmbTipoValor.SelectedIndex = IIf(Not IsDBNull(_row.Item("VALES_TIPO")), Trim(_row.Item("VALES_TIPO")), 0)
        Me.txtValorI.Text = IIf(Not IsDBNull(_row.Item("VALES_VALOR")), Trim(_row.Item("VALES_VALOR")), "0")
        Me.chkActivo.Checked = IIf(_row.Item("ACTIVO") = "SI", True, False)
        ' A missing REPLICADO value counts as "NO"; only a trimmed "SI" produces the green
        ' REPLICADO label.
        Dim _replicado As String = IIf(Not IsDBNull(_row.Item("REPLICADO")), Trim(_row.Item("REPLICADO")), "NO")
        Me.lblReplicado.Text = IIf(_replicado.Trim = "SI", "REPLICADO", "NO REPLICADO")
        Me.lblReplicado.ForeColor = IIf(_replicado.Trim = "SI", Color.Green, Color.Red)
        ' TomaDatos only runs when Operacion is "E", so this always yields "EDITAR" here. The text
        ' records the values as displayed after loading.
        _descripcionBITA = "CATALOGO PUESTOS UNICO, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA = _descripcionBITA & ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA = _descripcionBITA & ", Puesto : " & cvePuesto.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Factor : " & cmbTipoFactor.SelectedValue.Trim & "-" & cmbTipoFactor.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Cuenta : " & txtCuenta.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Plazas : " & txtPlazas.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Cuota Sindical : " & txtCoutaSind.Text.Trim
        _descripcionBITA = _descripcionBITA & ", STPS Ocupacion : " & cmbOcupacionSTPS.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Proy. Importe : " & txtProy_Importe.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Proy. Dias : " & txtProy_Dias.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Proy. Horas : " & txtProy_Horas.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Proy. P. Dom.: " & txtProy_Pdom.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Proy. C. Extra : " & txtProy_Cextra.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Jerarquica : " & cmbDependJerar.Text.Trim
        _descripcionBITA = _descripcionBITA & ", Activo : " & IIf(chkActivo.Checked, "SI", "NO")
        ' Logs the opening of the record, then checks the categories already related to this
        ' position.
        Call CreaBitacora()
        MarcaRelReplica()
    End Sub

    ''' <summary>
    ''' A fresh CLS_GENERAL is used for each click. ValidaCapturas may first replace empty
    ''' projection boxes with "0", so those values are copied already defaulted. If the save throws,
    ''' no log entry is written and replication stays as it was.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mPUESTOS = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mPUESTOS
                    .CveEmpresa = _cveempresa.Trim
                    .CvePuesto = txtcvePuesto.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .TipoFactor = cmbTipoFactor.SelectedValue
                    .SueldoBase = txtSueldo.Text.Trim
                    .Plazas = txtPlazas.Text.Trim
                    .Cuenta = txtCuenta.Text.Trim
                    .Actividad1 = txtActividad1.Text.Trim
                    .Actividad2 = txtActividad2.Text.Trim
                    .CuotaSindical = txtCoutaSind.Text.Trim
                    .CveOcupacionSTPS = cmbOcupacionSTPS.SelectedValue
                    .Proy_Importe = txtProy_Importe.Text.Trim
                    .Proy_Dias = txtProy_Dias.Text.Trim
                    .Proy_Horas = txtProy_Horas.Text.Trim
                    .Proy_Pdom = txtProy_Pdom.Text.Trim
                    .Proy_Cextra = txtProy_Cextra.Text.Trim
                    .CvePuestoJerarquico = cmbDependJerar.SelectedValue
                    ' Positions in the lists are saved, which mirrors how TomaDatos reads these
                    ' columns back.
                    .Vales_Frec = cmbFrecuencia.SelectedIndex
                    .Vales_dias = cmbDiasMes.SelectedIndex
                    .vales_tipo = cmbTipoValor.SelectedIndex
                    .vales_importe = txtValorI.Text.Trim
                    .Activo = IIf(chkActivo.Checked, "SI", "NO")

                End With
                Call mPUESTOS.ActualizaPuestosUnico()
                ' "GRABAR" separates save entries from the view entry TomaDatos writes; this text
                ' also includes the vales fields.
                _descripcionBITA = "CATALOGO PUESTOS UNICO, GRABAR Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA = _descripcionBITA & ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA = _descripcionBITA & ", Puesto : " & txtcvePuesto.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Factor : " & cmbTipoFactor.SelectedValue.Trim & "-" & cmbTipoFactor.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Cuenta : " & txtCuenta.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Plazas : " & txtPlazas.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Cuota Sindical : " & txtCoutaSind.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Proy. Importe : " & txtProy_Importe.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Proy. Dias : " & txtProy_Dias.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Proy. Horas : " & txtProy_Horas.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Proy. P. Dom.: " & txtProy_Pdom.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Proy. C. Extra : " & txtProy_Cextra.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Jerarquica : " & cmbDependJerar.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Vales Frec. : " & cmbFrecuencia.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Vales Mes : " & cmbDiasMes.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Vales Tipo : " & cmbTipoValor.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Vales Valor : " & txtValorI.Text.Trim
                _descripcionBITA = _descripcionBITA & ", Activo : " & IIf(chkActivo.Checked, "SI", "NO")

                Call CreaBitacora()
                ' Replication is enabled only after a successful save, so the relation rows refer
                ' to a key that exists.
                HabilitaReplica(True)
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs when the key box loses focus. If a row with the typed key already exists, it warns,
    ''' clears the box and refocuses it. The typed key has its quotes doubled, as in TomaDatos.
    ''' </summary>
    Private Sub ValidaExiste()
        dtPUESTOS2 = CLS_GENERAL.GetCatPuestosUnico(CveEmpresa.Trim, Me.cvePuesto.Trim)

        If dtPUESTOS2.Select("cve10='" & txtcvePuesto.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("El puesto ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcvePuesto.Text = ""
            txtcvePuesto.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Checks every field without stopping at the first failure, so several messages can appear and
    ''' focus ends on the last field that failed. It returns False if any check fails.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean

        ValidaCapturas = True

        If txtcvePuesto.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcvePuesto.Focus()
        Else
            If txtDescripcion.Text.Trim = "" Then
                ValidaCapturas = False
                MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDescripcion.Focus()
            End If
        End If
        ' OrElse short-circuits, so CDbl is only reached for numeric text; "abc" fails at
        ' IsNumeric without throwing.
        If txtSueldo.Text.Trim = String.Empty OrElse Not IsNumeric(txtSueldo.Text.Trim) OrElse CDbl(txtSueldo.Text.Trim) = 0 Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Sueldo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtSueldo.Focus()
        Else
            ' With a minimum of 200, an input of 150 passes the numeric checks but is rejected
            ' here.
            If CDbl(txtSueldo.Text.Trim) < _SALARIO_MINIMO Then
                ValidaCapturas = False
                MessageBox.Show("Sueldo Base no puede ser menor a Salario Minimo : " & _SALARIO_MINIMO.ToString.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtSueldo.Focus()
            End If
        End If

        ' Any positive number passes, so "0.5" is accepted because the check uses CDbl.
        If txtPlazas.Text.Trim = String.Empty OrElse Not IsNumeric(txtPlazas.Text.Trim) OrElse CDbl(txtPlazas.Text.Trim) <= 0 Then
            ValidaCapturas = False
            MessageBox.Show("El Numero de Plazas no puede ser menor o igual 0 (cero) : ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPlazas.Focus()
        End If

        ' Empty projection fields become "0" even when an earlier check failed, so the saved
        ' values are always numeric text.
        If txtProy_Importe.Text.Trim = String.Empty Then
            txtProy_Importe.Text = "0"
        End If

        If txtProy_Dias.Text.Trim = String.Empty Then
            txtProy_Dias.Text = "0"
        End If

        If txtProy_Horas.Text.Trim = String.Empty Then
            txtProy_Horas.Text = "0"
        End If

        If txtProy_Pdom.Text.Trim = String.Empty Then
            txtProy_Pdom.Text = "0"
        End If

        If txtProy_Cextra.Text.Trim = String.Empty Then
            txtProy_Cextra.Text = "0"
        End If
    End Function

    Private Sub txtcvePuesto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcvePuesto.LostFocus
        Call ValidaExiste()
    End Sub

    ''' <summary>
    ''' Writes one user-log row. The description is cut to its first 2000 characters, and the row
    ''' records today's date, the time as HH:mm:ss, the logged-in user, the executable path with the
    ''' form name, and the COMPUTERNAME environment variable. Errors are shown and not rethrown, so
    ''' the caller continues.
    ''' </summary>
    Private Sub CreaBitacora()

        Dim _Ejecuta As String

        Try
            Dim oP As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            oP.Bita_Fecha = Now.Date
            oP.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            oP.Bita_Usuario = gUsuario.Login.Trim
            _Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            oP.Bita_Ejecuta = _Ejecuta
            oP.Bita_Descripcion = _descripcionBITA
            oP.Bita_NombrePc = Environ("COMPUTERNAME")
            oP.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' A blank salary becomes "0", which ValidaCapturas then rejects as missing.
    ''' </summary>
    Private Sub txtSueldo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSueldo.LostFocus
        If txtSueldo.Text.Trim = String.Empty Or txtSueldo.Text.Trim = "" Then
            txtSueldo.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' A blank count becomes "0", which the "&lt;= 0" check in ValidaCapturas rejects.
    ''' </summary>
    Private Sub txtPlazas_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlazas.LostFocus
        If txtPlazas.Text.Trim = String.Empty Or txtPlazas.Text.Trim = "" Then
            txtPlazas.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' One key filter shared by the union fee, projection and vales boxes. The keystroke is
    ''' discarded when SoloNumeros returns 0.
    ''' </summary>
    Private Sub txtCoutaSind_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCoutaSind.KeyPress, txtProy_Cextra.KeyPress, txtProy_Dias.KeyPress, txtProy_Horas.KeyPress, txtProy_Importe.KeyPress, txtProy_Pdom.KeyPress, txtValorI.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        Dim tb As TextBox = CType(sender, TextBox)

        tecla = SoloNumeros(tecla, tb.Text)
        If 0 = tecla Then
            e.Handled = True
            Exit Sub
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code unchanged for backspace (8), a digit or a period, and 0 for any other
    ''' character.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        'variable donde se almacena el valor de retorno KeyAsciiS
        Dim KeyAsciiS As Short


        If Keyascii = 8 Then ' si la tecla es la de retroceso
            KeyAsciiS = Keyascii 'continua sin alterar
        ElseIf InStr("1234567890.", Chr(Keyascii)) = 0 Then  ' en caso de que la Nuevatecla sea algun simbolo
            KeyAsciiS = 0
        Else
            KeyAsciiS = Keyascii
        End If
        SoloNumeros = KeyAsciiS 'devuelve el valor de KeyAsciiS

    End Function

#Region " Infomacion de Conceptos "

    ''' <summary>
    ''' Binds a checked list box to a table using the given display and value column names.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    ''' <summary>
    ''' A caption starting with "S", or an empty selection, checks every item; otherwise every item
    ''' is unchecked. The caption swaps between "S" and "Des", so "Seleccionar" becomes
    ''' "Deseleccionar" and back again.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim tempTxt As String
        Dim esSeleccion As Boolean

        tempTxt = Mid(boton.Text, 1, 1)
        esSeleccion = (tempTxt = "S")

        If chkList.CheckedItems.Count = 0 Or esSeleccion Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    Private Sub btnSeleccion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion.Click
        Call selecdeselec(chlCatagoriasDepto, btnSeleccion, 1)
    End Sub

    ''' <summary>
    ''' Sets both the check state and the checked flag for each item.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim a_int As Integer
        For a_int = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(a_int, CheckState.Checked)
            chkList.SetItemChecked(a_int, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim a_int As Integer
        For a_int = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(a_int, CheckState.Unchecked)
            chkList.SetItemChecked(a_int, False)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Replication goes ahead only if the position is not referenced by another department replica
    ''' and has no assigned workers. If the relations cannot be rewritten it stops without marking
    ''' the position; otherwise it marks the position replicated and runs the general staffing
    ''' integration.
    ''' </summary>
    Private Sub btnReplicar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplicar.Click
        Try

            If CLS_GENERAL.ValidaExisteCatPuestoReplica_(_cveempresa.Trim, txtcvePuesto.Text.Trim) = False Then
                If CLS_GENERAL.ValidaExisteTrabReplica(_cveempresa.Trim, txtcvePuesto.Text.Trim) = False Then

                    If Not CargaRelacionReplica() Then Exit Sub
                    CLS_GENERAL.ActualizaCatPuestoReplica_(_cveempresa.Trim, txtcvePuesto.Text.Trim)
                    CLS_GENERAL.IntegraReplicaStaffingGral()
                    lblReplicado.Text = "REPLICADO"
                    lblReplicado.ForeColor = Color.Green
                    MessageBox.Show("Replica Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else
                    MessageBox.Show("Ya Existen Trabajadores Asignados al Puesto, No Procede la Replica", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Else
                MessageBox.Show("El Puesto Tiene Referencia en otro Departamento, No Procede la Replica", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If
        Catch ex As Exception
            MessageBox.Show("btnReplicar : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' First deletes every relation for the position ("B"), then inserts one row ("I") per checked
    ''' category. A Nothing result from any call counts as failure. With nothing checked, only the
    ''' delete runs and the result is True.
    ''' </summary>
    Private Function CargaRelacionReplica() As Boolean
        Dim _Cve_Departamento As String
        Dim x As Integer

        Try
            'SIEMPRE SE BORRA TODO,TRABAJAMOS CON LO QUE SE VAYA A REPLICAR SOLO
            If CLS_GENERAL.ActualizaRelReplica_(_cveempresa.Trim, txtcvePuesto.Text.Trim, "", "B") Is Nothing Then Return False
            With chlCatagoriasDepto.CheckedItems

                If .Count > 0 Then
                    For x = 0 To .Count - 1
                        ' CheckedItems holds row views, so each item is selected in turn to read
                        ' its key through SelectedValue; this moves the list's selection.
                        chlCatagoriasDepto.SelectedItem = .Item(x)
                        _Cve_Departamento = chlCatagoriasDepto.SelectedValue.ToString.Trim
                        If CLS_GENERAL.ActualizaRelReplica_(_cveempresa.Trim, txtcvePuesto.Text.Trim, _Cve_Departamento.Trim, "I") Is Nothing Then Return False
                    Next
                End If
            End With
            Return True
        Catch ex As Exception
            MessageBox.Show("CargaRelacionReplica : " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns the category list, the select-all button and the replicate button on or off together.
    ''' </summary>
    Private Sub HabilitaReplica(ByVal valor As Boolean)
        chlCatagoriasDepto.Enabled = valor
        btnSeleccion.Enabled = valor
        btnReplicar.Enabled = valor
    End Sub

    ''' <summary>
    ''' Checks each list item whose CLAVE_CAT value matches a stored CLAVE_CATEGORIA for this
    ''' position, comparing trimmed values. It compares every relation row against every item and
    ''' never unchecks anything.
    ''' </summary>
    Private Sub MarcaRelReplica()
        Dim rowM As DataRow
        Dim rowR As DataRow
        Dim x As Integer

        Try
            dtRELMARCACAT = CLS_GENERAL.GetRelMarcaReplica(_cveempresa.Trim, cvePuesto.Trim)

            For Each rowM In Me.dtRELMARCACAT.Rows
                For x = 0 To chlCatagoriasDepto.Items.Count - 1
                    rowR = CType(chlCatagoriasDepto.Items(x), DataRowView).Row
                    If Trim(rowM.Item("CLAVE_CATEGORIA")) = Trim(rowR.Item(chlCatagoriasDepto.ValueMember).ToString) Then
                        chlCatagoriasDepto.SetItemChecked(x, True)
                    End If
                Next

            Next
        Catch ex As Exception
            MessageBox.Show("MarcaRelReplica : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
