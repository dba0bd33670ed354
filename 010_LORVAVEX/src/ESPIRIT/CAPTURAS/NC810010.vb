' Captures or edits one worker requisition in a Windows form and hands it to
' CLS_RequisicionTrabajadorBAL for saving. On load the company and state catalogs are bound. If
' the caller set RequisicionInfo beforehand, its values are copied into the controls; otherwise a
' fresh record is used. Combos cascade through SelectedIndexChanged: company fills branches,
' branch fills departments and the substitute list, department fills positions, and position fills
' employee types and the factor kept in FactorIntegracion. Saving runs FormIsValid, copies every
' control back into the record, and closes the form when Save returns more than zero.
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports LORVAVEX.ESPIRIT.CAPTURAS
Imports LORVAVEX.ESPIRIT.Layers
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.PROCNASA.BAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.Components

Namespace ESPIRIT.CAPTURAS
Public Class NC810010

#Region "Global Variables"
    ''' <summary>
    ''' Multiplier applied to the daily salary to get the integrated daily salary. PuestoComboBox's
    ''' handler sets it and SalarioDiarioTextBox's handler reads it, so it stays 0 until a position
    ''' with a factor has been picked.
    ''' </summary>
    Private FactorIntegracion As Double = 0
    Dim sueldoMensual
    ''' <summary>
    ''' Record being edited. The caller may set it through RequisicionInfo before the form loads;
    ''' otherwise Load creates an empty one, and SaveButton_Click writes every field into it.
    ''' </summary>
    Private m_RequisicionInfo As CLS_RequisicionTrabajadorInfo
#End Region

#Region "Propiedades"


    ''' <summary>
    ''' Must be assigned before the form is shown to open it in edit mode. NC810010_Load decides
    ''' between new and edit by whether this is still Nothing.
    ''' </summary>
    Public Property RequisicionInfo() As CLS_RequisicionTrabajadorInfo
        Set(ByVal value As CLS_RequisicionTrabajadorInfo)
            Me.m_RequisicionInfo = value
        End Set
        Get
            Return Me.m_RequisicionInfo
        End Get
    End Property

#End Region

#Region "Form Events"
    Private Sub NC810010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Catalogs are bound before edit mode runs, because LoadEditMode selects rows that
            ' exist only once the company list, and through its events the lists that depend on
            ' it, are filled.
            Me.LoadCatalogos()
            If m_RequisicionInfo Is Nothing Then
                m_RequisicionInfo = New CLS_RequisicionTrabajadorInfo()
            Else
                Me.LoadEditMode()
            End If

        Catch ex As Exception
            ' Errors from the catalog loads, rethrown by LoadCatalogos, end up here as a plain
            ' message, and the form still opens.
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub CompaniaComboBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CompaniaComboBox.KeyPress, SustituyeAComboBox.KeyPress, DepartamentoComboBox.KeyPress, PuestoComboBox.KeyPress, TipoEmpleadoComboBox.KeyPress
        ' Replaces every typed character in these lookup combos, so their value changes only by
        ' picking from the list.
        e.KeyChar = ""
    End Sub

    Private Sub CompaniaComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CompaniaComboBox.SelectedIndexChanged
        Try
            ' Runs when the company list is first bound and on each later pick. ValueMember is
            ' already set at that point, so SelectedValue is the company key and not a whole row.
            Dim dt = CLS_CATALOGOS.GetCatalogoSucursalesByEmpresa(Me.CompaniaComboBox.SelectedValue.ToString.Trim())
            ' Column 2 becomes "key-description" text. Save stores this text, and SeleccionaClave
            ' matches it again when editing.
            TrimDataSource(dt, 1, 2)
            Me.SucursalComboBox.ValueMember = dt.Columns(1).ColumnName
            Me.SucursalComboBox.DisplayMember = dt.Columns(2).ColumnName
            Me.SucursalComboBox.DataSource = dt
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub SucursalComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SucursalComboBox.SelectedIndexChanged
        Try
            ' The department list is filtered by company only, but it is rebuilt on every branch
            ' change. Single quotes in the key are doubled so the value stays inside its SQL
            ' string literal.
            Dim dt = SqlHelper.ExecuteDatatable(String.Format("SELECT RTRIM(CVE3) +'-'+ RTRIM(TXT2) AS DESCRIPCION, RTRIM(CVE3) AS CLAVE FROM DBENC2 WHERE CLAVE_EMPRESA = '{0}'", Replace(Me.CompaniaComboBox.SelectedValue.ToString.Trim(), "'", "''")), PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST)
            Me.DepartamentoComboBox.DisplayMember = "DESCRIPCION"
            Me.DepartamentoComboBox.ValueMember = "CLAVE"
            Me.DepartamentoComboBox.DataSource = dt

            ' Workers for the chosen company and branch, offered as the person this requisition
            ' replaces.
            Dim dt2 = CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupoPfl(Me.CompaniaComboBox.SelectedValue, Me.SucursalComboBox.SelectedValue)
            TrimDataSource(dt2, "CLAVE_TRABAJADOR", "nombre_completo")
            Dim dr = dt2.NewRow()
            ' A blank first row lets the user choose nobody. Its key is DBNull, which
            ' SaveButton_Click turns into an empty string.
            dt2.Rows.InsertAt(dr, 0)

            Me.SustituyeAComboBox.ValueMember = "CLAVE_TRABAJADOR"
            Me.SustituyeAComboBox.DisplayMember = "nombre_completo"
            Me.SustituyeAComboBox.DataSource = dt2
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub DepartamentoComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DepartamentoComboBox.SelectedIndexChanged
        Try
            Dim dt = SqlHelper.ExecuteDatatable(String.Format("SELECT RTRIM(CVE10) AS CVE, RTRIM(CVE10) +'-'+ RTRIM(TXT6) AS DESCRIPCION, RTRIM(TXT342) AS TIPOFACTOR FROM DBENC5 WHERE CLAVE_EMPRESA = '{0}' AND CLAVE_DEPTO = '{1}'", Replace(Me.CompaniaComboBox.SelectedValue.ToString.Trim, "'", "''"), Replace(Me.DepartamentoComboBox.SelectedValue.ToString.Trim, "'", "''")), PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST)
            Me.PuestoComboBox.DisplayMember = "DESCRIPCION"
            Me.PuestoComboBox.ValueMember = "CVE"
            Me.PuestoComboBox.DataSource = dt

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub PuestoComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PuestoComboBox.SelectedIndexChanged
        Try
            ' TIPOFACTOR comes from the DBENC5 row bound to the selected position. It selects
            ' which employee types apply.
            Dim strTipoFactor As String = Me.PuestoComboBox.SelectedItem("TIPOFACTOR")


            Dim cmd As String = String.Format("SELECT Num_Doc, RTRIM(CVE6) AS CLAVE, RTRIM(CVE6) +'-'+ RTRIM(CVE7) AS TIPOEMPLEADO , RTRIM(TXT4) AS DESCRIPCION FROM DBENC4 WHERE CVE6 = '{0}'", Replace(strTipoFactor, "'", "''"))
            Dim dt = SqlHelper.ExecuteDatatable(cmd, PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST)
            Me.TipoEmpleadoComboBox.DisplayMember = "TIPOEMPLEADO"
            Me.TipoEmpleadoComboBox.ValueMember = "CLAVE"
            Me.TipoEmpleadoComboBox.DataSource = dt

            ' The factor is read for the Num_Doc of the first employee type returned. If no type
            ' matches, Rows(0) throws, the message is shown, and FactorIntegracion keeps its
            ' previous value.
            cmd = "select num7 as FactorIntegracion from dbDET4 where cve9 <= 1 and num_doc = " & dt.Rows(0)("Num_Doc") & ""
            Me.FactorIntegracion = SqlHelper.ExecuteScalar(cmd, PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try

            ' FormIsValid has already shown the reason and focused the field, so nothing more is
            ' needed here.
            If Not FormIsValid() Then
                Exit Sub
            End If

            With Me.m_RequisicionInfo
                .año_Emisión = Me.AñoEmisionTextBox.Text.Trim
                .apellido_Materno = Me.ApellidoMaternoTextBox.Text.Trim
                .apellido_Paterno = Me.ApellidoPaternoTextBox.Text.Trim
                .avisar_A = Me.AvisarATextBox.Text.Trim
                .calle = Me.CalleTextBox.Text.Trim
                .codigo_Postal = Me.CodigoPostalTextBox.Text.Trim
                .colonia = Me.ColoniaTextBox.Text.Trim
                .contrato_Por = Me.ContratoxTextBox.Text.Trim
                ' Only the exact item "SI" counts as having credit; any other choice stores False.
                .Credito_FONACOT = IIf(Me.CreditoFonacotComboBox.SelectedItem = "SI", True, False)
                .credito_Infonavit = IIf(Me.CreditoInfonavitComboBox.SelectedItem = "SI", True, False)
                .cuenta_Banco = Me.CuentadeBancoTextBox.Text.Trim
                .CURP = Me.CurpTextBox.Text.Trim

                ' Each combo's selected row view is read directly. This keeps the display text,
                ' not the ValueMember key, in the record.
                Dim drCmp As DataRowView = Me.CompaniaComboBox.SelectedItem
                Dim drSuc As DataRowView = Me.SucursalComboBox.SelectedItem
                Dim drDep As DataRowView = Me.DepartamentoComboBox.SelectedItem
                Dim drPst As DataRowView = Me.PuestoComboBox.SelectedItem

                ' The column indexes point at each query's display column. For company and branch
                ' this is column 2, rewritten to "key-description"; for department it is
                ' DESCRIPCION at 0, and for position it is DESCRIPCION at 1. LoadEditMode finds
                ' rows by this same text.
                .cve_Empresa = drCmp.Row.Item(2)
                .cve_Sucursal = drSuc.Row.Item(2)
                .cve_Departamento = drDep.Row.Item(0)
                .cve_Puesto = drPst.Row.Item(1)

                .documento_Probatorio = Me.DocumentoProbatorioTextBox.Text.Trim
                .edad = Me.EdadTextBox.Text.Trim
                .eMail = Me.eMailTextBox.Text.Trim
                .estado = Me.cmbEstado.Text.Trim
                .estado_Civil = Me.EstadoCivilTextBox.Text.Trim
                .fecha_Ingerso = Me.FechaIngresoDateTimePicker.Value
                .Fecha_Nacimiento = Me.FechaNacimientoDateTimePicker.Value
                .fecha_Nacimiento_1 = Me.FechaNacimiento1DateTimePicker.Value
                .fecha_Nacimiento_2 = Me.FechaNacimiento2DateTimePicker.Value
                .fecha_Nacimiento_3 = Me.FechaNacimiento3DateTimePicker.Value
                .fecha_Nacimiento_4 = Me.FechaNacimiento4DateTimePicker.Value
                .fecha_Vencimiento = Me.FechaVencimientoDateTimePicker.Value
                .IMSS = Me.ImssTextBox.Text.Trim
                .institución_Educativa = Me.InstitucioneducativoTextBox1.Text.Trim
                .lugar_Nacimiento = Me.LugarNacimientoTextBox.Text.Trim
                .municipio = Me.MunicipioTextBox.Text.Trim
                .nivel_Maximo_Estudios = Me.NivelMaximoEstudioTextBox.Text.Trim
                .nombre_Carrera = Me.NombreCarreraTextBox.Text.Trim
                .nombre_Conyugue = Me.NombreConyugueTextBox.Text.Trim
                .nombre_Hijos_2 = Me.NombreHijos2TextBox.Text.Trim
                .nombre_Hijos_3 = Me.NombreHijos3TextBox.Text.Trim
                .nombre_Hijos_4 = Me.NombreHijos4TextBox.Text.Trim
                .nombre_Hijos1 = Me.NombreHijos1TextBox.Text.Trim
                .nombre_Madre = Me.NombreMadreTextBox.Text.Trim
                .nombre_Padre = Me.NombrePadreTextBox.Text.Trim
                .Nombres = Me.NombreTextBox.Text.Trim
                ' When the answer is not "SI", the credit number is stored as 0, whatever the
                ' textbox holds.
                .numero_Credito_FONACOT = IIf(Me.CreditoFonacotComboBox.SelectedItem = "SI", Me.CreditoFonacotrTextBox.Text.Trim, 0)
                .numero_Credito_Infonavit = IIf(Me.CreditoInfonavitComboBox.SelectedItem = "SI", Me.NumeroCreditoTextBox.Text.Trim, 0)
                .numero_Exterior = Me.NumeroExteriorTextBox.Text.Trim
                .numero_interior = Me.NumeroInteriorTextBox.Text.Trim
                .RFC_y_Homoclave = Me.RFCTextBox.Text.Trim
                .salario_Diario = Me.SalarioDiarioTextBox.Text.Trim
                .salario_Diario_Integrado = Me.SalarioDiarioIntegradoTextBox.Text.Trim
                .sexo = Me.SexoTextBox.SelectedItem.ToString.Trim
                .sueldo_Mensual = Me.SueldoMensualTextBox.Text.Trim

                ' The blank first row of the substitute list has a DBNull key; it is saved as an
                ' empty string.
                .sustituye_A = IIf(IsDBNull(Me.SustituyeAComboBox.SelectedValue), "", Me.SustituyeAComboBox.SelectedValue)

                .telefono = Me.TelefonosTextBox.Text.Trim
                Dim drTpoEmp As DataRowView = Me.TipoEmpleadoComboBox.SelectedItem
                ' Column 2 is the TIPOEMPLEADO "key-description" text, matched again by
                ' SeleccionaClave in edit mode.
                .tipo_Empleado = drTpoEmp.Row.Item(2)
                .UMF = Me.UMFTextBox.Text.Trim
                ' Every saved requisition is marked active, whether new or edited.
                .activo = True

                .tipo_Contrato = Me.TipoContratoComboBox.SelectedItem
            End With

            Dim bal As CLS_RequisicionTrabajadorBAL = New CLS_RequisicionTrabajadorBAL()

            ' A result above zero is treated as saved. A successful save closes with
            ' DialogResult.Cancel, the same result ExitButton_Click gives.
            If bal.Save(Me.m_RequisicionInfo) > 0 Then
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            Else
                MessageBox.Show("No Guardado")
            End If



        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ExitButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SueldoMensualTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SueldoMensualTextBox.KeyPress, SalarioDiarioTextBox.KeyPress, SalarioDiarioIntegradoTextBox.KeyPress, EdadTextBox.KeyPress, CodigoPostalTextBox.KeyPress, AñoEmisionTextBox.KeyPress
        ' Backspace is let through first; otherwise it would fail the digit test below.
        If String.Compare(vbBack, e.KeyChar) = 0 Then Exit Sub
        ' Only digits and "." survive in salary, age, postal code and year fields. Any other key
        ' is replaced, so the character is not inserted.
        If Not IsNumeric(e.KeyChar) And String.Compare(".", e.KeyChar) <> 0 Then e.KeyChar = ""
    End Sub

    Private Sub CreditoInfonavitComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CreditoFonacotComboBox.SelectedIndexChanged, CreditoInfonavitComboBox.SelectedIndexChanged
        ' One handler serves both credit combos and tells them apart by control name, so renaming
        ' either control stops its branch from running.
        Dim nameObj As String = CType(sender, ComboBox).Name
        Select Case nameObj
            Case "CreditoInfonavitComboBox"
                If CreditoInfonavitComboBox.SelectedItem = "SI" Then
                    NumeroCreditoTextBox.ReadOnly = False
                Else
                    NumeroCreditoTextBox.ReadOnly = True
                End If
            Case "CreditoFonacotComboBox"
                If CreditoFonacotComboBox.SelectedItem = "SI" Then
                    CreditoFonacotrTextBox.ReadOnly = False
                Else
                    CreditoFonacotrTextBox.ReadOnly = True
                End If
        End Select
    End Sub

    Private Sub CodigoPostalTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CodigoPostalTextBox.TextChanged
        Try
            ' Runs on every keystroke. A partial code with no rows makes Rows(0) throw, and the
            ' empty Catch leaves state and municipality as they were until a full code matches.
            Dim dt As DataTable = (New CLS_TRABAJADOR).GetCodigosPostales(CodigoPostalTextBox.Text)
            ' The state combo is keyed by abreviacion, so the first matching row selects the state
            ' by value.
            cmbEstado.SelectedValue = dt.Rows(0).Item("abreviacion")
            MunicipioTextBox.Text = dt.Rows(0).Item("desmun").trim
        Catch ex As Exception

        End Try

    End Sub

    Private Sub SueldoMensualTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SueldoMensualTextBox.TextChanged
        If Not String.IsNullOrEmpty(SueldoMensualTextBox.Text) Then
            ' Integer division by 30 after CLng rounding, e.g. 10000 gives 333 and is shown as
            ' "333.00"; 45000 gives "1,500.00". Setting this text fires the daily-salary handler
            ' below.
            Me.SalarioDiarioTextBox.Text = Format((CLng(SueldoMensualTextBox.Text) \ 30), "##,##0.00")
        End If
    End Sub

    Private Sub SalarioDiarioTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalarioDiarioTextBox.TextChanged
        If Not String.IsNullOrEmpty(SalarioDiarioTextBox.Text) Then
            ' The formatted daily text is parsed back with CDbl, e.g. "1,500.00" times a factor of
            ' 1.05 gives "1,575.00". Before a position is picked the factor is 0, so this shows
            ' "0.00".
            Me.SalarioDiarioIntegradoTextBox.Text = Format((CDbl(SalarioDiarioTextBox.Text) * Me.FactorIntegracion), "##,##0.00")
        End If
    End Sub

    Private Sub FechaNacimientoDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FechaNacimientoDateTimePicker.ValueChanged
        ' Only calendar years are subtracted. Someone born in December shows one year more than
        ' their age until their birthday.
        EdadTextBox.Text = Now.Year - FechaNacimientoDateTimePicker.Value.Year
    End Sub

    Private Sub NombreTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NombreTextBox.KeyPress, ApellidoPaternoTextBox.KeyPress, ApellidoMaternoTextBox.KeyPress
        ' Letters typed into the name fields are changed to upper case as they are entered.
        If Char.IsLetter(e.KeyChar) Then
            Dim tmpChar As String = e.KeyChar
            e.KeyChar = tmpChar.ToUpper()
        End If

    End Sub

    Private Sub ContratoxTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContratoxTextBox.Validating
        ' Leaving the contract field recomputes the expiry date from the days written in it.
        CalcularFechaVencimiento()
    End Sub

    Private Sub RFCTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RFCTextBox.Validating
        Try
            ' The RFC is rebuilt whenever its box loses focus, so all three name parts are
            ' required first. e.Cancel is never set, so focus still moves on after the message.
            If String.IsNullOrEmpty(NombreTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                NombreTextBox.Focus()
                Throw New Exception("El campo Nombres es obligatorio")
            ElseIf String.IsNullOrEmpty(ApellidoPaternoTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                ApellidoPaternoTextBox.Focus()
                Throw New Exception("El campo Apellido Paterno es obligatorio")
            ElseIf String.IsNullOrEmpty(ApellidoMaternoTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                ApellidoMaternoTextBox.Focus()
                Throw New Exception("El campo Apellido Materno es obligatorio")
            Else
                ' The RFC is computed from upper-cased, trimmed names and the birth date. It
                ' overwrites whatever the user typed.
                Dim strRFC As String = MOD_FUNCIONES.CalculoRFCNuevo(Me.NombreTextBox.Text.Trim.ToUpper, Me.ApellidoPaternoTextBox.Text.Trim.ToUpper, Me.ApellidoMaternoTextBox.Text.Trim.ToUpper, Me.FechaNacimientoDateTimePicker.Value)
                Me.RFCTextBox.Text = strRFC
                ' The first ten characters of the RFC are copied into the CURP box. A result
                ' shorter than ten throws, and the Catch below shows the error.
                Me.CurpTextBox.Text = strRFC.Substring(0, 10)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub FechaIngresoDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FechaIngresoDateTimePicker.ValueChanged
        ' Changing the hire date moves the expiry date by the same number of contract days.
        CalcularFechaVencimiento()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub LoadCatalogos()
        Try
            Dim dt As DataTable = CLS_CATALOGOS.GetCatalogoCompanias
            ' Trims every cell, then rewrites column 2 as "column1-column2". Members are set
            ' before DataSource so the company handler sees a key when binding fires it.
            TrimDataSource(dt, 1, 2)
            Me.CompaniaComboBox.ValueMember = dt.Columns(1).ColumnName
            Me.CompaniaComboBox.DisplayMember = dt.Columns(2).ColumnName
            Me.CompaniaComboBox.DataSource = dt

            Dim dt2 As DataTable = CLS_CATALOGOS.GetCatalogoEstados2
            Dim dr = dt2.NewRow()
            ' A blank first state lets the combo show no state until a postal code or edit mode
            ' selects one.
            dt2.Rows.InsertAt(dr, 0)
            Me.cmbEstado.DataSource = dt2
            Me.cmbEstado.DisplayMember = "descripcion"
            Me.cmbEstado.ValueMember = "abreviacion"

        Catch ex As Exception
            ' Only the message survives; NC810010_Load catches and shows it.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub LoadEditMode()
        With Me.m_RequisicionInfo
            Me.AñoEmisionTextBox.Text = .año_Emisión
            Me.ApellidoMaternoTextBox.Text = .apellido_Materno
            Me.ApellidoPaternoTextBox.Text = .apellido_Paterno
            Me.AvisarATextBox.Text = .avisar_A
            Me.CalleTextBox.Text = .calle
            ' Setting the postal code fires its lookup, which may fill state and municipality.
            ' Both are then overwritten with the stored values further down.
            Me.CodigoPostalTextBox.Text = .codigo_Postal
            Me.ColoniaTextBox.Text = .colonia
            Me.ContratoxTextBox.Text = .contrato_Por
            Me.CuentadeBancoTextBox.Text = .cuenta_Banco
            Me.CurpTextBox.Text = .CURP
            ' Each combo bound to rows shows the kept "key-description" text; the company is selected
            ' first, since its row fills the branches, the branch the departments, and so on.
            SeleccionaClave(Me.CompaniaComboBox, .cve_Empresa)
            SeleccionaClave(Me.SucursalComboBox, .cve_Sucursal)
            SeleccionaClave(Me.DepartamentoComboBox, .cve_Departamento)
            SeleccionaClave(Me.PuestoComboBox, .cve_Puesto)
            Me.DocumentoProbatorioTextBox.Text = .documento_Probatorio
            Me.EdadTextBox.Text = .edad
            Me.eMailTextBox.Text = .eMail
            Me.cmbEstado.Text = .estado
            Me.EstadoCivilTextBox.Text = .estado_Civil
            ' Changing the hire date fires CalcularFechaVencimiento. The stored expiry date is set
            ' afterwards, so it wins.
            Me.FechaIngresoDateTimePicker.Value = .fecha_Ingerso
            Me.FechaNacimientoDateTimePicker.Value = .Fecha_Nacimiento
            Me.FechaNacimiento1DateTimePicker.Value = .fecha_Nacimiento_1
            Me.FechaNacimiento2DateTimePicker.Value = .fecha_Nacimiento_2
            Me.FechaNacimiento3DateTimePicker.Value = .fecha_Nacimiento_3
            Me.FechaNacimiento4DateTimePicker.Value = .fecha_Nacimiento_4
            Me.FechaVencimientoDateTimePicker.Value = .fecha_Vencimiento
            Me.ImssTextBox.Text = .IMSS
            Me.InstitucioneducativoTextBox1.Text = .institución_Educativa
            Me.LugarNacimientoTextBox.Text = .lugar_Nacimiento
            Me.MunicipioTextBox.Text = .municipio
            Me.NivelMaximoEstudioTextBox.Text = .nivel_Maximo_Estudios
            Me.NombreCarreraTextBox.Text = .nombre_Carrera
            Me.NombreConyugueTextBox.Text = .nombre_Conyugue
            Me.NombreHijos2TextBox.Text = .nombre_Hijos_2
            Me.NombreHijos3TextBox.Text = .nombre_Hijos_3
            Me.NombreHijos4TextBox.Text = .nombre_Hijos_4
            Me.NombreHijos1TextBox.Text = .nombre_Hijos1
            Me.NombreMadreTextBox.Text = .nombre_Madre
            Me.NombrePadreTextBox.Text = .nombre_Padre
            Me.NombreTextBox.Text = .Nombres
            Me.CreditoFonacotComboBox.SelectedItem = .Credito_FONACOT
            Me.CreditoFonacotrTextBox.Text = .numero_Credito_FONACOT
            Me.CreditoInfonavitComboBox.SelectedItem = .credito_Infonavit
            Me.NumeroCreditoTextBox.Text = .numero_Credito_Infonavit
            Me.NumeroExteriorTextBox.Text = .numero_Exterior
            Me.NumeroInteriorTextBox.Text = .numero_interior
            Me.RFCTextBox.Text = .RFC_y_Homoclave
            ' This fires the daily and integrated salary handlers. The two stored values set right
            ' after replace what they computed.
            Me.SueldoMensualTextBox.Text = .sueldo_Mensual
            Me.SalarioDiarioTextBox.Text = .salario_Diario
            Me.SalarioDiarioIntegradoTextBox.Text = .salario_Diario_Integrado
            Me.SexoTextBox.SelectedItem = .sexo
            Me.SustituyeAComboBox.SelectedValue = .sustituye_A
            Me.TelefonosTextBox.Text = .telefono
            ' Employee type is selected only after the position, because the position handler is
            ' what fills this list.
            SeleccionaClave(Me.TipoEmpleadoComboBox, .tipo_Empleado)
            Me.UMFTextBox.Text = .UMF

            Me.TipoContratoComboBox.SelectedItem = .tipo_Contrato
        End With
    End Sub

    ''' <summary>Selects the row that shows the kept text; a text no row shows leaves the selection where it is.</summary>
    Private Sub SeleccionaClave(ByVal combo As ComboBox, ByVal clave As String)
        ' FindStringExact compares with the display text, ignoring case. It returns -1 when no
        ' item matches.
        Dim i As Integer = combo.FindStringExact(clave)
        If i >= 0 Then combo.SelectedIndex = i
    End Sub

    ''' <summary>
    ''' Trims every non-null cell of every column in place. With both cve and desc given, it
    ''' rewrites desc in each row as "cve-desc". Numeric names are taken as column ordinals, e.g.
    ''' (1, 2); others as column names, e.g. ("CLAVE_TRABAJADOR", "nombre_completo"). A row with
    ''' "01" and "NORTE" ends as "01-NORTE".
    ''' </summary>
    Private Sub TrimDataSource(ByRef dt As DataTable, Optional ByVal cve As String = "", Optional ByVal desc As String = "")
        Dim dr As DataRow
        Dim dc As DataColumn
        For Each dc In dt.Columns
            For Each dr In dt.Rows
                If Not IsDBNull(dr(dc.ColumnName)) Then _
                    dr(dc.ColumnName) = dr(dc.ColumnName).ToString.Trim
            Next
        Next

        ' Without both column names only the trimming is done.
        If String.IsNullOrEmpty(cve) OrElse String.IsNullOrEmpty(desc) Then Exit Sub
        Dim dr2 As DataRow
        For Each dr2 In dt.Rows
            If IsNumeric(desc) AndAlso IsNumeric(cve) Then
                dr2(CInt(desc)) = String.Format("{0}-{1}", dr2(CInt(cve)), dr2(CInt(desc)))
            Else
                dr2(desc) = String.Format("{0}-{1}", dr2(cve), dr2(desc))
            End If

        Next
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: free posts, contract type, contract length, then personal and
    ''' tax fields. The first failure switches to its tab, focuses the field and throws. The Catch
    ''' shows the message and the function ends without Return True, so it yields False.
    ''' </summary>
    Private Function FormIsValid() As Boolean
        Try

            ' Vacancies are checked before any required field. With no position selected the cast
            ' throws inside, and this also ends in the False path.
            If Not Me.ValidatePlazas() Then
                Throw New Exception(String.Format("EL puesto {0} no tiene plazas disponibles.", Me.PuestoComboBox.Text))
            End If
            If String.IsNullOrEmpty(TipoContratoComboBox.SelectedItem) Then
                TipoContratoComboBox.Focus()
                Throw New Exception("El campo Tipo Contrato Por es obligatorio")
            End If
            If String.IsNullOrEmpty(ContratoxTextBox.Text) Then
                ContratoxTextBox.Focus()
                Throw New Exception("El campo Contrato Por es obligatorio")

            ElseIf String.IsNullOrEmpty(NombreTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                NombreTextBox.Focus()
                Throw New Exception("El campo Nombres es obligatorio")
            ElseIf String.IsNullOrEmpty(ApellidoPaternoTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                ApellidoPaternoTextBox.Focus()
                Throw New Exception("El campo Apellido Paterno es obligatorio")
            ElseIf String.IsNullOrEmpty(ApellidoMaternoTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                ApellidoMaternoTextBox.Focus()
                Throw New Exception("El campo Apellido Materno es obligatorio")
            ElseIf String.IsNullOrEmpty(FechaNacimientoDateTimePicker.Value) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                FechaNacimientoDateTimePicker.Focus()
                Throw New Exception("El campo Fecha nacimiento es obligatorio")
            ElseIf String.IsNullOrEmpty(LugarNacimientoTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                LugarNacimientoTextBox.Focus()
                Throw New Exception("El campo Lugar nacimiento es obligatorio")
            ElseIf String.IsNullOrEmpty(EdadTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                EdadTextBox.Focus()
                Throw New Exception("El campo Edad es obligatorio")
            ElseIf String.IsNullOrEmpty(SexoTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                SexoTextBox.Focus()
                Throw New Exception("El campo Sexo es obligatorio")
            ElseIf String.IsNullOrEmpty(NivelMaximoEstudioTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                NivelMaximoEstudioTextBox.Focus()
                Throw New Exception("El campo Nivel Maximo Estudio es obligatorio")
            ElseIf String.IsNullOrEmpty(NivelMaximoEstudioTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                NivelMaximoEstudioTextBox.Focus()
                Throw New Exception("El campo Nivel Maximo Estudio es obligatorio")
            ElseIf String.IsNullOrEmpty(EstadoCivilTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                EstadoCivilTextBox.Focus()
                Throw New Exception("El campo Estado Civil es obligatorio")
            ElseIf String.IsNullOrEmpty(InstitucioneducativoTextBox1.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                InstitucioneducativoTextBox1.Focus()
                Throw New Exception("El campo Institucion educativa es obligatorio")
            ElseIf String.IsNullOrEmpty(DocumentoProbatorioTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                DocumentoProbatorioTextBox.Focus()
                Throw New Exception("El campo Documento Probatorio es obligatorio")
            ElseIf String.IsNullOrEmpty(NombreCarreraTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                NombreCarreraTextBox.Focus()
                Throw New Exception("El campo Nombre Carrera es obligatorio")
            ElseIf String.IsNullOrEmpty(AñoEmisionTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                AñoEmisionTextBox.Focus()
                Throw New Exception("El campo Año Emision es obligatorio")
            ElseIf String.IsNullOrEmpty(AñoEmisionTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage1
                AñoEmisionTextBox.Focus()
                Throw New Exception("El campo Año Emision es obligatorio")
            ElseIf String.IsNullOrEmpty(RFCTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage2
                RFCTextBox.Focus()
                Throw New Exception("El campo RFC es obligatorio")
            ElseIf String.IsNullOrEmpty(ImssTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage2
                ImssTextBox.Focus()
                Throw New Exception("El campo IMSS es obligatorio")
            ElseIf String.IsNullOrEmpty(UMFTextBox.Text) Then
                Me.TabControl1.SelectedTab = Me.TabPage2
                UMFTextBox.Focus()
                Throw New Exception("El campo UMF es obligatorio")
            End If
            ' With no credit answer chosen, the number box is filled with 0 as a side effect of
            ' validating.
            If String.IsNullOrEmpty(CreditoInfonavitComboBox.SelectedItem) Then
                NumeroCreditoTextBox.Text = 0
            End If
            If String.IsNullOrEmpty(CreditoFonacotComboBox.SelectedItem) Then
                CreditoFonacotrTextBox.Text = 0
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function

    ''' <summary>
    ''' Builds a day count from every digit in the contract text and adds it to the hire date. "90
    ''' DIAS" gives 90 days; "3 meses 15" gives "315". With no digits, or a count of zero, the
    ''' expiry date is left alone.
    ''' </summary>
    Private Sub CalcularFechaVencimiento()
        If Not String.IsNullOrEmpty(Me.ContratoxTextBox.Text) Then
            Dim strDias As String = String.Empty
            For Each c In Me.ContratoxTextBox.Text
                If IsNumeric(c) Then
                    strDias += c
                End If
            Next
            If String.IsNullOrEmpty(strDias) Then Exit Sub
            Dim dias As Double
            dias = CDbl(strDias)
            If dias > 0 Then
                Dim dt As DateTime = Me.FechaIngresoDateTimePicker.Value
                Me.FechaVencimientoDateTimePicker.Value = dt.AddDays(CInt(strDias))
            End If

        End If
    End Sub

    Private Function ValidatePlazas() As Boolean
        ' Each selected row holds "key-description" text, and splitting at the first "-" recovers
        ' the key. Keys that contain "-" would be cut short. NUM10 for that position, company and
        ' department must be above zero for a free post to exist.
        Return If(CInt(SqlHelper.ExecuteScalar(String.Format("SELECT NUM10 AS PLAZAS FROM dbENC5 WHERE cve10 = '{0}' and clave_empresa = '{1}' and clave_depto = '{2}'", Replace(CType(PuestoComboBox.SelectedItem, DataRowView).Row.Item(1).ToString.Split("-")(0), "'", "''"), Replace(CType(CompaniaComboBox.SelectedItem, DataRowView).Row.Item(2).ToString.Split("-")(0), "'", "''"), Replace(CType(DepartamentoComboBox.SelectedItem, DataRowView).Row.Item(0).ToString.Split("-")(0), "'", "''")), PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST)) > 0, True, False)
    End Function

#End Region
End Class
End Namespace
