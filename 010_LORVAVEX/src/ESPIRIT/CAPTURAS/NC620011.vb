' Captures and edits one job position record for a company and department. On load it fills the
' combo boxes from catalog tables and sets defaults. In edit mode ("E") it also loads the stored
' row, writes an audit entry and may lock fields. Accept validates the input, copies every field
' into a new CLS_GENERAL, checks for a duplicate when the department changed, saves and logs
' again. _DeptoOrigen, set while loading, is the shared reference point for the department-change
' check and the save. Callers must set CveEmpresa, cveDepto, cvePuesto, usuario and Operacion
' before Load, because all of them are trimmed without null checks.
Namespace ESPIRIT.CAPTURAS
Public Class NC620011

    ''' <summary>
    ''' dtPUESTOS holds the rows TomaDatos reads the edited record from; dtPUESTOS2 is a separate
    ''' lookup used only by ValidaExiste.
    ''' </summary>
    Dim dtPUESTOS As New DataTable
    Dim dtPUESTOS2 As New DataTable
    Dim dtTIPOFACTOR As New DataTable
    Dim dtDEPARTAMENTOS As New DataTable
    Dim dtOCUPACIONSTPS As New DataTable
    Dim dtPUESTOSJERARQUICOS As New DataTable


    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _cveDepto As String
    Private _cvePuesto As String
    Private _descripcionBITA As String

    Dim mPUESTOS As CLS_GENERAL
    ''' <summary>
    ''' Stays False while SetCatalogosGenerales binds and preselects combos, so the department
    ''' SelectedIndexChanged handler ignores those programmatic changes and only reacts to the user.
    ''' </summary>
    Private _lcontinua As Boolean = False
    Private _DeptoActual As String
    ''' <summary>
    ''' Department the record had when it was loaded; it is empty for a new record. The department
    ''' change handler and the accept logic both compare it with _DeptoActual.
    ''' </summary>
    Private _DeptoOrigen As String
    Private _CveDescDeptoOrigen As String
    Private _CveDescDeptoActual As String
    ''' <summary>
    ''' Lower bound for the base salary in ValidaCapturas, and the default salary shown for a new
    ''' record.
    ''' </summary>
    Private _SALARIO_MINIMO As Double
    ''' <summary>
    ''' When set to "T", ConsultaOrigenOperacion disables the identifying and pay fields after an
    ''' existing record is loaded.
    ''' </summary>
    Public Property OrigenOperacion As String
    ''' <summary>
    ''' Name of the current step in SetCatalogosGenerales, so its error message says which catalog
    ''' or stage failed.
    ''' </summary>
    Private _Paso As String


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
    Public Property cvePuesto() As String
        Get
            Return _cvePuesto
        End Get
        Set(ByVal Value As String)
            _cvePuesto = Value
        End Set
    End Property

    ''' <summary>
    ''' Show is called first so the form is visible before the catalogs load and before Focus is
    ''' attempted.
    ''' </summary>
    Private Sub NC620011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()

            SetCatalogosGenerales()
            ' Enabled only after all binding and the optional TomaDatos call, so the department
            ' handler starts reacting from here on.
            _lcontinua = True

            txtcvePuesto.Focus()
        Catch ex As Exception
            MessageBox.Show("NC620011_Load : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Modal dialogs are left for the caller to dispose after reading DialogResult; a modeless
    ''' instance disposes itself.
    ''' </summary>
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        Try
            _Paso = "Inicializa"
            _SALARIO_MINIMO = CLS_CATALOGOS.GetSalarioMinimoPuestos()
            ' The indexes of these three combos are what gets saved (Vales_Frec, Vales_dias,
            ' vales_tipo), so item order in the designer defines the stored values.
            cmbFrecuencia.SelectedIndex = 0
            cmbDiasMes.SelectedIndex = 0
            cmbTipoValor.SelectedIndex = 0
            txtValorI.Text = "0"

            chkActivo.Checked = True

            _Paso = "Catalogo Factor de Integracion"
            dtTIPOFACTOR = CLS_GENERAL.GetCatTipoFactor(Me.CveEmpresa.Trim())
            cmbTipoFactor.DataSource = dtTIPOFACTOR
            cmbTipoFactor.DisplayMember = "descripcion"
            cmbTipoFactor.ValueMember = "cve6"
            ' SelectedIndex = 0 needs at least one row; an empty catalog throws, and the catch
            ' reports it with the _Paso text.
            cmbTipoFactor.SelectedIndex = 0

            _Paso = "Catalogo Departamentos"
            dtDEPARTAMENTOS = CLS_GENERAL.GetCatDepartamentos(_cveempresa.ToUpper().Trim, "")
            cmbDepartamento.DataSource = dtDEPARTAMENTOS
            cmbDepartamento.DisplayMember = "txt2"
            cmbDepartamento.ValueMember = "cve3"
            cmbDepartamento.SelectedIndex = 0

            ' Preselects the department the caller passed in, overriding the index-0 default just
            ' set.
            cmbDepartamento.SelectedValue = _cveDepto.Trim()

            _Paso = "Catalogo Ocupaciones STPS"
            dtOCUPACIONSTPS = CLS_CATALOGOS.GetCatalogoSTPSOcupaciones()

            cmbOcupacionSTPS.DataSource = dtOCUPACIONSTPS
            cmbOcupacionSTPS.DisplayMember = "CLAVE_DESCRIPCION"
            cmbOcupacionSTPS.ValueMember = "CLAVE"
            cmbOcupacionSTPS.SelectedIndex = 0

            _Paso = "Catalogo Puestos Jerarquicos"
            ' The hierarchy list depends on the caller's company, department and position, so it
            ' is built from those inputs rather than from the combo selection.
            dtPUESTOSJERARQUICOS = CLS_CATALOGOS.GetCatPuestosJerarquicos(_cveempresa.Trim(), _cveDepto.Trim(), _cvePuesto.Trim())

            cmbDependJerar.DataSource = dtPUESTOSJERARQUICOS
            cmbDependJerar.DisplayMember = "DES_PUESTO"
            cmbDependJerar.ValueMember = "CLAVE"
            cmbDependJerar.SelectedIndex = 0

            _Paso = "Fin"

            _DeptoOrigen = ""
            _CveDescDeptoOrigen = ""

            ' Defaults for a new record: the minimum salary and 10 positions. TomaDatos overwrites
            ' both in edit mode.
            txtSueldo.Text = _SALARIO_MINIMO.ToString()
            txtPlazas.Text = "10"

            _Paso = "7"
            ' Only "E" loads an existing record; any other operation leaves the defaults for a new
            ' entry.
            If Me.Operacion = "E" Then
                TomaDatos()
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales (" + _Paso.Trim() + ") : " + ex.Message)
        End Try
    End Sub

    Private Sub TomaDatos()
        ' The key cannot change while editing, because it identifies the row being updated.
        txtcvePuesto.Enabled = False

        dtPUESTOS = CLS_GENERAL.GetCatPuestos(Me.CveEmpresa.Trim(), Me.cveDepto.Trim(), Me.cvePuesto.Trim())

        ' Takes the first row whose cve10 matches the uppercased key. If none matches, (0) throws
        ' and the outer catch reports step "7".
        With dtPUESTOS.Select("cve10 = '" + _cvePuesto.ToUpper.Trim + "'")(0)

            ' Each field follows the same pattern: a DBNull column becomes "" or "0", otherwise
            ' the trimmed stored value is shown.
            txtcvePuesto.Text = IIf(Not IsDBNull(.Item("cve10")), Trim(.Item("cve10")), "")
            txtDescripcion.Text = IIf(Not IsDBNull(.Item("txt6")), Trim(.Item("txt6")), "")
            cmbTipoFactor.SelectedValue = IIf(Not IsDBNull(.Item("txt342")), Trim(.Item("txt342")), "")
            cmbDepartamento.SelectedValue = IIf(Not IsDBNull(.Item("clave_depto")), Trim(.Item("clave_depto")), "")
            ' Captured after assigning the combo, so the origin is whatever value the combo
            ' accepted. Both later department checks compare against it.
            _DeptoOrigen = cmbDepartamento.SelectedValue
            _CveDescDeptoOrigen = cmbDepartamento.SelectedValue & " " & cmbDepartamento.Text.Trim

            cmbDependJerar.SelectedValue = IIf(Not IsDBNull(.Item("cve_puesto_jerarquica")), Trim(.Item("cve_puesto_jerarquica")), "0")
            txtSueldo.Text = IIf(Not IsDBNull(.Item("num9")), Trim(.Item("num9")), "")
            txtPlazas.Text = IIf(Not IsDBNull(.Item("num10")), Trim(.Item("num10")), "")
            txtCuenta.Text = IIf(Not IsDBNull(.Item("txt236")), Trim(.Item("txt236")), "")
            txtActividad1.Text = IIf(Not IsDBNull(.Item("txt237")), Trim(.Item("txt237")), "")
            txtActividad2.Text = IIf(Not IsDBNull(.Item("txt238")), Trim(.Item("txt238")), "")
            txtCoutaSind.Text = IIf(Not IsDBNull(.Item("cuota_sindical")), Trim(.Item("cuota_sindical")), "0")
            cmbOcupacionSTPS.SelectedValue = IIf(Not IsDBNull(.Item("CVE_STPS_OCUPACION")), Trim(.Item("CVE_STPS_OCUPACION")), "")
            txtProy_Importe.Text = IIf(Not IsDBNull(.Item("PROY_IMPORTE")), Trim(.Item("PROY_IMPORTE")), "0")
            txtProy_Dias.Text = IIf(Not IsDBNull(.Item("PROY_DIAS")), Trim(.Item("PROY_DIAS")), "0")
            txtProy_Horas.Text = IIf(Not IsDBNull(.Item("PROY_HORAS")), Trim(.Item("PROY_HORAS")), "0")
            txtProy_Pdom.Text = IIf(Not IsDBNull(.Item("PROY_PDOM")), Trim(.Item("PROY_PDOM")), "0")
            txtProy_Cextra.Text = IIf(Not IsDBNull(.Item("PROY_CEXTRA")), Trim(.Item("PROY_CEXTRA")), "0")
            ' The stored column is an index, matching what btnAceptar saves, and implicit
            ' conversion turns it into SelectedIndex. A value outside the item range would throw.
            cmbFrecuencia.SelectedIndex = IIf(Not IsDBNull(.Item("VALES_FRECUENCIA")), Trim(.Item("VALES_FRECUENCIA")), 0)
            cmbDiasMes.SelectedIndex = IIf(Not IsDBNull(.Item("VALES_MES")), Trim(.Item("VALES_MES")), 0)
            cmbTipoValor.SelectedIndex = IIf(Not IsDBNull(.Item("VALES_TIPO")), Trim(.Item("VALES_TIPO")), 0)
            txtValorI.Text = IIf(Not IsDBNull(.Item("VALES_VALOR")), Trim(.Item("VALES_VALOR")), "0")
            txtTopesm.Text = IIf(Not IsDBNull(.Item("TOPE_SM")), Trim(.Item("TOPE_SM")), "0")
            ' Only the exact text "SI" marks the position active.
            chkActivo.Checked = IIf(.Item("ACTIVO") = "SI", True, False)


            ' TomaDatos only runs when Operacion is "E", so this entry always reads EDITAR; it
            ' records the state of the record as opened.
            _descripcionBITA = "CATALOGO PUESTOS, Operacion: " & IIf(Operacion.Trim() = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " + Me.CveEmpresa.Trim
            _descripcionBITA &= ", Departamento: " & cmbDepartamento.SelectedValue.Trim() & "-" & cmbDepartamento.Text.Trim
            _descripcionBITA += ", Puesto : " + Me.cvePuesto.Trim + "-" + txtDescripcion.Text.Trim
            _descripcionBITA &= ", Factor : " & cmbTipoFactor.SelectedValue.Trim() & "-" & cmbTipoFactor.Text.Trim
            _descripcionBITA += ", Cuenta : " + txtCuenta.Text.Trim
            _descripcionBITA += ", Plazas : " + txtPlazas.Text.Trim
            _descripcionBITA += ", Cuota Sindical : " + txtCoutaSind.Text.Trim
            _descripcionBITA += ", Depto. Origen : " + _DeptoOrigen.Trim()
            _descripcionBITA += ", STPS Ocupacion : " + cmbOcupacionSTPS.Text.Trim()
            _descripcionBITA += ", Proy. Importe : " + txtProy_Importe.Text.Trim()
            _descripcionBITA += ", Proy. Dias : " + txtProy_Dias.Text.Trim()
            _descripcionBITA += ", Proy. Horas : " + txtProy_Horas.Text.Trim()
            _descripcionBITA += ", Proy. P. Dom.: " + txtProy_Pdom.Text.Trim()
            _descripcionBITA += ", Proy. C. Extra : " + txtProy_Cextra.Text.Trim()
            _descripcionBITA += ", Jerarquica : " + cmbDependJerar.Text.Trim()
            _descripcionBITA += ", Tope SM : " + txtTopesm.Text.Trim()
            _descripcionBITA &= ", Activo : " & IIf(chkActivo.Checked, "SI", "NO")

            ' Writes the audit entry for opening the record before any user edits.
            CreaBitacora()

            ' Runs after all values are filled, so locked fields still show their loaded values.
            ConsultaOrigenOperacion()

        End With

    End Sub

    ''' <summary>
    ''' Only "T" locks fields; positions, projections, voucher settings, cap and active flag stay
    ''' editable.
    ''' </summary>
    Private Sub ConsultaOrigenOperacion()
        If _OrigenOperacion = "T" Then
            cmbDepartamento.Enabled = False
            txtcvePuesto.Enabled = False
            txtDescripcion.Enabled = False
            cmbTipoFactor.Enabled = False
            txtSueldo.Enabled = False
            txtCuenta.Enabled = False
            txtCoutaSind.Enabled = False
            cmbOcupacionSTPS.Enabled = False
            cmbDependJerar.Enabled = False
            txtActividad1.Enabled = False
            txtActividad2.Enabled = False
        End If
    End Sub


    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh CLS_GENERAL on each click, so no values carry over from an earlier save attempt.
        mPUESTOS = New CLS_GENERAL

        If ValidaCapturas() Then

            Try
                With mPUESTOS

                    .CveEmpresa = _cveempresa.Trim
                    .CveDepartamento = cmbDepartamento.SelectedValue
                    ' Recomputed at save time from the combo, because the user may have changed it
                    ' after any earlier event set it.
                    _DeptoActual = cmbDepartamento.SelectedValue

                    .CvePuesto = txtcvePuesto.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .TipoFactor = cmbTipoFactor.SelectedValue
                    ' Numeric fields are passed as trimmed text; ValidaCapturas has already
                    ' checked the salary and set empty projections to "0".
                    .SueldoBase = txtSueldo.Text.Trim
                    .Plazas = txtPlazas.Text.Trim
                    .Cuenta = txtCuenta.Text.Trim
                    .Actividad1 = txtActividad1.Text.Trim
                    .Actividad2 = txtActividad2.Text.Trim

                    .Usuario = _usuario.Trim
                    .CuotaSindical = txtCoutaSind.Text.Trim
                    ' Sends the department the record came from (empty for a new one), so the save
                    ' can relate old and new department.
                    .CveDeptoOrigen = _DeptoOrigen.Trim()


                    .CveOcupacionSTPS = cmbOcupacionSTPS.SelectedValue

                    .Proy_Importe = txtProy_Importe.Text.Trim
                    .Proy_Dias = txtProy_Dias.Text.Trim
                    .Proy_Horas = txtProy_Horas.Text.Trim
                    .Proy_Pdom = txtProy_Pdom.Text.Trim
                    .Proy_Cextra = txtProy_Cextra.Text.Trim
                    .CvePuestoJerarquico = cmbDependJerar.SelectedValue
                    .Vales_Frec = cmbFrecuencia.SelectedIndex
                    .Vales_dias = cmbDiasMes.SelectedIndex
                    .vales_tipo = cmbTipoValor.SelectedIndex
                    .vales_importe = txtValorI.Text.Trim

                    .Activo = IIf(chkActivo.Checked, "SI", "NO")
                    .Tope_SM = txtTopesm.Text.Trim

                    ' The duplicate lookup runs only when the department differs from the origin.
                    ' For a new record the origin is "", so any chosen department triggers it.
                    ' Example: editing a position from department "01" moved to "02" calls
                    ' BuscaDeptoPuestosByEmpresa; any answer other than "NO" blocks the save with
                    ' the "already exists" message.
                    Dim lvalida As String = "NO"

                    If _DeptoOrigen.Trim() <> _DeptoActual.Trim Then
                        lvalida = mPUESTOS.BuscaDeptoPuestosByEmpresa()
                    End If

                    If lvalida = "NO" Then
                        ' The position is saved first, then IntegraStaffingGral runs on the same
                        ' populated object.
                        mPUESTOS.ActualizaPuestos()
                        mPUESTOS.IntegraStaffingGral()


                        ' The post-save audit text adds the voucher fields, which the load-time
                        ' entry does not include.
                        _descripcionBITA = "CATALOGO PUESTOS, GRABAR Operacion: " & IIf(Operacion.Trim() = "A", "ALTA", "EDITAR")
                        _descripcionBITA += ", Empresa: " + Me.CveEmpresa.Trim
                        _descripcionBITA &= ", Departamento: " & cmbDepartamento.SelectedValue.Trim() & "-" & cmbDepartamento.Text.Trim
                        _descripcionBITA += ", Puesto : " + Me.txtcvePuesto.Text.Trim + "-" + txtDescripcion.Text.Trim
                        _descripcionBITA &= ", Factor : " & cmbTipoFactor.SelectedValue.Trim() & "-" & cmbTipoFactor.Text.Trim
                        _descripcionBITA += ", Cuenta : " + txtCuenta.Text.Trim
                        _descripcionBITA += ", Plazas : " + txtPlazas.Text.Trim
                        _descripcionBITA += ", Cuota Sindical : " + txtCoutaSind.Text.Trim
                        _descripcionBITA += ", Proy. Importe : " + txtProy_Importe.Text.Trim
                        _descripcionBITA += ", Proy. Dias : " + txtProy_Dias.Text.Trim
                        _descripcionBITA += ", Proy. Horas : " + txtProy_Horas.Text.Trim
                        _descripcionBITA += ", Proy. P. Dom.: " + txtProy_Pdom.Text.Trim
                        _descripcionBITA += ", Proy. C. Extra : " + txtProy_Cextra.Text.Trim
                        _descripcionBITA += ", Jerarquica : " + cmbDependJerar.Text.Trim
                        _descripcionBITA += ", Vales Frec. : " + cmbFrecuencia.Text.Trim()
                        _descripcionBITA += ", Vales Mes : " + cmbDiasMes.Text.Trim()
                        _descripcionBITA += ", Vales Tipo : " + cmbTipoValor.Text.Trim()
                        _descripcionBITA += ", Vales Valor : " + txtValorI.Text.Trim()
                        _descripcionBITA += ", Tope en SM : " + txtTopesm.Text.Trim()
                        _descripcionBITA &= ", Activo : " & IIf(chkActivo.Checked, "SI", "NO")

                        CreaBitacora()

                        ' Reached only after both saves and the audit call. An exception in either
                        ' save skips the audit and goes to the catch below.
                        MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("El Puesto ya Existe en el departamento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " + ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Looks up the typed key in the position catalog and clears it if it already exists. Single
    ''' quotes are doubled so a key containing an apostrophe cannot break the Select filter.
    ''' </summary>
    Private Sub ValidaExiste()

        Dim Miclave As String = txtcvePuesto.Text.Trim
        dtPUESTOS2 = CLS_GENERAL.GetCatPuestos(Me.CveEmpresa.Trim(), Me.cveDepto.Trim(), Me.cvePuesto.Trim())

        If dtPUESTOS2.Select("cve10" + "='" + txtcvePuesto.Text.Trim.Replace("'", "''") + "'").Length > 0 Then
            MessageBox.Show("El puesto ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcvePuesto.Text = ""
            txtcvePuesto.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Key and description are checked as one chain, so at most one of those two messages appears.
    ''' The salary is checked separately, so a second message can follow. Example: with a minimum of
    ''' 200, "150" passes the numeric test and fails the minimum test. Empty projection fields are
    ''' set to "0" even when validation fails.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean

        Dim lValida As Boolean = True

        If txtcvePuesto.Text.Trim = "" Then
            lValida = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcvePuesto.Focus()
        ElseIf txtDescripcion.Text.Trim() = "" Then
            lValida = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
        End If
        ' OrElse stops at the first true test, so CDbl only runs on text already known to be
        ' non-empty and numeric.
        If txtSueldo.Text.Trim = String.Empty OrElse Not IsNumeric(txtSueldo.Text.Trim) OrElse CDbl(txtSueldo.Text.Trim) = 0 Then
            lValida = False
            MessageBox.Show("Debe capturar : Sueldo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtSueldo.Focus()
        ElseIf CDbl(txtSueldo.Text.Trim) < _SALARIO_MINIMO Then
            lValida = False
            MessageBox.Show("Sueldo Base no puede ser menor a Salario Minimo : " & _SALARIO_MINIMO.ToString.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtSueldo.Focus()
        End If

        If txtProy_Importe.Text.Trim = String.Empty Then txtProy_Importe.Text = "0"
        If txtProy_Dias.Text.Trim = String.Empty Then txtProy_Dias.Text = "0"
        If txtProy_Horas.Text.Trim = String.Empty Then txtProy_Horas.Text = "0"
        If txtProy_Pdom.Text.Trim = String.Empty Then txtProy_Pdom.Text = "0"
        If txtProy_Cextra.Text.Trim = String.Empty Then txtProy_Cextra.Text = "0"


        Return lValida
    End Function

    Private Sub txtcvePuesto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcvePuesto.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        'INSERTA BITACORA

        Try
            Dim mPARAM As New CLS_PARAMETROS
            ' Mid is 1-based: keeps characters 1 through 2000 and leaves shorter text unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With mPARAM
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                ' The login comes from the global gUSUARIO, not from the usuario property this
                ' form was given.
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                ' Failures are shown but not rethrown, so a logging error does not stop the
                ' caller's success message.
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An emptied salary becomes "0" so later numeric checks get a number; ValidaCapturas still
    ''' rejects zero.
    ''' </summary>
    Private Sub txtSueldo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSueldo.LostFocus
        If txtSueldo.Text.Trim = String.Empty Or txtSueldo.Text.Trim = "" Then
            txtSueldo.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' An emptied positions field becomes "0" instead of being saved as blank text.
    ''' </summary>
    Private Sub txtPlazas_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlazas.LostFocus
        If txtPlazas.Text.Trim = String.Empty Or txtPlazas.Text.Trim = "" Then
            txtPlazas.Text = "0"
        End If
    End Sub


    ''' <summary>
    ''' One numeric key filter shared by the projection, union fee, voucher value and cap boxes. A
    ''' zero from SoloNumeros sets Handled, which discards the key. Example: "a" (97) is rejected,
    ''' while "5" and backspace pass.
    ''' </summary>
    Private Sub txtCoutaSind_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProy_Dias.KeyPress, txtProy_Cextra.KeyPress, txtProy_Horas.KeyPress, txtProy_Importe.KeyPress, txtProy_Pdom.KeyPress, txtCoutaSind.KeyPress, txtValorI.KeyPress, txtTopesm.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = SoloNumeros(Keyascii, DirectCast(sender, TextBox).Text)
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Backspace (code 8) is allowed so users can delete. Otherwise only characters found in the
    ''' digit-and-period set pass, and everything else returns 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        ElseIf InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function

    ''' <summary>
    ''' Runs only after load finishes. When the user picks a department other than the origin, the
    ''' reference check for the origin department and key runs; a "NO" answer reverts the selection.
    ''' The revert raises this event again, but then the current and origin departments match, so no
    ''' second check or message happens.
    ''' </summary>
    Private Sub cmbDepartamento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDepartamento.SelectedIndexChanged
        If _lcontinua Then
            _DeptoActual = cmbDepartamento.SelectedValue
            _CveDescDeptoActual = cmbDepartamento.SelectedValue & " " & cmbDepartamento.Text.Trim

            If _DeptoActual.Trim() <> _DeptoOrigen.Trim() Then
                Dim lregresa As String = CLS_GENERAL.GetCatPuestosBuscaReferencias(CveEmpresa.Trim(), _DeptoOrigen.Trim(), txtcvePuesto.Text.Trim).Trim()

                If lregresa = "NO" Then
                    MessageBox.Show("Existen Referencias del Departamento " + _DeptoOrigen.Trim() + " y Puesto " + txtcvePuesto.Text.Trim() + " No Procede el cambio al Departamento " + _DeptoActual.Trim(), "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    cmbDepartamento.SelectedValue = _DeptoOrigen.Trim()
                End If
            End If
        End If
    End Sub


End Class
End Namespace
