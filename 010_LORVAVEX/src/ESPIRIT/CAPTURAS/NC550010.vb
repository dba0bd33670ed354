' Builds a worker list and prints a Crystal Reports document for it. On load the form fills its
' combos and the document catalogue, then lists the companies the user's login may see. A chosen
' company loads its branches and departments into checked lists, and the workers matching those
' checks fill the left (candidate) grid. Workers move between that grid and the right (chosen)
' grid, two DataTables with one schema, and the counters and Accept button follow each move.
' Accept registers the chosen workers and the entered hours, days and date through CLS_CONTRATOS,
' then shows the report in a modal viewer.
Namespace ESPIRIT.CAPTURAS
Public Class NC550010

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' A new instance is made on each company filter; Accept fills its hour, day, date and
    ''' force-date properties before calling DocumentosActualizaPropiedades.
    ''' </summary>
    Private CONTRATOS As CLS_CONTRATOS
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Stays False while Load runs, so the change and focus handlers that test it do not refilter
    ''' during setup.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtDOCUMENTOS As DataTable

    ''' <summary>
    ''' The order matters: grid styles come before any binding, and lcontinua is set last. Setting
    ''' SelectedIndex on the combos here raises their change events, which must not call
    ''' FiltraTrabajadores while FiltroEmpresa is still Nothing.
    ''' </summary>
    Private Sub NC550010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Accept stays off until the chosen grid holds workers.
        btnAceptar.Enabled = False

        cmbCategoria.SelectedIndex = 0
        cmbTContrato.SelectedIndex = 0
        SetTableStyle1_()
        SetTableStyle2_()
        SetCatalogosGenerales()

        lcontinua = True
    End Sub

    Private Sub SetCatalogosGenerales()
        dtpBaja.Value = Now
        ' Index 2 adds no T.cve343 condition to the worker query.
        cmbPersonal.SelectedIndex = 2

        FiltraDocumentos()

        ' With no company for the login, HabilitaDesa(False) disables the capture controls and no
        ' worker query runs.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            ' Called directly because the company combo's change handler is still gated by
            ' lcontinua.
            FiltraPorEmpresa()
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Category index 0 asks the catalogue for "DV" and any other index for "DF". An empty or
    ''' Nothing result unbinds and disables the document combo, whose SelectedValue Accept reads.
    ''' </summary>
    Private Sub FiltraDocumentos()
        dtDOCUMENTOS = Nothing
        If cmbCategoria.SelectedIndex = 0 Then
            dtDOCUMENTOS = CLS_GENERAL.GetCatalogoDocumentosVarios("DV")
        Else
            dtDOCUMENTOS = CLS_GENERAL.GetCatalogoDocumentosVarios("DF")
        End If
        If Not dtDOCUMENTOS Is Nothing AndAlso dtDOCUMENTOS.Rows.Count > 0 Then
            cmbTipoDocumento.Enabled = True
            cmbTipoDocumento.DataSource = dtDOCUMENTOS
            cmbTipoDocumento.DisplayMember = "descripcion"
            cmbTipoDocumento.ValueMember = "clave"
            cmbTipoDocumento.SelectedIndex = 0
        Else
            cmbTipoDocumento.DataSource = Nothing
            cmbTipoDocumento.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads branches and departments for the login and company, checks every item in both lists,
    ''' then rebuilds both worker grids. Any workers already chosen are dropped, since
    ''' FiltraTrabajadores binds new tables.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        CONTRATOS = New CLS_CONTRATOS
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")

        ' With the lists freshly bound, selecdeselec checks all items and turns each button
        ' caption's "S" into "Des".
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)

        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Builds in-list conditions from the checked branches (T.cve111) and departments (T.cve109).
    ''' For example, branches "01" and "03" checked give "(T.cve111 in ('01','03'))", and none
    ''' checked gives "(T.cve111 in (''))". Those conditions, the personnel condition and the
    ''' contract type go to GetEmpleadosDocsVarios.
    ''' </summary>
    Private Sub FiltraTrabajadores()
        Dim dtFiltroSUC As DataTable
        Dim dtSal As DataTable
        Dim StrWhSucursal As String
        Dim StrWhDepto As String
        Dim CampoAux As String
        Dim Tipo As String
        Dim I As Integer
        Dim Whstr As String
        Dim Ws As String
        Dim ChkItmCol As CheckedListBox.CheckedItemCollection

        CampoAux = "T.cve111"
        ChkItmCol = chkSucursales.CheckedItems
        If ChkItmCol.Count > 0 Then
            Ws = "(" & CampoAux & " in ("
            For I = 0 To ChkItmCol.Count - 1
                ' CheckedItems holds the bound rows, so each one is selected in turn to read its
                ' key through ValueMember as SelectedValue.
                chkSucursales.SelectedItem = ChkItmCol.Item(I)
                Tipo = chkSucursales.SelectedValue.ToString.Trim
                Ws = Ws & "'" & Tipo & "'"
                If I < ChkItmCol.Count - 1 Then Ws = Ws & ","
            Next
            Ws = Ws & "))"
        Else
            Ws = "(" & CampoAux & " in ('')" & ")"
        End If
        StrWhSucursal = Ws

        CampoAux = "T.cve109"
        ChkItmCol = chkAgrupado.CheckedItems
        If ChkItmCol.Count > 0 Then
            Ws = "(" & CampoAux & " in ("
            For I = 0 To ChkItmCol.Count - 1
                chkAgrupado.SelectedItem = ChkItmCol.Item(I)
                Tipo = chkAgrupado.SelectedValue.ToString.Trim
                Ws = Ws & "'" & Tipo & "'"
                If I < ChkItmCol.Count - 1 Then Ws = Ws & ","
            Next
            Ws = Ws & "))"
        Else
            Ws = "(" & CampoAux & " in ('')" & ")"
        End If
        StrWhDepto = Ws

        ' Index 0 keeps rows where T.cve343 is 'SI', index 1 those where it is 'NO', and index 2
        ' adds no condition.
        If cmbPersonal.SelectedIndex = 0 Then
            Whstr = " AND (T.cve343 = 'SI') "
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            Whstr = " AND (T.cve343 = 'NO') "
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            Whstr = " "
        End If

        dtSal = CLS_GENERAL.GetEmpleadosDocsVarios(FiltroEmpresa.Trim, StrWhSucursal.Trim, StrWhDepto.Trim, Whstr.Trim, cmbTContrato.Text.ToUpper)

        dtSal.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtSal.DefaultView.AllowNew = False
        ' Clone copies only the columns, so the chosen table starts empty but shares the candidate
        ' schema. ImportRow between the two depends on that.
        dtFiltroSUC = dtSal.Clone
        dtFiltroSUC.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dtFiltroSUC.DefaultView.AllowNew = False

        dgTrabajadores1.DataSource = dtSal
        dgTrabajadores2.DataSource = dtFiltroSUC

        TotalesEmp(dtSal, dtFiltroSUC)

        ' The fresh clone has no rows, so a refilter always leaves Accept disabled.
        btnAceptar.Enabled = IIf(dtFiltroSUC.Rows.Count = 0, False, True)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim dtPrimer As DataTable
            Dim isContinua As Boolean
            Dim cve As String
            Dim Archivo As String
            Dim Destino As String
            Dim Impresora As String
            Dim report As CrystalDecisions.CrystalReports.Engine.ReportDocument


            ' The document key gives the report file path and two properties: "D" compared with
            ' "NO" below, and "R" used as the printer name.
            cve = cmbTipoDocumento.SelectedValue
            Archivo = CLS_CONTRATOS.TomaArchivoDocumento(cve.Trim)
            Destino = CLS_CONTRATOS.TomaPropiedadDocumento(cve.Trim, "D") 'Vista previa de impresion
            Impresora = CLS_CONTRATOS.TomaPropiedadDocumento(cve.Trim, "R") 'Impresora a imprimir

            If System.IO.File.Exists(Archivo) Then

                ' Category 0 needs at least one chosen worker, and ValidaEmpleado shows a message
                ' when there is none.
                If cmbCategoria.SelectedIndex = 0 AndAlso ValidaEmpleado() Then
                    isContinua = True
                    Dim tem As String

                    dtPrimer = dgTrabajadores2.DataSource
                    ' Each chosen worker is registered for the document. Only the first call gets
                    ' "S" as its third argument and every later call gets "".
                    For Each linea As DataRow In dtPrimer.Rows
                        Dim Cve_Trab As String
                        Cve_Trab = linea.Item("CLAVE_TRABAJADOR")

                        tem = IIf(isContinua = True, "S", "")
                        CLS_CONTRATOS.CargaTrabajadoresContrato(Cve_Trab.Trim, 0, tem, cve.Trim)
                        isContinua = False
                    Next

                    With CONTRATOS
                        .HraTrabajador = txtHrTrabajador.Text.Trim
                        .HraComida = txtHrComida.Text.Trim
                        .DiasComida = txtDiasComida.Text.Trim
                        .DiasDescanso = txtDiasDescanso.Text.Trim
                        .fechabaja = dtpBaja.Value
                        ' Stored as the text "SI" or "NO", not as a Boolean.
                        .ForzarFecha = IIf(chkForzarFecha.Checked = True, "SI", "NO")
                        .DocumentosActualizaPropiedades()
                    End With

                    ' Loading by temporary copy leaves the file on disk untouched. When Destino is
                    ' "NO", the printer comes from the "R" property.
                    report = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    report.Load(Archivo, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    If Destino = "NO" Then
                        report.PrintOptions.PrinterName = Impresora
                    End If
                    Dim REPORTES As New CR_VISOR
                    ' The viewer runs as a modal dialog, so the report is closed and disposed only
                    ' after the user closes it.
                    REPORTES.ReporteLogon(report)
                    REPORTES.crvVisor.ReportSource = report
                    REPORTES.ShowDialog()
                    REPORTES.Dispose()
                    report.Close()
                    report.Dispose()
                End If
                ' Category 1 registers no workers. The report gets only the company key as a
                ' parameter.
                If cmbCategoria.SelectedIndex = 1 Then
                    report = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    report.Load(Archivo, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    If Destino = "NO" Then
                        report.PrintOptions.PrinterName = Impresora
                    End If

                    Dim REPORTES As New CR_VISOR

                    report.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)

                    REPORTES.ReporteLogon(report)
                    REPORTES.crvVisor.ReportSource = report
                    REPORTES.ShowDialog()
                    REPORTES.Dispose()
                    report.Close()
                    report.Dispose()
                End If
            Else
                System.Windows.Forms.MessageBox.Show("No existe documento : " & Archivo.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on every path, including a missing file and a failed worker check, and turns
            ' both buttons back on.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Enter moves the focus on to the next control, as Tab does.
    ''' </summary>
    Private Sub NR9K0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    ''' <summary>
    ''' A key that SoloNumeros turns into 0 is marked handled, so the TextBox drops it.
    ''' </summary>
    Private Sub txtDescuento_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        keyAscii = SoloNumeros(keyAscii, CType(sender, TextBox).Text)
        If keyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Counts the chosen table's DefaultView, so a row filter on it would change the result.
    ''' </summary>
    Function ValidaEmpleado() As Boolean
        If CType(dgTrabajadores2.DataSource, DataTable).DefaultView.Count > 0 Then
            Return True
        Else
            System.Windows.Forms.MessageBox.Show("Debe seleccionar trabajadores", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the key code to accept it, or 0 to reject it. Backspace (8) and digits pass. A "."
    ''' passes only when the text has none yet: with text "12" a "." returns 46, with "12.5" it
    ''' returns 0. Every other key returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

        Select Case Chr(Keyascii)
            Case "."
                If InStr(texto, ".") <> 0 Then
                    SoloNumeros = 0
                Else
                    SoloNumeros = Keyascii
                End If
        End Select
    End Function


    ''' <summary>
    ''' Adds one read-only column for CLAVE_TRABAJADOR, 92 pixels wide, to the grid's first table
    ''' style, with no row headers. If the grid has no style at index 0, the exception is shown as a
    ''' message.
    ''' </summary>
    Private Sub SetTableStyle1_()

        Try
            Dim myGridTable1 As DataGridTableStyle = dgTrabajadores1.TableStyles.Item(0)
            Dim Col As DataGridTextBoxColumn

            Col = New DataGridTextBoxColumn
            Col.MappingName = "CLAVE_TRABAJADOR"
            Col.HeaderText = "Trabajador"
            Col.Alignment = HorizontalAlignment.Left
            Col.Width = 92
            Col.NullText = ""
            myGridTable1.GridColumnStyles.Add(Col)

            myGridTable1.ReadOnly = True
            myGridTable1.RowHeadersVisible = False

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SetTableStyle1_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same layout for the chosen grid, so both grids show the worker key the same way.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Try
            Dim myGridTable2 As DataGridTableStyle = dgTrabajadores2.TableStyles.Item(0)
            Dim Col As DataGridTextBoxColumn

            Col = New DataGridTextBoxColumn
            Col.MappingName = "CLAVE_TRABAJADOR"
            Col.HeaderText = "Trabajador"
            Col.Alignment = HorizontalAlignment.Left
            Col.Width = 92
            Col.NullText = ""
            myGridTable2.GridColumnStyles.Add(Col)

            myGridTable2.ReadOnly = True
            myGridTable2.RowHeadersVisible = False

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Moves the candidate grid's current row into the chosen table, then refreshes the Accept
    ''' state and both counters.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim dtEmpleados As DataTable
            Dim dtFiltro As DataTable
            Dim RW As DataRow

            dtEmpleados = dgTrabajadores1.DataSource
            dtFiltro = dgTrabajadores2.DataSource

            If Not dtEmpleados Is Nothing AndAlso dtEmpleados.Rows.Count > 0 Then

                ' The current row comes from the grid's currency manager, through its DataRowView.
                RW = CType(Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores1.DataSource, Me.dgTrabajadores1.DataMember).Current, DataRowView).Row
                ' ImportRow adds a copy, so the original must still be removed from the candidate
                ' table. Mono's grid makes no row for the first one added to a table that shows none, and keeps its current
                ' row for good after; unbound while a worker is added, so that it takes the rows anew (as in <, >> and <<).
                dgTrabajadores2.DataSource = Nothing
                dtFiltro.ImportRow(RW)
                dgTrabajadores2.DataSource = dtFiltro

                dtEmpleados.Rows.Remove(RW)

                If dtFiltro.DefaultView.Count > 0 Then
                    btnAceptar.Enabled = True
                Else
                    btnAceptar.Enabled = False
                End If

                ' Clearing the search box raises TextChanged, which refilters. The filter is then
                ' reset so the whole candidate table shows again.
                txtTrabajador.Text = ""
                dtEmpleados.DefaultView.RowFilter = ""
                txtTrabajador.Focus()

                TotalesEmp(dtEmpleados, dtFiltro)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnSelect_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the chosen grid's current row back to the candidates. The counters are refreshed even
    ''' when the chosen table is empty.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click

        Try
            Dim dtEmpleados As DataTable
            Dim dtFiltro As DataTable
            Dim RW As DataRow

            dtEmpleados = dgTrabajadores1.DataSource
            dtFiltro = dgTrabajadores2.DataSource

            If Not dtFiltro Is Nothing AndAlso dtFiltro.Rows.Count > 0 Then

                RW = CType(Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores2.DataSource, Me.dgTrabajadores2.DataMember).Current, DataRowView).Row
                dgTrabajadores1.DataSource = Nothing
                dtEmpleados.ImportRow(RW)
                dgTrabajadores1.DataSource = dtEmpleados

                dtFiltro.Rows.Remove(RW)

                If dtFiltro.DefaultView.Count > 0 Then
                    btnAceptar.Enabled = True
                Else
                    btnAceptar.Enabled = False
                End If

            End If

            TotalesEmp(dtEmpleados, dtFiltro)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnBack_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Filters the candidates by key prefix. Quotes are doubled, so typing A'B gives the filter
    ''' "CLAVE_TRABAJADOR like 'A''B%'". Choose works only while some row is visible.
    ''' </summary>
    Private Sub txtTrabajador_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTrabajador.TextChanged
        Dim Foco As Boolean = txtTrabajador.Focused
        Try
            Dim dtEmpleados As DataTable

            dtEmpleados = dgTrabajadores1.DataSource
            ' Mono's grid begins editing a cell as its rows change, and takes the focus from the key the user types;
            ' unbound while it is filtered, so that it takes the rows anew after a filter that left none, and bound
            ' again also when the filter refuses the key.
            dgTrabajadores1.DataSource = Nothing
            Try
                dtEmpleados.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtTrabajador.Text.Replace("'", "''") & "%'"
            Finally
                dgTrabajadores1.DataSource = dtEmpleados
            End Try

            If dtEmpleados.DefaultView.Count > 0 Then
                ' Puts the first match under the cursor, so Choose moves that worker.
                dgTrabajadores1.Select(0)
                btnSelect.Enabled = True
            Else
                btnSelect.Enabled = False
            End If
            ' The focus goes back to the search box only if it had the focus before the refilter.
            If Foco AndAlso Not txtTrabajador.Focused Then txtTrabajador.Focus()

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("txtClave_TextChanged : " & ex.Message)
            ' Under Mono no box has the focus once the message is closed: the key box gets it back.
            If Foco AndAlso Not txtTrabajador.Focused Then txtTrabajador.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Changing company rebuilds both lists and both grids once loading is over.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Turns the company and capture controls on or off together. The document combo is also
    ''' enabled or disabled by FiltraDocumentos.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbTipoDocumento.Enabled = Valor
        txtTrabajador.Enabled = Valor
        btnSelect.Enabled = Valor
        btnBack.Enabled = Valor
        btnAceptar.Enabled = Valor
        txtHrTrabajador.Enabled = Valor
        txtHrComida.Enabled = Valor
        txtDiasComida.Enabled = Valor
        txtDiasDescanso.Enabled = Valor
        dtpBaja.Enabled = Valor
        chkForzarFecha.Enabled = Valor

    End Sub

    ''' <summary>
    ''' Binds a table to a checked list with the given display and value columns. It always returns
    ''' Nothing.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        'clb = CheckedListBox
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        Return Nothing
    End Function

    ''' <summary>
    ''' The first letter of the caption picks the action. When the caption starts with "S", or
    ''' nothing is checked, every item is checked and each "S" in the caption becomes "Des".
    ''' Otherwise every item is unchecked and "Des" becomes "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim valor As String

        valor = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or valor = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        'Selecciona todos los items
        Dim Index As Integer
        For Index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Index, CheckState.Checked)
            chkList.SetItemChecked(Index, True)
        Next

    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        'Deselecciona todos los items
        Dim Index As Integer
        For Index = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(Index, CheckState.Unchecked)
            chkList.SetItemChecked(Index, False)
        Next

    End Sub

    ''' <summary>
    ''' Both buttons toggle their own list and then refilter at once, which clears any chosen
    ''' workers.
    ''' </summary>
    Private Sub btnSeleccion2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Checking items does not refilter. Leaving either list does, once loading is over.
    ''' </summary>
    Private Sub chkAgrupado_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAgrupado.LostFocus
        If lcontinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    Private Sub chkSucursales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.LostFocus
        If lcontinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' A change in either the personnel combo or the contract type combo rebuilds the worker grids.
    ''' </summary>
    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged, cmbTContrato.SelectedIndexChanged
        If lcontinua = True Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The loop count is read once from the full candidate table. Each pass moves the current row,
    ''' and clearing the filter after each move lets later passes reach rows the search had hidden.
    ''' So every candidate moves.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Try
            Dim dtEmpleados As DataTable, dtFiltro As DataTable, RW As DataRow
            Dim x As Integer

            dtEmpleados = dgTrabajadores1.DataSource
            dtFiltro = dgTrabajadores2.DataSource

            For x = 1 To dtEmpleados.Rows.Count

                If Not dtEmpleados Is Nothing AndAlso (dtEmpleados.Rows.Count > 0) Then
                    RW = CType(Me.dgTrabajadores1.BindingContext(Me.dgTrabajadores1.DataSource, Me.dgTrabajadores1.DataMember).Current, DataRowView).Row
                    dgTrabajadores2.DataSource = Nothing
                    dtFiltro.ImportRow(RW)
                    dgTrabajadores2.DataSource = dtFiltro
                    dtEmpleados.Rows.Remove(RW)
                    dtEmpleados.DefaultView.RowFilter = ""
                End If
            Next
            btnAceptar.Enabled = IIf(dtFiltro.DefaultView.Count > 0, True, False)
            TotalesEmp(dtEmpleados, dtFiltro)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnCargaTodos_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves every chosen row back, one current row at a time. The loop count is read once from the
    ''' chosen table's row count.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim dtEmpleados As DataTable, dtFiltro As DataTable, RW As DataRow
            Dim x As Integer

            dtEmpleados = dgTrabajadores1.DataSource
            dtFiltro = dgTrabajadores2.DataSource

            For x = 1 To dtFiltro.Rows.Count
                If Not dtFiltro Is Nothing AndAlso dtFiltro.Rows.Count > 0 Then
                    RW = CType(Me.dgTrabajadores2.BindingContext(Me.dgTrabajadores2.DataSource, Me.dgTrabajadores2.DataMember).Current, DataRowView).Row
                    dgTrabajadores1.DataSource = Nothing
                    dtEmpleados.ImportRow(RW)
                    dgTrabajadores1.DataSource = dtEmpleados
                    dtFiltro.Rows.Remove(RW)
                End If
            Next
            btnAceptar.Enabled = IIf(dtFiltro.DefaultView.Count > 0, True, False)

            TotalesEmp(dtEmpleados, dtFiltro)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("btnQuitaTodos_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counts table rows, not view rows, so a search filter does not change the totals. Label13
    ''' shows the candidates and Label12 the chosen workers.
    ''' </summary>
    Private Sub TotalesEmp(ByVal Data1 As DataTable, ByVal Data2 As DataTable)
        Dim Empleados As String
        Dim Empleados2 As String

        Empleados = Data1.Rows.Count
        Empleados2 = Data2.Rows.Count

        Label13.Text = "Empleados: " & Empleados
        Label12.Text = "Empleados: " & Empleados2

    End Sub

    ''' <summary>
    ''' Index 0 turns the branch, department, worker and move controls on. Any other index turns
    ''' them off and enables Accept, since that category prints with only the company key. Returning
    ''' to index 0 sets Accept from the chosen row count.
    ''' </summary>
    Private Sub cmbCategoria_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCategoria.SelectedIndexChanged
        If lcontinua = True Then
            FiltraDocumentos()
            chkSucursales.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            chkAgrupado.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            dgTrabajadores1.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            dgTrabajadores2.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            txtTrabajador.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            cmbPersonal.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            btnAceptar.Enabled = True

            btnCargaTodos.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            btnSelect.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            btnBack.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            btnQuitaTodos.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            btnSeleccion2.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)
            btnSeleccion4.Enabled = IIf(cmbCategoria.SelectedIndex = 0, True, False)


            If cmbCategoria.SelectedIndex = 0 Then
                Dim dtFiltro As DataTable
                dtFiltro = dgTrabajadores2.DataSource
                btnAceptar.Enabled = IIf(dtFiltro.Rows.Count = 0, False, True)
            End If
        End If
    End Sub

End Class
End Namespace
