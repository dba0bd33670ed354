' Records absences of one type on one date for many workers of a chosen company, one worker at a
' time. On load the grid style is set up, the user's companies fill cmbEmpresa, and
' FiltraporEmpresa loads that company's workers and absence types. Leaving the date or type
' control reloads the grid with the absences already saved for that pair. A worker key entered in
' txtClave is looked up when the box loses focus, which loads the worker and its locked dates;
' btnAceptar then inserts or replaces the absence and btnBorrar deletes the grid's current row.
' Every insert and delete is first written to the user log through CreaBitacora.
Imports LORVAVEX.PROCNASA

Namespace ESPIRIT.CAPTURAS
Public Class NC320010
    ''' <summary>
    ''' Worker the absence is written for; replaced by a fresh instance in LoadTrabajador each time
    ''' a key is accepted.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Workers of the selected company; both key lookup and the F4 help search this table.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Absences for the current type and date, bound to dgDatos; btnAceptar adds rows to it and
    ''' btnBorrar removes them so the grid matches each server call.
    ''' </summary>
    Private dtAUSENTISMOS As DataTable
    Private dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Locked calendar dates for the loaded worker; rows are matched against dtpFecha by their
    ''' "fecha" column.
    ''' </summary>
    Private dtBLOQUEOFECHAS As DataTable
    ''' <summary>
    ''' When False, txtClave_LostFocus does nothing, so focus moving to the help dialog does not
    ''' start a lookup.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Stays False for the whole of NC320010_Load, so company selection events raised while the
    ''' combo is being filled do not load the company data a second time.
    ''' </summary>
    Private lContinua2 As Boolean = False
    Private bCambio As Boolean = False
    ''' <summary>
    ''' True only between loading a worker and pressing btnGrabar or btnAceptar, or entering an unknown key; dtBLOQUEOFECHAS is filled at that
    ''' point, so date changes are checked against locked dates only when it holds data.
    ''' </summary>
    Private _Cargado As Boolean = False
    ''' <summary>
    ''' Text of the next log entry; built just before each CreaBitacora call.
    ''' </summary>
    Private _descripcion As String
    ''' <summary>
    ''' Company key from cmbEmpresa; used to load workers and types and passed to InsertAusentismo.
    ''' </summary>
    Private FiltroEmpresa As String

    Private Sub NC320010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetTableStyle_()
            SetCatalogosGenerales()
            mTRABAJADOR = New CLS_TRABAJADOR()
            lContinua2 = True
        Catch ex As Exception
            MessageBox.Show("NC320010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub NC320010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Key code 13 is Enter, which moves focus to the next control just as Tab would.
        If e.KeyCode = 13 Then
            Me.ProcessTabKey(True)
        ElseIf e.KeyCode = Keys.F1 Then
        ElseIf e.KeyCode = Keys.Escape Then
        End If
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Lookup is turned off while the help dialog is open and turned back on afterwards, so
            ' the chosen key is only checked when the user next leaves the box.
            lContinua = False
            Call ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(sender As Object, e As EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        Call ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Dim mCargo As String, mBanco As String, mSindicato As String
        Dim varNewRow As DataRow
        Try
            ' An empty key does nothing, so tabbing through a blank box shows no message.
            If lContinua Then
                staBar.Panels(1).Text = ""
                If txtClave.Text.Trim <> String.Empty Then
                    Dim drTrabajador() As DataRow
                    'Trabajador
                    drTrabajador = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" + txtClave.Text.Trim + "'")
                    If drTrabajador.Length > 0 Then
                        varNewRow = drTrabajador(0)
                        mCargo = IIf(IsDBNull(varNewRow("nombre_completo")) = False, Trim(varNewRow("nombre_completo")), "")
                        txtClave.Text = IIf(IsDBNull(varNewRow("CLAVE_TRABAJADOR")) = False, Trim(varNewRow("CLAVE_TRABAJADOR")), "")
                        lblNombre.Text = mCargo & " " & mBanco & " " & mSindicato

                        ' LoadTrabajador must run first: it replaces mTRABAJADOR, and the locked
                        ' dates below are read from that new instance.
                        Call LoadTrabajador(txtClave.Text.Trim)

                        dtBLOQUEOFECHAS = mTRABAJADOR.GetFechasBloqueoCalendario()
                        _Cargado = True
                        ' Checks the date already in dtpFecha; from here on dtpFecha_ValueChanged
                        ' repeats the check on each change because _Cargado is True.
                        Call ValidaFechaBloqueo()

                        btnAceptar.Focus()

                    Else
                        ' An unknown key disables Accept and sends focus back to the key box, so
                        ' nothing can be saved for it.
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClave.Enabled = True
                        lblNombre.Text = ""
                        btnAceptar.Enabled = False
                        _Cargado = False
                        txtClave.Focus()
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim miCelda As DataGridCell
        ' Each cell change moves focus to column 0, the zero-width ID column, and highlights the
        ' whole row.
        miCelda.RowNumber = dgDatos.CurrentRowIndex   'establece la fila de la celda
        miCelda.ColumnNumber = 0 'establece la columna de la celda
        dgDatos.CurrentCell = miCelda 'establece el enfoque en la celda
        dgDatos.Select(miCelda.RowNumber)
    End Sub

    Private Sub Principales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFecha.LostFocus, cmbTipo.LostFocus
        ' Leaving either the date or the type reloads the grid from the server for the new pair,
        ' dropping any local view of the previous pair.
        Call SetAusentismo(cmbTipo.SelectedValue, dtpFecha.Value)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim lID As Integer
        Dim varNewRow As DataRow
        Try
            Dim drAusentismo() As DataRow
            ' dtAUSENTISMOS holds only the current type and date, so a match means this worker
            ' already has an absence in that set.
            drAusentismo = dtAUSENTISMOS.Select("CLAVE_TRABAJADOR='" + txtClave.Text.Trim + "'")
            If drAusentismo.Length > 0 Then
                'si ya existe el ausentismo de ese tipo
                If MessageBox.Show("Existe ausentismo tipo " & drAusentismo(0)("tipo_ausentismo").Trim & " para el trabajador " & drAusentismo(0)("CLAVE_TRABAJADOR").trim & " . ¿Desea remplazar el Ausentismo?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                    _descripcion = "AUSENTISMO MASIVO Operacion : Insertar"
                    _descripcion += ", Trabajador: " & txtClave.Text.Trim
                    _descripcion += ", Fecha : " & dtpFecha.Value.ToString().Trim
                    _descripcion += ", Ausentismo : " & cmbTipo.SelectedValue

                    Call CreaBitacora()

                    mTRABAJADOR.Clave = txtClave.Text.Trim
                    lID = mTRABAJADOR.InsertAusentismo(dtpFecha.Value, cmbTipo.SelectedValue, FiltroEmpresa.Trim)

                    'CLAVE_AUSENTISMO, ID, CLAVE_TRABAJADOR, tipo_ausentismo, descripcion, clave_razon, fecha_ausentismo, fecha_aplicacion, SITUACION, reportes
                    varNewRow = drAusentismo(0)
                    varNewRow("tipo_ausentismo") = cmbTipo.SelectedValue
                    varNewRow("descripcion") = cmbTipo.Text.Trim

                End If
            Else
                _descripcion = "AUSENTISMO MASIVO Operacion : Insertar"
                _descripcion += ", Trabajador: " & txtClave.Text.Trim
                _descripcion += ", Fecha : " & dtpFecha.Value.ToString().Trim
                _descripcion += ", Ausentismo : " & cmbTipo.SelectedValue

                Call CreaBitacora()


                mTRABAJADOR.Clave = txtClave.Text.Trim
                lID = mTRABAJADOR.InsertAusentismo(dtpFecha.Value, cmbTipo.SelectedValue, FiltroEmpresa.Trim)
                ' The ID returned by InsertAusentismo is stored in the row so btnBorrar can later
                ' delete this exact record.
                varNewRow = dtAUSENTISMOS.NewRow
                varNewRow("ID") = lID
                varNewRow("CLAVE_TRABAJADOR") = txtClave.Text.Trim
                varNewRow("nombre_completo") = lblNombre.Text
                varNewRow("fecha_ausentismo") = dtpFecha.Value
                varNewRow("tipo_ausentismo") = cmbTipo.SelectedValue
                varNewRow("descripcion") = cmbTipo.Text.Trim
                dtAUSENTISMOS.Rows.Add(varNewRow)
            End If

            ' Clears the key and disables Accept so the next worker must be looked up before
            ' another save.
            txtClave.Text = ""
            lblNombre.Text = ""
            btnAceptar.Enabled = False
            _Cargado = False

            txtClave.Focus()
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

#Region "CRUD"
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim lID As System.Double
        Try
            Dim varDataTable As DataTable = dgDatos.DataSource
            Dim varDataRow As DataRow
            If Not varDataTable Is Nothing Then
                If varDataTable.Rows.Count > 0 Then
                    If MessageBox.Show("¿Desea borrar el Ausentismo?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' The current row comes from the binding manager, which follows the grid's
                        ' sorted view, so the highlighted row is the one deleted even though Rows
                        ' has a different order.
                        varDataRow = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                        _descripcion = "AUSENTISMO MASIVO Operacion : Borrar"
                        _descripcion += ", Trabajador: " & varDataRow("CLAVE_TRABAJADOR")
                        _descripcion += ", Fecha : " & varDataRow("fecha_ausentismo")
                        _descripcion += ", Ausentismo : " & varDataRow("tipo_ausentismo")

                        ' Logged before the delete; if DeleteAusentismo throws, the Catch skips
                        ' the Remove and the row stays in the grid.
                        Call CreaBitacora()

                        lID = varDataRow("ID")

                        mTRABAJADOR.DeleteAusentismo(lID)
                        varDataTable.Rows.Remove(varDataRow)
                        dgDatos.Focus()

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub
#End Region

    Private Sub btnGrabar_Click(sender As Object, e As EventArgs) Handles btnGrabar.Click
        Try
            ' Inserts and deletes were already sent when Accept or Delete ran; this only resets
            ' the form, stops date checks and empties the grid until the date or type is left
            ' again.
            _Cargado = False
            MessageBox.Show("Información actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing 'limpia el data
            cmbTipo.Focus()

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        MOD_FUNCIONES.ExportaDataGridToExcel(Me.dgDatos)
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        ' Dispose(True) closes the form and releases its controls.
        Me.Dispose(True)
    End Sub

#Region "METODOS GENERALES"
    Private Sub SetCatalogosGenerales()
        ' Only companies returned for the logged-in user are offered; with none, or a null table,
        ' every input control is disabled.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.Enabled = True
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' SelectedIndex 0 picks the first company, and FiltraporEmpresa is then called
                ' directly because lContinua2 still blocks the change event.
                cmbEmpresa.SelectedIndex = 0

                cmbTipo.Enabled = True
                btnGrabar.Enabled = True
                btnExportar.Enabled = True
                btnBorrar.Enabled = True
                dtpFecha.Enabled = True
                txtClave.Enabled = True
                Call FiltraporEmpresa()
            Else
                cmbTipo.Enabled = False
                cmbEmpresa.Enabled = False
                btnGrabar.Enabled = False
                btnExportar.Enabled = False
                btnBorrar.Enabled = False
                dtpFecha.Enabled = False
                txtClave.Enabled = False
            End If
        Else
            cmbTipo.Enabled = False
            cmbEmpresa.Enabled = False
            btnGrabar.Enabled = False
            btnExportar.Enabled = False
            btnBorrar.Enabled = False
            dtpFecha.Enabled = False
            txtClave.Enabled = False
        End If
    End Sub

    Private Function SetAusentismo(ByVal ClaveAusentismo As String, ByVal Fecha As DateTime) As DataTable
        ' Replaces the bound table entirely; the grid then shows only what the server returns for
        ' this type and date.
        dtAUSENTISMOS = CLS_AUSENTISMO.GetAusentismosByTipoAndFecha(ClaveAusentismo, Fecha)
        ' The table name must stay "AUSENTISMOS" to match the MappingName set in SetTableStyle_,
        ' or the column styles are not applied.
        dtAUSENTISMOS.TableName = "AUSENTISMOS"
        dtAUSENTISMOS.DefaultView.Sort = "CLAVE_TRABAJADOR"
        ' AllowNew False hides the grid's blank new row, so rows are only added through
        ' btnAceptar.
        dtAUSENTISMOS.DefaultView.AllowNew = False
        dgDatos.Enabled = True
        dgDatos.DataSource = dtAUSENTISMOS
        If dtAUSENTISMOS.Rows.Count > 0 Then
            ' Highlights the last row in view order; with 5 rows, index 4 is selected.
            dgDatos.Select(dtAUSENTISMOS.Rows.Count - 1)
        End If
    End Function

    Private Sub ayudaTrabajadores_()
        Dim varDataRow As DataRow
        Try
            varDataRow = Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Ayuda de trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not varDataRow Is Nothing Then
                txtClave.Text = varDataRow("CLAVE_TRABAJADOR")
                lblNombre.Text = varDataRow("nombre_completo")
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Dim DataGridTextBoxColumn As New DataGridTextBoxColumn
        Dim dgTableStyle As DataGridTableStyle
        Try
            ' Uses the first table style already on the grid, so dgDatos must have at least one
            ' style defined before load.
            dgTableStyle = dgDatos.TableStyles(0)
            dgTableStyle.MappingName = "AUSENTISMOS"

            'Columna con ID
            DataGridTextBoxColumn = New DataGridTextBoxColumn
            DataGridTextBoxColumn.MappingName = "ID"
            DataGridTextBoxColumn.HeaderText = "Id"
            DataGridTextBoxColumn.Alignment = HorizontalAlignment.Left
            ' Width 0 hides the ID column while keeping it bound, so btnBorrar can still read the
            ' ID of the current row.
            DataGridTextBoxColumn.Width = 0
            DataGridTextBoxColumn.NullText = CStr(0)
            dgTableStyle.GridColumnStyles.Add(DataGridTextBoxColumn)

            'Columna con clave
            DataGridTextBoxColumn = New DataGridTextBoxColumn
            DataGridTextBoxColumn.MappingName = "CLAVE_TRABAJADOR"
            DataGridTextBoxColumn.HeaderText = "Clave"
            DataGridTextBoxColumn.Alignment = HorizontalAlignment.Left
            DataGridTextBoxColumn.Width = 70
            DataGridTextBoxColumn.NullText = ""
            dgTableStyle.GridColumnStyles.Add(DataGridTextBoxColumn)

            'Columna con nombre
            DataGridTextBoxColumn = New DataGridTextBoxColumn
            DataGridTextBoxColumn.MappingName = "nombre_completo"
            DataGridTextBoxColumn.HeaderText = "Nombre"
            DataGridTextBoxColumn.Alignment = HorizontalAlignment.Left
            DataGridTextBoxColumn.Width = 545
            DataGridTextBoxColumn.NullText = ""
            dgTableStyle.GridColumnStyles.Add(DataGridTextBoxColumn)

            'Columna Ausentismo
            DataGridTextBoxColumn = New DataGridTextBoxColumn
            DataGridTextBoxColumn.MappingName = "tipo_ausentismo"
            DataGridTextBoxColumn.HeaderText = "Tipo"
            DataGridTextBoxColumn.Alignment = HorizontalAlignment.Center
            DataGridTextBoxColumn.Width = 50
            DataGridTextBoxColumn.NullText = ""
            dgTableStyle.GridColumnStyles.Add(DataGridTextBoxColumn)
            'Columna Fecha Del
            DataGridTextBoxColumn = New DataGridTextBoxColumn
            DataGridTextBoxColumn.MappingName = "fecha_ausentismo"
            DataGridTextBoxColumn.HeaderText = "Fecha"
            DataGridTextBoxColumn.Alignment = HorizontalAlignment.Center
            DataGridTextBoxColumn.Width = 80
            ' Dates show as day/month/year, for example 05/03/2024.
            DataGridTextBoxColumn.Format = "dd/MM/yyyy"
            DataGridTextBoxColumn.NullText = ""
            dgTableStyle.GridColumnStyles.Add(DataGridTextBoxColumn)

            dgTableStyle.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        Dim varDataRow As DataRow
        Try
            ' The empty filter opens the help with the full worker list; only the key is copied,
            ' and the name is filled when the lookup runs on LostFocus.
            varDataRow = Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not varDataRow Is Nothing Then
                txtClave.Text = Trim(varDataRow("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mPARAM As New CLS_PARAMETROS
            ' Keeps at most the first 4000 characters; a 4100-character description loses its last
            ' 100.
            _descripcion = Mid(_descripcion, 1, 4000)

            mPARAM.Bita_Fecha = Now.Date
            mPARAM.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            mPARAM.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path and the form name so each log entry shows where it came
            ' from.
            mPARAM.Bita_Ejecuta = Application.ExecutablePath & "   " & "forma : " & Me.Name
            mPARAM.Bita_Descripcion = _descripcion
            mPARAM.Bita_NombrePc = Environ("COMPUTERNAME")
            mPARAM.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraporEmpresa()
        ' The company key drives the worker list, the absence types and every later insert, so
        ' changing company reloads both lists.
        FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(FiltroEmpresa.Trim)
        cmbTipo.DataSource = CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa(FiltroEmpresa.Trim)
        cmbTipo.DisplayMember = "descripcion"
        cmbTipo.ValueMember = "CLAVE_AUSENTISMO"
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored during form load; afterwards each company change reloads workers and types.
        If lContinua2 Then
            Call FiltraporEmpresa()
        End If
    End Sub

#End Region

    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            ' A new instance each time stops data from the previous worker carrying over; if
            ' loading fails the error is shown and the instance holds only the key.
            mTRABAJADOR = New CLS_TRABAJADOR

            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()

        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub ValidaFechaBloqueo()
        Dim drBloqueoFecha() As DataRow
        Dim FechaBloqueo As Date
        FechaBloqueo = dtpFecha.Value
        ' The filter compares "fecha" with the date as text from Date.ToString, which uses the
        ' current culture format.
        drBloqueoFecha = dtBLOQUEOFECHAS.Select("fecha='" & FechaBloqueo.Date.ToString & "'")
        If drBloqueoFecha.Length > 0 Then
            ' A locked date disables Accept and warns the user; any other date enables it again.
            btnAceptar.Enabled = False
            MessageBox.Show("Fecha Bloqueada por Periodo.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            btnAceptar.Enabled = True
        End If
    End Sub

    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        ' Date changes are checked only while a worker is loaded, because dtBLOQUEOFECHAS belongs
        ' to that worker.
        If _Cargado Then
            Call ValidaFechaBloqueo()
        End If
    End Sub
End Class
End Namespace
