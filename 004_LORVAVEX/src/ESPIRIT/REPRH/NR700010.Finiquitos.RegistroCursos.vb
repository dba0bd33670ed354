' Loads the rows of the form-level table dt into a single CLS_CATALOGOS object, one row at a time,
' either to check them against catalogs or to pass them to ImportaFiniquitos, and separately
' rebuilds dt and TableStyle1 for a course layout. Revisar_Finiquitos and Exportar_Finiquitos walk
' the same dt with one reused object, overwriting its properties before each call. Both report
' progress through Label3 and the form field _linea. cmbOperacion picks the mode: index 0 adds an
' opening import call with Operacion "I" and makes validation use Clase "I", and any other index
' uses "C". RegistroCursos defines none of the columns the finiquito routines read, so dt must
' carry their columns before either runs.
Imports MinetraPresentation.PresentationLayer.CatLic

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends each row of dt to ImportaFiniquitos with Operacion "C". When index 0 is selected, an
    ''' opening call with Operacion "I" goes first. The first True result stops the run, so later
    ''' rows are never sent, while earlier rows have already been passed on. Only a complete pass
    ''' disables btnexportar and shows the completion message.
    ''' </summary>
    Private Sub Exportar_Finiquitos()
        Try
            Dim dtr As DataRow
            Dim rh As New CLS_CATALOGOS
            ' The opening call carries no row data: blank keys, "0" amounts, linea 0 and today's
            ' date in all four dates. Every property it sets is reassigned again for each row in
            ' the loop below.
            If Me.cmbOperacion.SelectedIndex = 0 Then
                rh.linea = 0
                rh.CveTrab = ""
                rh.Modo = ""
                rh.CveEmpresa = ""
                rh.CveSucursal = ""
                rh.CveCentroCosto = ""
                rh.CveDepartamento = ""
                rh.CvePuesto = ""
                rh.TipoFactor = ""
                rh.Factor = ""
                rh.s_diario = "0"
                rh.s_variable = "0"
                rh.s_integrado = "0"
                ' Now.Date drops the time of day, so each of the four dates is today at midnight.
                rh.Fecha_Ingreso = Now.Date
                rh.Fecha_Baja = Now.Date
                rh.Fecha_Aplicacion = Now.Date
                rh.fecha_pago = Now.Date
                rh.Clave_Finiquito = ""
                rh.Clave_Causa = ""
                rh.cheque = ""
                rh.CveConcepto = ""
                rh.Cap1 = "0"
                rh.Cap2 = "0"
                rh.Cap3 = "0"
                rh.Total = "0"
                rh.Exento = "0"
                rh.Operacion = "I"
                ' A True result ends the routine here with the abort message, and Label3 stays hidden.
                ' The loop uses the same True value as its abort signal.
                If rh.ImportaFiniquitos = True Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            ' Shown before the loop and hidden only after every row is sent. On an abort inside
            ' the loop it stays visible with the last record number, which points at the row that
            ' stopped the run.
            Label3.Visible = True

            ' The same rh instance is reused for every row. Because each property is overwritten
            ' here, no value from one row carries into the next.
            For Each dtr In Me.dt.Rows
                With rh
                    ' _linea is a form field, so the Catch below can still read the id of the row
                    ' being processed. It is set before any column is mapped.
                    _linea = dtr.Item("id")
                    ' Example: an id of 1234 formats as "Cargando Registro : 1,234".
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    ' Lets the label repaint during a long loop. It also lets other queued UI
                    ' events run between rows.
                    Application.DoEvents()

                    ' The import receives the id plus one, so id 0 is sent as linea 1.
                    ' Revisar_Finiquitos passes the id unchanged, and the opening call uses 0.
                    .linea = _linea + 1
                    ' IIf evaluates both of its arguments before choosing, so each column is read
                    ' even when it is DBNull. Null keys default to "", and null numeric fields
                    ' such as Factor, the salaries, cheque and the amounts default to "0".
                    .CveTrab = IIf(IsDBNull(dtr.Item("clave_trabajador")) = False, dtr.Item("clave_trabajador"), "")
                    .Modo = IIf(IsDBNull(dtr.Item("modo")) = False, dtr.Item("modo"), "")
                    .CveEmpresa = IIf(IsDBNull(dtr.Item("clave_empresa")) = False, dtr.Item("clave_empresa"), "")
                    .CveSucursal = IIf(IsDBNull(dtr.Item("clave_sucursal")) = False, dtr.Item("clave_sucursal"), "")
                    .CveCentroCosto = IIf(IsDBNull(dtr.Item("clave_centro")) = False, dtr.Item("clave_centro"), "")
                    .CveDepartamento = IIf(IsDBNull(dtr.Item("clave_depto")) = False, dtr.Item("clave_depto"), "")
                    .CvePuesto = IIf(IsDBNull(dtr.Item("clave_puesto")) = False, dtr.Item("clave_puesto"), "")
                    .TipoFactor = IIf(IsDBNull(dtr.Item("tipo_trabajador")) = False, dtr.Item("tipo_trabajador"), "")
                    .Factor = IIf(IsDBNull(dtr.Item("factor_integracion")) = False, dtr.Item("factor_integracion"), "0")
                    .s_diario = IIf(IsDBNull(dtr.Item("sueldo_diario")) = False, dtr.Item("sueldo_diario"), "0")
                    .s_variable = IIf(IsDBNull(dtr.Item("sueldo_variable")) = False, dtr.Item("sueldo_variable"), "0")
                    .s_integrado = IIf(IsDBNull(dtr.Item("sueldo_integrado")) = False, dtr.Item("sueldo_integrado"), "0")
                    ' A null date column yields an empty string here, not today's date as in the
                    ' opening call.
                    .Fecha_Ingreso = IIf(IsDBNull(dtr.Item("fecha_ingreso")) = False, dtr.Item("fecha_ingreso"), "")
                    .Fecha_Baja = IIf(IsDBNull(dtr.Item("fecha_baja")) = False, dtr.Item("fecha_baja"), "")
                    .Fecha_Aplicacion = IIf(IsDBNull(dtr.Item("fecha_aplicacion")) = False, dtr.Item("fecha_aplicacion"), "")
                    .fecha_pago = IIf(IsDBNull(dtr.Item("fecha_pago")) = False, dtr.Item("fecha_pago"), "")
                    .Clave_Finiquito = IIf(IsDBNull(dtr.Item("clave_finiquito")) = False, dtr.Item("clave_finiquito"), "")
                    .Clave_Causa = IIf(IsDBNull(dtr.Item("clave_causa")) = False, dtr.Item("clave_causa"), "")
                    ' Unlike the opening call, which sends "" for cheque, a null cheque in a row
                    ' is sent as "0".
                    .cheque = IIf(IsDBNull(dtr.Item("cheque")) = False, dtr.Item("cheque"), "0")
                    .CveConcepto = IIf(IsDBNull(dtr.Item("clave_concepto")) = False, dtr.Item("clave_concepto"), "")
                    .Cap1 = IIf(IsDBNull(dtr.Item("cap1")) = False, dtr.Item("cap1"), "0")
                    .Cap2 = IIf(IsDBNull(dtr.Item("cap2")) = False, dtr.Item("cap2"), "0")
                    .Cap3 = IIf(IsDBNull(dtr.Item("cap3")) = False, dtr.Item("cap3"), "0")
                    .Total = IIf(IsDBNull(dtr.Item("total")) = False, dtr.Item("total"), "0")
                    .Exento = IIf(IsDBNull(dtr.Item("exento")) = False, dtr.Item("exento"), "0")

                    ' "C" marks the per-row calls, as opposed to the single "I" opening call.
                    .Operacion = "C"
                    ' Rows already sent before this one are not undone. Label3 keeps showing this
                    ' row's id.
                    If rh.ImportaFiniquitos = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                End With
            Next

            ' Reached only when no call returned True and nothing threw.
            Me.Label3.Visible = False
            Me.btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Any exception lands here, including a missing column in dt or a failing conversion.
            ' If it is thrown during the opening call, _linea still holds whatever value an
            ' earlier run left.
            Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every row with ValidaIntegridadCatalogos and does not stop at the first failure. It
    ''' collects one sticky flag and hands it to ValidaErrores once, after the last row. Label3 is
    ''' left visible afterward.
    ''' </summary>
    Private Sub Revisar_Finiquitos()
        Dim dtr As DataRow
        Dim _reporta As Boolean = False
        Dim rh As New CLS_CATALOGOS

        Try
            Label3.Visible = True

            ' Called once per run, before the first row is checked.
            Call InicializaRevisionCatalogos()

            For Each dtr In dt.Rows
                With rh
                    _linea = dtr.Item("id")
                    Label3.Text = "Revisando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' "HFIN" is the operation sent with every row during validation.
                    .Operacion = "HFIN"
                    ' Unlike the import, the id is passed as is, without adding one.
                    .linea = _linea
                    ' Several columns travel in properties whose names do not match them:
                    ' clave_concepto goes to CveLogin, clave_finiquito to tipo_nomina, clave_causa
                    ' to turno and fecha_baja to alta_reingreso. Keep these pairings when editing.
                    .CveLogin = IIf(IsDBNull(dtr.Item("clave_concepto")) = False, dtr.Item("clave_concepto"), "")
                    .CveTrab = IIf(IsDBNull(dtr.Item("clave_trabajador")) = False, dtr.Item("clave_trabajador"), "")
                    .CveEmpresa = IIf(IsDBNull(dtr.Item("clave_empresa")) = False, dtr.Item("clave_empresa"), "")
                    .CveSucursal = IIf(IsDBNull(dtr.Item("clave_sucursal")) = False, dtr.Item("clave_sucursal"), "")
                    .CveDepartamento = IIf(IsDBNull(dtr.Item("clave_depto")) = False, dtr.Item("clave_depto"), "")
                    .CveCentroCosto = IIf(IsDBNull(dtr.Item("clave_centro")) = False, dtr.Item("clave_centro"), "")
                    .CvePuesto = IIf(IsDBNull(dtr.Item("clave_puesto")) = False, dtr.Item("clave_puesto"), "")
                    .CveFactor = ""
                    .TipoFactor = IIf(IsDBNull(dtr.Item("tipo_trabajador")) = False, dtr.Item("tipo_trabajador"), "")
                    .tipo_nomina = IIf(IsDBNull(dtr.Item("clave_finiquito")) = False, dtr.Item("clave_finiquito"), "")
                    .turno = IIf(IsDBNull(dtr.Item("clave_causa")) = False, dtr.Item("clave_causa"), "")
                    .alta_reingreso = IIf(IsDBNull(dtr.Item("fecha_baja")) = False, dtr.Item("fecha_baja"), "")
                    ' The null default here is the number 0, not the string "0" used for the other
                    ' amounts.
                    .ImporteTotal = IIf(IsDBNull(dtr.Item("total")) = False, dtr.Item("total"), 0)
                    ' Read from the combo on every row, but it gives the same value for the whole
                    ' run.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
                    ' Fields with no source column are fixed to blanks or "0" on each row, so the
                    ' validator never sees leftovers from a previous row.
                    .descanso1 = ""
                    .descanso2 = ""
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' _error is a form field. Any single True sets _reporta, and nothing resets
                    ' it. For example, results of False, True and False across three rows leave
                    ' _reporta True.
                    _error = .ValidaIntegridadCatalogos
                    If _error = True Then
                        _reporta = True
                    End If

                End With
            Next

            ' Skipped if an exception was thrown, so in that case only the Catch message appears.
            ValidaErrores(_reporta)
        Catch ex As Exception
            Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces whatever dt held with an empty table of course columns, then rebuilds TableStyle1
    ''' to match. No rows are loaded here.
    ''' </summary>
    Private Sub RegistroCursos()
        ' Both the rows and the column definitions are dropped, so any earlier data and layout are
        ' lost.
        dt.Clear()
        dt.Columns.Clear()

        ' id is the only typed column. The others are String, so costs, quotas and hours are kept
        ' as text.
        dt.Columns.Add("id", GetType(Integer))
        dt.Columns.Add("clave_empresa", GetType(String))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("nombre", GetType(String))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("obligatorio", GetType(String))
        dt.Columns.Add("valor_curricular", GetType(String))
        dt.Columns.Add("cupo_min", GetType(String))
        dt.Columns.Add("cupo_max", GetType(String))
        dt.Columns.Add("costo_instructor", GetType(String))
        dt.Columns.Add("costo_recursos", GetType(String))
        dt.Columns.Add("costo_xpersona", GetType(String))
        dt.Columns.Add("tematica_stps", GetType(String))
        dt.Columns.Add("modalidad_stps", GetType(String))
        dt.Columns.Add("objetivo_stps", GetType(String))
        dt.Columns.Add("num_horas", GetType(String))
        dt.Columns.Add("requisitos", GetType(String))
        dt.Columns.Add("observaciones", GetType(String))
        dt.Columns.Add("dirigido", GetType(String))
        dt.Columns.Add("temario", GetType(String))

        ' Cleared first so that repeated calls do not stack a second set of styles onto the grid.
        TableStyle1.GridColumnStyles.Clear()

        ' Each style binds to a dt column through MappingName, which must match the column name
        ' exactly. NullText "" shows DBNull as a blank cell. id is 20 pixels wide and every other
        ' column is 50.
        Dim TextCol8 As New DataGridTextBoxColumn()
        TextCol8.HeaderText = "id"
        TextCol8.NullText = ""
        TextCol8.Width = 20
        TextCol8.MappingName = "id"
        TextCol8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol8)

        Dim TextCol9 As New DataGridTextBoxColumn()
        TextCol9.HeaderText = "clave_empresa"
        TextCol9.NullText = ""
        TextCol9.Width = 50
        TextCol9.MappingName = "clave_empresa"
        TextCol9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol9)

        Dim TextCol As New DataGridTextBoxColumn()
        TextCol.HeaderText = "clave"
        TextCol.NullText = ""
        TextCol.Width = 50
        TextCol.MappingName = "clave"
        TextCol.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol)

        ' The grid shows columns in the order of these Add calls, not in the order of the TextCol
        ' variable numbers.
        Dim TextCol1 As New DataGridTextBoxColumn()
        TextCol1.HeaderText = "nombre"
        TextCol1.NullText = ""
        TextCol1.Width = 50
        TextCol1.MappingName = "nombre"
        TextCol1.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol1)

        Dim TextCol11 As New DataGridTextBoxColumn()
        TextCol11.HeaderText = "tipo"
        TextCol11.NullText = ""
        TextCol11.Width = 50
        TextCol11.MappingName = "tipo"
        TextCol11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol11)

        Dim TextCol12 As New DataGridTextBoxColumn()
        TextCol12.HeaderText = "obligatorio"
        TextCol12.NullText = ""
        TextCol12.Width = 50
        TextCol12.MappingName = "obligatorio"
        TextCol12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol12)

        Dim TextCol10 As New DataGridTextBoxColumn()
        TextCol10.HeaderText = "valor_curricular"
        TextCol10.NullText = ""
        TextCol10.Width = 50
        TextCol10.MappingName = "valor_curricular"
        TextCol10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol10)

        Dim TextCol2 As New DataGridTextBoxColumn()
        TextCol2.HeaderText = "cupo_min"
        TextCol2.NullText = ""
        TextCol2.Width = 50
        TextCol2.MappingName = "cupo_min"
        TextCol2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol2)

        Dim TextCol14 As New DataGridTextBoxColumn()
        TextCol14.HeaderText = "cupo_max"
        TextCol14.NullText = ""
        TextCol14.Width = 50
        TextCol14.MappingName = "cupo_max"
        TextCol14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol14)

        Dim TextCol15 As New DataGridTextBoxColumn()
        TextCol15.HeaderText = "costo_instructor"
        TextCol15.NullText = ""
        TextCol15.Width = 50
        TextCol15.MappingName = "costo_instructor"
        TextCol15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol15)

        Dim TextCol16 As New DataGridTextBoxColumn()
        TextCol16.HeaderText = "costo_recursos"
        TextCol16.NullText = ""
        TextCol16.Width = 50
        TextCol16.MappingName = "costo_recursos"
        TextCol16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol16)

        Dim TextCol17 As New DataGridTextBoxColumn()
        TextCol17.HeaderText = "costo_xpersona"
        TextCol17.NullText = ""
        TextCol17.Width = 50
        TextCol17.MappingName = "costo_xpersona"
        TextCol17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol17)

        Dim TextCol18 As New DataGridTextBoxColumn()
        TextCol18.HeaderText = "tematica_stps"
        TextCol18.NullText = ""
        TextCol18.Width = 50
        TextCol18.MappingName = "tematica_stps"
        TextCol18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol18)

        Dim TextCol19 As New DataGridTextBoxColumn()
        TextCol19.HeaderText = "modalidad_stps"
        TextCol19.NullText = ""
        TextCol19.Width = 50
        TextCol19.MappingName = "modalidad_stps"
        TextCol19.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol19)

        Dim TextCol20 As New DataGridTextBoxColumn()
        TextCol20.HeaderText = "objetivo_stps"
        TextCol20.NullText = ""
        TextCol20.Width = 50
        TextCol20.MappingName = "objetivo_stps"
        TextCol20.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol20)

        Dim TextCol21 As New DataGridTextBoxColumn()
        TextCol21.HeaderText = "num_horas"
        TextCol21.NullText = ""
        TextCol21.Width = 50
        TextCol21.MappingName = "num_horas"
        TextCol21.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol21)

        Dim TextCol22 As New DataGridTextBoxColumn()
        TextCol22.HeaderText = "requisitos"
        TextCol22.NullText = ""
        TextCol22.Width = 50
        TextCol22.MappingName = "requisitos"
        TextCol22.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol22)

        Dim TextCol23 As New DataGridTextBoxColumn()
        TextCol23.HeaderText = "observaciones"
        TextCol23.NullText = ""
        TextCol23.Width = 50
        TextCol23.MappingName = "observaciones"
        TextCol23.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol23)

        Dim TextCol24 As New DataGridTextBoxColumn()
        TextCol24.HeaderText = "dirigido"
        TextCol24.NullText = ""
        TextCol24.Width = 50
        TextCol24.MappingName = "dirigido"
        TextCol24.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol24)

        ' This is the twentieth and last style, giving one style for each column added to dt
        ' above.
        Dim TextCol25 As New DataGridTextBoxColumn()
        TextCol25.HeaderText = "temario"
        TextCol25.NullText = ""
        TextCol25.Width = 50
        TextCol25.MappingName = "temario"
        TextCol25.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(TextCol25)

    End Sub

End Class
End Namespace
