' Fetches three kinds of records for a pair of companies and shows them in DataGrid1:
' credit-history movements per worker, balance entries, and yearly amounts split by month. Each
' Registro method rebuilds the shared dt field and the TableStyle1 column styles for one kind. The
' matching Exportar method reads the company keys and the active-staff choice, asks CLS_CATALOGOS
' for the data, replaces dt with the result and binds it through llenacolgrid. The styles only fit
' the fetched table when each MappingName equals one of its column names, so a Registro method and
' its Exportar method must stay in step. btnExcel then writes the grid's current content to Excel.
Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form

    REM*******************************************************************************************
    REM****************************** VARIABLES DEL FORMULARIO ***********************************
    REM*******************************************************************************************

    REM*******************************************************************************************
    REM************************** Inicio Exportacion de Hrecursos ********************************
    REM*******************************************************************************************

#Region "Exportacion de Hrecursos"


    REM ***************************************************************************
    REM *********************** Exporta Hist. Infonavit *******************************
    REM ***************************************************************************

    Private Sub RegistroHistInfonavit()

        ' Rows are removed before columns. This lets the same dt object be reused when the user
        ' switches from one export kind to another.
        dt.Clear()
        dt.Columns.Clear()
        ' Only id is numeric and only the three date fields are DateTime. Every other field,
        ' amounts included, is text, so the grid shows it exactly as stored.
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("num_credito", GetType(System.String))
        dt.Columns.Add("f_otorgado", GetType(System.DateTime))
        dt.Columns.Add("inicio_retencion", GetType(System.DateTime))
        dt.Columns.Add("tipo_credito", GetType(System.String))
        dt.Columns.Add("f_movimiento", GetType(System.DateTime))
        dt.Columns.Add("tipo_movimiento", GetType(System.String))
        dt.Columns.Add("valor", GetType(System.String))
        dt.Columns.Add("empresa", GetType(System.String))

        ' The previous kind's styles are dropped first. Otherwise columns from another export
        ' would pile up in TableStyle1 and the grid would show headers that match nothing.
        TableStyle1.GridColumnStyles.Clear()

        ' Each style binds to a data column through MappingName. The order of the Add calls, not
        ' the CS number, fixes the display order from left to right.
        Dim CS1 As New DataGridTextBoxColumn
        CS1.HeaderText = "Id"
        ' An empty NullText makes DBNull cells show blank instead of the grid's default null text.
        CS1.NullText = ""
        ' Width is in pixels. The id column is kept narrower than the 50 used for every other
        ' column.
        CS1.Width = 25
        CS1.MappingName = "id"
        CS1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS1)

        Dim CS2 As New DataGridTextBoxColumn
        CS2.HeaderText = "clave_trabajador"
        CS2.NullText = ""
        CS2.Width = 50
        CS2.MappingName = "clave_trabajador"
        CS2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS2)

        Dim CS3 As New DataGridTextBoxColumn
        CS3.HeaderText = "num_credito"
        CS3.NullText = ""
        CS3.Width = 50
        CS3.MappingName = "num_credito"
        CS3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS3)

        Dim CS4 As New DataGridTextBoxColumn
        CS4.HeaderText = "f_otorgado"
        CS4.NullText = ""
        CS4.Width = 50
        CS4.MappingName = "f_otorgado"
        CS4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS4)

        Dim CS5 As New DataGridTextBoxColumn
        CS5.HeaderText = "inicio_retencion"
        CS5.NullText = ""
        CS5.Width = 50
        CS5.MappingName = "inicio_retencion"
        CS5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS5)

        Dim CS6 As New DataGridTextBoxColumn
        CS6.HeaderText = "tipo_credito"
        CS6.NullText = ""
        CS6.Width = 50
        CS6.MappingName = "tipo_credito"
        CS6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS6)

        Dim CS7 As New DataGridTextBoxColumn
        CS7.HeaderText = "f_movimiento"
        CS7.NullText = ""
        CS7.Width = 50
        CS7.MappingName = "f_movimiento"
        CS7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS7)

        Dim CS8 As New DataGridTextBoxColumn
        CS8.HeaderText = "tipo_movimiento"
        CS8.NullText = ""
        CS8.Width = 50
        CS8.MappingName = "tipo_movimiento"
        CS8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS8)

        Dim CS9 As New DataGridTextBoxColumn
        CS9.HeaderText = "valor"
        CS9.NullText = ""
        CS9.Width = 50
        CS9.MappingName = "valor"
        CS9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS9)

        Dim CS10 As New DataGridTextBoxColumn
        CS10.HeaderText = "empresa"
        CS10.NullText = ""
        CS10.Width = 50
        CS10.MappingName = "empresa"
        CS10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS10)

    End Sub

    Private Sub Exportar_HistInfonavit()

        Dim CLSCat As New CLS_CATALOGOS
        Dim Activos As String

        Try

            ' The grid is unbound and locked before the fetch, so it never shows the old table
            ' while dt is being replaced.
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            ' Maps the combo's position to the filter value sent to CLS_CATALOGOS: 0 gives SI, 1
            ' gives NO and 2 gives the wildcard. Any other index, including -1 with nothing
            ' selected, leaves Activos as Nothing.
            If cmbPersonal.SelectedIndex = 0 Then
                Activos = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                Activos = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                Activos = "*"
            End If

            With CLSCat
                ' CveEmpresaOri and CveEmpresaDes are form-level values read here. They are
                ' trimmed so padding from the source does not reach the query.
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                .activo = Activos.Trim
                ' dt now points to the table returned by the fetch. The schema built by
                ' RegistroHistInfonavit applies only through the matching column names in
                ' TableStyle1.
                dt = .ExportaHistInfonavit()
            End With

            ' Binding is left to llenacolgrid, which receives the freshly fetched table.
            llenacolgrid(dt)
            ' The count is formatted with a group separator. For example, 12345 rows show as
            ' "Registros : 12,345" in a culture that groups digits with commas.
            Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            ' The reference is dropped only on the success path. If anything above throws, control
            ' jumps to the Catch first.
            CLSCat = Nothing
            ' This message follows both the fetch and the binding, so it appears only when neither
            ' of them threw.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Every failure ends here: the fetch, the binding, or a missing selection. The
            ' message includes ex.Message, so the cause is shown.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    REM ***************************************************************************
    REM *********************** Exporta Saldos ************************************
    REM ***************************************************************************

    Private Sub RegistroSaldos()

        ' Uses the same reset as the credit-history schema, with one text column per balance
        ' field. Only fecha is a DateTime.
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("clave_concepto", GetType(System.String))
        dt.Columns.Add("fecha", GetType(System.DateTime))
        dt.Columns.Add("estado", GetType(System.String))
        ' importe, intereses, descuento, saldo and abono are held as text, so the grid does no
        ' numeric formatting or sorting on them.
        dt.Columns.Add("importe", GetType(System.String))
        dt.Columns.Add("intereses", GetType(System.String))
        dt.Columns.Add("descuento", GetType(System.String))
        dt.Columns.Add("saldo", GetType(System.String))
        dt.Columns.Add("descripcion", GetType(System.String))
        dt.Columns.Add("cheque", GetType(System.String))
        dt.Columns.Add("periodo", GetType(System.String))
        dt.Columns.Add("abono", GetType(System.String))
        dt.Columns.Add("empresa", GetType(System.String))

        ' Clears the styles left by whichever export ran before, so only the fourteen balance
        ' columns remain.
        TableStyle1.GridColumnStyles.Clear()

        Dim CS1 As New DataGridTextBoxColumn
        CS1.HeaderText = "id"
        CS1.NullText = ""
        CS1.Width = 20
        CS1.MappingName = "id"
        CS1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS1)

        Dim CS2 As New DataGridTextBoxColumn
        CS2.HeaderText = "clave_trabajador"
        CS2.NullText = ""
        CS2.Width = 50
        CS2.MappingName = "clave_trabajador"
        CS2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS2)

        Dim CS3 As New DataGridTextBoxColumn
        CS3.HeaderText = "clave_concepto"
        CS3.NullText = ""
        CS3.Width = 50
        CS3.MappingName = "clave_concepto"
        CS3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS3)

        Dim CS4 As New DataGridTextBoxColumn
        CS4.HeaderText = "fecha"
        CS4.NullText = ""
        CS4.Width = 50
        CS4.MappingName = "fecha"
        CS4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS4)

        Dim CS5 As New DataGridTextBoxColumn
        CS5.HeaderText = "estado"
        CS5.NullText = ""
        CS5.Width = 50
        CS5.MappingName = "estado"
        CS5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS5)

        Dim CS6 As New DataGridTextBoxColumn
        CS6.HeaderText = "importe"
        CS6.NullText = ""
        CS6.Width = 50
        CS6.MappingName = "importe"
        CS6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS6)

        Dim CS7 As New DataGridTextBoxColumn
        CS7.HeaderText = "intereses"
        CS7.NullText = ""
        CS7.Width = 50
        CS7.MappingName = "intereses"
        CS7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS7)

        Dim CS8 As New DataGridTextBoxColumn
        CS8.HeaderText = "descuento"
        CS8.NullText = ""
        CS8.Width = 50
        CS8.MappingName = "descuento"
        CS8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS8)

        Dim CS9 As New DataGridTextBoxColumn
        CS9.HeaderText = "saldo"
        CS9.NullText = ""
        CS9.Width = 50
        CS9.MappingName = "saldo"
        CS9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS9)

        Dim CS10 As New DataGridTextBoxColumn
        CS10.HeaderText = "descripcion"
        CS10.NullText = ""
        CS10.Width = 50
        CS10.MappingName = "descripcion"
        CS10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS10)

        ' CS14 is added right after CS10, so cheque appears between descripcion and periodo. This
        ' matches the order of the columns in dt.
        Dim CS14 As New DataGridTextBoxColumn
        CS14.HeaderText = "cheque"
        CS14.NullText = ""
        CS14.Width = 50
        CS14.MappingName = "cheque"
        CS14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS14)

        Dim CS11 As New DataGridTextBoxColumn
        CS11.HeaderText = "periodo"
        CS11.NullText = ""
        CS11.Width = 50
        CS11.MappingName = "periodo"
        CS11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS11)

        Dim CS12 As New DataGridTextBoxColumn
        CS12.HeaderText = "abono"
        CS12.NullText = ""
        CS12.Width = 50
        CS12.MappingName = "abono"
        CS12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS12)

        Dim CS13 As New DataGridTextBoxColumn
        CS13.HeaderText = "empresa"
        CS13.NullText = ""
        CS13.Width = 50
        CS13.MappingName = "empresa"
        CS13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS13)

    End Sub

    Private Sub Exportar_Saldos()

        ' Follows the same steps as Exportar_HistInfonavit but calls ExportaSaldos. The grid
        ' styles built by RegistroSaldos must match the names that call returns.
        Dim CLSCat As New CLS_CATALOGOS
        Dim Activos As String

        Try

            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            ' Uses the same index-to-filter mapping as the other exports. With an index outside
            ' 0–2, the Trim on Activos below throws and the Catch reports it.
            If cmbPersonal.SelectedIndex = 0 Then
                Activos = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                Activos = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                Activos = "*"
            End If

            With CLSCat
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                .activo = Activos.Trim
                ' The returned table replaces dt entirely. Columns defined in RegistroSaldos that
                ' the result lacks simply have no data to show.
                dt = .ExportaSaldos()
            End With

            ' Binding happens only after dt holds the new table. The row count on the next line is
            ' therefore the count of the balance result.
            llenacolgrid(dt)
            Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            CLSCat = Nothing
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    REM ***************************************************************************
    REM *********************** Exporta acumulados ********************************
    REM ***************************************************************************

    Private Sub RegistroAcumulados()

        ' Lays out one row per worker, company, year and concept, with twelve month columns from
        ' enero to diciembre.
        dt.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("id", GetType(System.Int32))
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("empresa", GetType(System.String))
        ' anio is text rather than a number or date, so it is shown exactly as returned.
        dt.Columns.Add("anio", GetType(System.String))
        dt.Columns.Add("clave_concepto", GetType(System.String))
        ' Each month holds its amount as text, so the twelve columns carry whatever format the
        ' source returns.
        dt.Columns.Add("enero", GetType(System.String))
        dt.Columns.Add("febrero", GetType(System.String))
        dt.Columns.Add("marzo", GetType(System.String))
        dt.Columns.Add("abril", GetType(System.String))
        dt.Columns.Add("mayo", GetType(System.String))
        dt.Columns.Add("junio", GetType(System.String))
        dt.Columns.Add("julio", GetType(System.String))
        dt.Columns.Add("agosto", GetType(System.String))
        dt.Columns.Add("septiembre", GetType(System.String))
        dt.Columns.Add("octubre", GetType(System.String))
        dt.Columns.Add("noviembre", GetType(System.String))
        dt.Columns.Add("diciembre", GetType(System.String))

        ' The first five styles carry the key fields and the remaining twelve carry the months in
        ' calendar order. The widths match the other exports: 20 for id and 50 for the rest.
        TableStyle1.GridColumnStyles.Clear()

        Dim CS1 As New DataGridTextBoxColumn
        CS1.HeaderText = "id"
        CS1.NullText = ""
        CS1.Width = 20
        CS1.MappingName = "id"
        CS1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS1)

        Dim CS2 As New DataGridTextBoxColumn
        CS2.HeaderText = "clave_trabajador"
        CS2.NullText = ""
        CS2.Width = 50
        CS2.MappingName = "clave_trabajador"
        CS2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS2)

        Dim CS3 As New DataGridTextBoxColumn
        CS3.HeaderText = "empresa"
        CS3.NullText = ""
        CS3.Width = 50
        CS3.MappingName = "empresa"
        CS3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS3)

        Dim CS4 As New DataGridTextBoxColumn
        CS4.HeaderText = "anio"
        CS4.NullText = ""
        CS4.Width = 50
        CS4.MappingName = "anio"
        CS4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS4)

        Dim CS5 As New DataGridTextBoxColumn
        CS5.HeaderText = "clave_concepto"
        CS5.NullText = ""
        CS5.Width = 50
        CS5.MappingName = "clave_concepto"
        CS5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS5)

        Dim CS6 As New DataGridTextBoxColumn
        CS6.HeaderText = "enero"
        CS6.NullText = ""
        CS6.Width = 50
        CS6.MappingName = "enero"
        CS6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS6)

        Dim CS7 As New DataGridTextBoxColumn
        CS7.HeaderText = "febrero"
        CS7.NullText = ""
        CS7.Width = 50
        CS7.MappingName = "febrero"
        CS7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS7)

        Dim CS8 As New DataGridTextBoxColumn
        CS8.HeaderText = "marzo"
        CS8.NullText = ""
        CS8.Width = 50
        CS8.MappingName = "marzo"
        CS8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS8)

        Dim CS9 As New DataGridTextBoxColumn
        CS9.HeaderText = "abril"
        CS9.NullText = ""
        CS9.Width = 50
        CS9.MappingName = "abril"
        CS9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS9)

        Dim CS10 As New DataGridTextBoxColumn
        CS10.HeaderText = "mayo"
        CS10.NullText = ""
        CS10.Width = 50
        CS10.MappingName = "mayo"
        CS10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS10)

        Dim CS11 As New DataGridTextBoxColumn
        CS11.HeaderText = "junio"
        CS11.NullText = ""
        CS11.Width = 50
        CS11.MappingName = "junio"
        CS11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS11)

        Dim CS12 As New DataGridTextBoxColumn
        CS12.HeaderText = "julio"
        CS12.NullText = ""
        CS12.Width = 50
        CS12.MappingName = "julio"
        CS12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS12)

        Dim CS13 As New DataGridTextBoxColumn
        CS13.HeaderText = "agosto"
        CS13.NullText = ""
        CS13.Width = 50
        CS13.MappingName = "agosto"
        CS13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS13)

        Dim CS14 As New DataGridTextBoxColumn
        CS14.HeaderText = "septiembre"
        CS14.NullText = ""
        CS14.Width = 50
        CS14.MappingName = "septiembre"
        CS14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS14)

        Dim CS15 As New DataGridTextBoxColumn
        CS15.HeaderText = "octubre"
        CS15.NullText = ""
        CS15.Width = 50
        CS15.MappingName = "octubre"
        CS15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS15)

        Dim CS16 As New DataGridTextBoxColumn
        CS16.HeaderText = "noviembre"
        CS16.NullText = ""
        CS16.Width = 50
        CS16.MappingName = "noviembre"
        CS16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS16)

        Dim CS17 As New DataGridTextBoxColumn
        CS17.HeaderText = "diciembre"
        CS17.NullText = ""
        CS17.Width = 50
        CS17.MappingName = "diciembre"
        CS17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CS17)

    End Sub

    Private Sub Exportar_Acumulados()

        ' Follows the same steps as the other two exports, calling ExportaAcumulados.
        Dim CLSCat As New CLS_CATALOGOS
        Dim Activos As String

        Try

            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

            ' The same three-way mapping applies here. A selection outside 0–2 ends in the Catch
            ' below, not in a query.
            If cmbPersonal.SelectedIndex = 0 Then
                Activos = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                Activos = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                Activos = "*"
            End If

            With CLSCat
                .CveEmpresaOri = CveEmpresaOri.Trim
                .CveEmpresaDes = CveEmpresaDes.Trim
                .activo = Activos.Trim
                ' The fetched table replaces dt. TableStyle1 shows it correctly only while its
                ' column names match the seventeen defined in RegistroAcumulados.
                dt = .ExportaAcumulados()
            End With

            llenacolgrid(dt)
            Label3.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")

            CLSCat = Nothing
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region
    REM*******************************************************************************************
    REM**************************** Fin Exportacion de Hrecursos *********************************
    REM*******************************************************************************************

    Private Sub chkMismaEmp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMismaEmp.CheckedChanged

        ' When the same-company box is checked, the destination combo and its label are disabled.
        ' Unchecking enables them again.
        cmbEmpresaDes.Enabled = Not (chkMismaEmp.Checked)
        Label7.Enabled = Not (chkMismaEmp.Checked)

    End Sub

    Private Sub cmbEmpresaOri_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresaOri.SelectedIndexChanged

        ' The destination catalog is reloaded only while the lcontinua flag is true. Changes to
        ' the origin index made while it is false leave the destination list as it was.
        If lcontinua Then
            TomaCatalogoDes()
        End If

    End Sub

    REM ******************** Exportacion de Datos ******************************************

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        Try

            ' The button is disabled and Label5 shown before the export starts. Nothing here
            ' resets them, so after a failure they stay that way.
            btnExcel.Enabled = False
            Label5.Visible = True
            ' The grid itself is passed in, so the export writes whatever DataGrid1 is bound to at
            ' this moment.
            ExportaDataGridToExcel(DataGrid1)

            MessageBox.Show("Exportacion Terminada: " & txtarchivo.Text.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' After a successful export the grid is unbound and locked, so a new fetch is needed
            ' before it shows or exports data again.
            DataGrid1.Enabled = False
            DataGrid1.DataSource = Nothing

        Catch ex As Exception
            ' The handler name is put in front of the exception text so the message tells which
            ' step failed.
            MessageBox.Show("btnExcel_Click : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
