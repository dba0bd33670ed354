' Load binds the settlement-type, cause and company catalogs for the current user, and choosing a
' company reloads its payroll types. Generar reads the workers of the chosen company and payroll
' type once. For each worker it looks up an existing settlement on the chosen date and skips the
' worker if one exists. Otherwise it fills a CLS_FINIQUITO from the worker row and fixed values,
' inserts it and updates a running count. An exception ends the loop with a message; earlier
' inserts are not undone here, and a rerun skips those workers through the lookup.
Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Finiquitos Masivos (code 65): a settlement of the type and cause chosen, with the termination
''' date chosen, for each worker of the company and payroll type (GetTrabajadoresFiniGral) that
''' has none yet for that date (GetExisteFiniquitoMasivo); each is then opened and calculated from
''' the settlement screen.
''' </summary>
Public Class NC650010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents so that the SelectedIndexChanged handler is wired.
    ''' </summary>
    Private WithEvents cmbEmpresa As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    Private ReadOnly cmbNomina As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Private ReadOnly cmbFiniquito As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Private ReadOnly cmbCausa As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    ''' <summary>
    ''' Only its date part is used: as termination date, application date and payment date, and as
    ''' the key of the duplicate check.
    ''' </summary>
    Private ReadOnly dtpFechaBaja As New DateTimePicker
    Private WithEvents btnGenerar As New Button With {.Text = "Generar"}
    Private ReadOnly lblEstatus As New Label With {.AutoSize = True}

    Public Sub New()
        Text = "FINIQUITOS MASIVOS"
        Size = New Size(500, 320)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        pnl.Controls.AddRange({cmbEmpresa, cmbNomina, cmbFiniquito, cmbCausa, dtpFechaBaja, btnGenerar, lblEstatus})
        Controls.Add(pnl)
    End Sub

    Private Sub NC650010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            cmbFiniquito.DataSource = CLS_CATALOGOS.GetCatalogoLiquidaciones()
            cmbFiniquito.DisplayMember = "descripcion"
            cmbFiniquito.ValueMember = "CLAVE_FINIQUITO"
            cmbCausa.DataSource = CLS_CATALOGOS.GetCatalogoCausasRenuncia()
            cmbCausa.DisplayMember = "descripcion"
            cmbCausa.ValueMember = "CLAVE_CAUSA"
            ' DisplayMember and ValueMember are set before DataSource, so the change events raised
            ' while binding already see key values rather than rows.
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.DataSource = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        Catch ex As Exception
            MessageBox.Show("NC650010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skips the event when nothing is selected or when the value is still the whole
        ' DataRowView, before ValueMember applies.
        If cmbEmpresa.SelectedValue Is Nothing OrElse TypeOf cmbEmpresa.SelectedValue Is DataRowView Then Return
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, CStr(cmbEmpresa.SelectedValue))
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Try
            Dim generados As Integer = 0
            For Each row As DataRow In CLS_FINIQUITO.GetTrabajadoresFiniGral(CStr(cmbEmpresa.SelectedValue), CStr(cmbNomina.SelectedValue)).Rows
                ' Only these fields are set before the lookup; the rest are filled just for new
                ' settlements.
                Dim fin As New CLS_FINIQUITO With {.ClaveCompania = CStr(cmbEmpresa.SelectedValue), .ClaveTrabajador = CStr(row("clave_trabajador")).Trim, .FechaBaja = dtpFechaBaja.Value.Date}
                fin.GetExisteFiniquitoMasivo()
                ' An Id above zero after the lookup counts as an existing settlement for this
                ' date, so a second run of Generar with the same date inserts nothing for those
                ' workers.
                If fin.Id > 0 Then Continue For
                With fin
                    .Nombre = CStr(row("nombre"))
                    ' Convert.ToString turns DBNull into an empty string, but the CStr, CDbl and
                    ' CDate reads throw on DBNull and end the loop.
                    .RFC = Convert.ToString(row("rfc"))
                    .ClaveSucursal = Convert.ToString(row("clave_sucursal"))
                    .ClaveCentro = Convert.ToString(row("clave_centro"))
                    .ClaveDepartamento = Convert.ToString(row("clave_depto"))
                    .ClavePuesto = Convert.ToString(row("clave_puesto"))
                    .TipoFactor = Convert.ToString(row("tipo_factor"))
                    .FactorIntegracion = CDbl(row("factor_integracion"))
                    .SalarioDiario = CDbl(row("sueldo_diario"))
                    .SalarioIntegrado = CDbl(row("sueldo_integrado"))
                    .FechaIngreso = CDate(row("fecha_ingreso"))
                    .ClaveFiniquito = CStr(cmbFiniquito.SelectedValue)
                    .ClaveCausa = CStr(cmbCausa.SelectedValue)
                    .FechaAplicacion = dtpFechaBaja.Value.Date
                    .Fecha_Pago = dtpFechaBaja.Value.Date
                    ' These fixed values are the same for every generated settlement, whatever the
                    ' worker.
                    .LiquidaSaldos = "SI"
                    .Historial_Vig = "NO"
                    .PagaVac = "SI"
                    .operacion = "N"
                    .modo = "MASIVO"
                    .Categoria = "NORMAL"
                    .Estado_Calculo = "Por Baja"
                End With
                fin.Insert()
                generados += 1
                ' DoEvents lets the label repaint between inserts while the loop holds the UI
                ' thread.
                lblEstatus.Text = "Finiquitos generados: " & generados
                Application.DoEvents()
            Next
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
