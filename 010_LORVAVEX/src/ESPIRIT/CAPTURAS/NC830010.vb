' A Windows Forms screen that searches an operation log by free text, an optional date range and
' six criteria, shows the matches in a DataGrid and can export them to Excel. On load it styles
' the grid, disables the save and export buttons, and loads the worker catalogue, which decides
' whether the worker key box is usable. A query rebinds the grid and, only when rows come back,
' writes an audit record of the search parameters. ValidaReg then sets the buttons and the row
' count. The worker key is checked against the in-memory catalogue on LostFocus, except while the
' F4 or double-click lookup runs, which bContinua tracks.
Option Explicit On
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.Validacion

Namespace ESPIRIT.CAPTURAS
Public Class NC830010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Worker catalogue loaded once at startup. Both key validation and the F4 lookup search it in
    ''' memory, so no database call is made per keystroke.
    ''' </summary>
    Private dtTRABAJADORES As New DataTable
    ''' <summary>
    ''' Result of the last query and the grid's data source. It can be Nothing or empty, and
    ''' ValidaReg handles both.
    ''' </summary>
    Private dtBITACORA As New DataTable
    Private txtCurrent As TextBox
    Private _descripcion As String
    ''' <summary>
    ''' Cleared while the worker lookup is open so that LostFocus, raised when focus leaves the key
    ''' box, does not validate a half-typed key.
    ''' </summary>
    Private bContinua As Boolean = True

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NC830010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            btnGrabar.Enabled = False
            btnExportar.Enabled = False
            Label11.Text = "Registros : 0"
            dtpDel.Value = Now.Date()
            dtpAl.Value = Now.Date()
            chkAplicarFechas.Checked = False
            ' Called directly because CheckedChanged fires only when the value changes, and the
            ' box may already be unchecked.
            HabilitaFechas()
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("NC830010_Load : " + ex.Message)
        End Try

    End Sub

    Private Sub SetCatalogosGenerales()
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodos
        ' If the catalogue is Nothing or empty, the key box stays disabled, since any key would
        ' fail validation.
        If dtTRABAJADORES IsNot Nothing AndAlso dtTRABAJADORES.Rows.Count > 0 Then
            Me.HabilitaDesa(True)
        Else
            Me.HabilitaDesa(False)
        End If
    End Sub

    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        txtClave.Enabled = Valor
    End Sub

    Private Sub chkAplicarFechas_CheckedChanged(sender As Object, e As EventArgs) Handles chkAplicarFechas.CheckedChanged
        HabilitaFechas()
    End Sub

    Private Sub HabilitaFechas()
        Label3.Enabled = chkAplicarFechas.Checked
        Label4.Enabled = chkAplicarFechas.Checked
        dtpDel.Enabled = chkAplicarFechas.Checked
        dtpAl.Enabled = chkAplicarFechas.Checked
    End Sub

    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        ' The grid is unbound first so that an empty or failed query leaves it blank rather than
        ' showing earlier rows.
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        ' The date flag goes as "SI" or "NO". Both dates are always sent, even when the checkbox
        ' is off.
        dtBITACORA = CLS_GENERAL.GetBitacoraOperacionByBuscarTexto(txtBuscar.Text.Trim(), IIf(chkAplicarFechas.Checked, "SI", "NO"), dtpDel.Value, dtpAl.Value,
                                                                   txtCriterio1.Text.Trim(), txtCriterio2.Text.Trim(), txtCriterio3.Text.Trim(), txtCriterio4.Text.Trim(),
                                                                   txtCriterio5.Text.Trim(), txtCriterio6.Text.Trim())
        If (dtBITACORA IsNot Nothing) AndAlso (dtBITACORA.Rows.Count > 0) Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtBITACORA
            ' The audit record is written only when the query returned rows.
            CreaBitacora()
        End If
        ' Also runs for empty or Nothing results, which disables export and save and shows zero.
        ' For example, 1234 rows display as "Registros : 1,234" with an en-US group separator.
        ValidaReg(dtBITACORA)
    End Sub

    Private Sub ValidaReg(dtv As DataTable)
        Dim bAcceso As Boolean
        If dtv IsNot Nothing AndAlso dtv.Rows.Count > 0 Then bAcceso = True Else bAcceso = False

        btnGrabar.Enabled = bAcceso
        btnExportar.Enabled = bAcceso
        Label11.Text = "Registros : " + Format(If(dtv IsNot Nothing, dtv.Rows.Count, 0), "#,##0")
    End Sub

    Private Sub NC830010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control as Tab would.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
        txtCurrent = sender
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' The flag is restored after the lookup returns, so the next LostFocus validates
            ' normally.
            bContinua = False
            ayudaTrabajadoresByNombre_()
            bContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        bContinua = False
        ayudaTrabajadoresByNombre_()
        bContinua = True
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            If bContinua Then
                Dim rowx As DataRow
                ' The second status panel is cleared, which removes the prompt shown when the box
                ' got focus.
                staBar.Panels.Item(1).Text = ""
                ' An empty key skips validation entirely and leaves the box editable.
                If (txtClave.Text.Trim <> String.Empty) Then
                    ' Single quotes are doubled so the key cannot break the filter expression. For
                    ' example, O'B becomes CLAVE_TRABAJADOR='O''B'.
                    Dim drx As DataRow() = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" + txtClave.Text.Trim.Replace("'", "''") + "'")
                    If drx.Length > 0 Then
                        rowx = drx(0)
                        Dim Nombre As String
                        Nombre = IIf(Not IsDBNull(rowx("nombre_completo")), Trim(rowx("nombre_completo")), "")
                        lblNombre.Text = Nombre
                        ' A valid key locks the box. Only btnGrabar_Click unlocks it again after
                        ' load.
                        txtClave.Enabled = False
                        txtClave.BackColor = Color.White
                    Else
                        ' For an unknown key, focus returns to the box and the name label keeps
                        ' its previous text.
                        MessageBox.Show("Clave del trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClave.Enabled = True
                        txtClave.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " + ex.Message)
        End Try
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' Nothing is saved here. The handler resets the key, name, criteria, dates, grid and
        ' buttons, but leaves txtBuscar and both checkboxes as they are.
        txtClave.Enabled = True
        dgDatos.Enabled = False
        dgDatos.DataSource = Nothing
        dtpDel.Value = Now.Date()
        dtpAl.Value = Now.Date()
        txtClave.Text = ""
        lblNombre.Text = ""
        txtCriterio1.Text = ""
        txtCriterio2.Text = ""
        txtCriterio3.Text = ""
        txtCriterio4.Text = ""
        txtCriterio5.Text = ""
        txtCriterio6.Text = ""
        txtClave.Focus()
        btnGrabar.Enabled = False
        btnExportar.Enabled = False
        Label11.Text = "Registros : 0"
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        MOD_FUNCIONES.ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub dgDatos_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgDatos.CurrentCellChanged
        Dim dgSelect As DataGridCell
        ' DataGridCell is a structure, so the cell is built locally and reassigned. The current
        ' cell is moved to column 0 of the current row, and that whole row is highlighted.
        dgSelect.RowNumber = dgDatos.CurrentRowIndex
        dgSelect.ColumnNumber = 0
        dgDatos.CurrentCell = dgSelect
        dgDatos.Select(dgSelect.RowNumber)
    End Sub

    Private Sub SetTableStyle_()
        Dim MyCol As New DataGridTextBoxColumn
        Try
            ' Relies on a table style already present at index 0. Without one, the indexer throws
            ' and the catch shows the message.
            Dim TableStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            MyCol = New DataGridTextBoxColumn
            MyCol.MappingName = "ID"
            MyCol.HeaderText = "Id"
            MyCol.Alignment = HorizontalAlignment.Left
            ' Zero width keeps ID bound but hidden.
            MyCol.Width = 0
            TableStyle.GridColumnStyles.Add(MyCol)

            MyCol = New DataGridTextBoxColumn
            MyCol.MappingName = "USUARIO"
            MyCol.HeaderText = "Usuario"
            MyCol.Alignment = HorizontalAlignment.Left
            MyCol.Width = 80
            MyCol.NullText = ""
            TableStyle.GridColumnStyles.Add(MyCol)

            MyCol = New DataGridTextBoxColumn
            MyCol.MappingName = "FECHA"
            MyCol.HeaderText = "Fecha"
            MyCol.Alignment = HorizontalAlignment.Left
            MyCol.Width = 70
            MyCol.NullText = ""
            TableStyle.GridColumnStyles.Add(MyCol)

            MyCol = New DataGridTextBoxColumn
            MyCol.MappingName = "HORA"
            MyCol.HeaderText = "Hora"
            MyCol.Alignment = HorizontalAlignment.Left
            MyCol.Width = 60
            ' HORA and DESCRIPCION show "0" for nulls, while USUARIO and FECHA show blanks.
            MyCol.NullText = "0"
            TableStyle.GridColumnStyles.Add(MyCol)

            MyCol = New DataGridTextBoxColumn
            MyCol.MappingName = "DESCRIPCION"
            MyCol.HeaderText = "Descripcion"
            MyCol.Alignment = HorizontalAlignment.Left
            MyCol.Width = 540
            MyCol.NullText = "0"
            TableStyle.GridColumnStyles.Add(MyCol)

            TableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub

    Private Sub ayudaTrabajadoresByNombre_()
        Try
            ' The lookup returns the chosen row, or Nothing when nothing is picked. Only the key
            ' text is set here, and lblNombre is filled later by txtClave_LostFocus.
            Dim row As DataRow = PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "",
                                                        "Catálogo de Trabajadores",
                                                        "nombre_completo", "Nombre",
                                                        "CLAVE_TRABAJADOR", "Clave",
                                                        "", "", "", "")
            If row IsNot Nothing Then
                txtClave.Text = Trim(row("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim clsBi As New CLS_PARAMETROS
            ' Built from the control values right after the query, so it matches the search that
            ' produced the rows.
            _descripcion = "BITACORA OPERACION : Buscar : " + txtBuscar.Text.Trim()
            _descripcion &= ", Aplica Fecha : " & IIf(chkAplicarFechas.Checked, "SI", "NO")
            _descripcion += ", Fecha Del : " + dtpDel.Value.ToShortDateString()
            _descripcion += ", Fecha Al : " + dtpAl.Value.ToShortDateString()
            _descripcion += ", Criterio 1 : " + txtCriterio1.Text.Trim()
            _descripcion += ", Criterio 2 : " + txtCriterio2.Text.Trim()
            _descripcion += ", Criterio 3 : " + txtCriterio3.Text.Trim()
            _descripcion += ", Criterio 4 : " + txtCriterio4.Text.Trim()
            _descripcion += ", Criterio 5 : " + txtCriterio5.Text.Trim()
            _descripcion += ", Criterio 6 : " + txtCriterio6.Text.Trim()
            ' Truncated to the first 4000 characters. For example, a 4100-character description
            ' keeps its first 4000.
            _descripcion = Mid(_descripcion, 1, 4000)

            With clsBi
                .Bita_Fecha = Now.Date
                ' Date and time are stored separately, the time as 24-hour text such as 14:05:09.
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim()
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    Private Sub ChkSecDia_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSecDia.CheckedChanged
        ' Checking this box forces the date filter on and locks it. Setting chkAplicarFechas
        ' raises its own CheckedChanged, which updates the date controls. Unchecking clears the
        ' date filter and unlocks it.
        chkAplicarFechas.Checked = ChkSecDia.Checked
        chkAplicarFechas.Enabled = Not ChkSecDia.Checked

        ' When checked, the search text becomes "*" and its box and label are locked. Unchecking
        ' empties the search text.
        txtBuscar.Text = IIf(ChkSecDia.Checked, "*", "")
        txtBuscar.Enabled = IIf(ChkSecDia.Checked, False, True)

        Label2.Enabled = IIf(ChkSecDia.Checked, False, True)
    End Sub
End Class
End Namespace
