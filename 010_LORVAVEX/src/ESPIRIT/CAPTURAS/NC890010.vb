' Shows the job positions of a company picked in a combo box, and lets the user add, edit or
' delete them or export the grid to Excel. On load the grid columns are styled first. Then the
' companies for the logged-in user are fetched and FiltraPuestos binds that company's positions to
' the grid. Add and edit open NC890011 modally with operation code "A" or "E", then reload the
' catalog and restore the company that was selected. Delete calls the backend and, on success,
' writes an audit entry through CreaBitacora. TomaValor fills the shared fields CvePuesto and
' _desPuesto from the current grid row, and lcontinua keeps combo events idle until loading
' finishes.
Imports System.Resources
Namespace ESPIRIT.CAPTURAS
Public Class NC890010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each of these tables is replaced by the result of a service call, so the initial instances
    ''' are only placeholders until then.
    ''' </summary>
    Dim dtDEPARTAMENTOS As New DataTable
    Dim dtEMPRESA As New DataTable
    Dim dtPUESTOS As New DataTable
    Dim bContinua As Boolean = True

    Dim txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until Load completes, so the SelectedIndexChanged raised while TomaCatalogo
    ''' binds the combo does not run FiltraPuestos a second time during startup.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Company key taken from the combo's ValueMember; every load, child form and delete call uses
    ''' this value.
    ''' </summary>
    Dim CveEmpresa As String
    Dim CvePuesto As String
    ''' <summary>
    ''' "A" means add and "E" means edit; the value is passed on to NC890011.
    ''' </summary>
    Dim Operacion As String
    Dim Clave_Concepto As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Private _usuario As String
    Private _descripcionBITA As String
    Private _desDepto As String
    Private _desPuesto As String
    ''' <summary>
    ''' Holds the company key across a reload, because TomaCatalogo resets the combo to its first
    ''' item.
    ''' </summary>
    Private _ValorSelec As String
    Private _ValorSelecD As String
    Dim mPUESTOS As CLS_GENERAL

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Metodos Clientes a los Servicios Web "

    Private Sub NC890010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form before the catalogs load, so the window is visible while the service
            ' calls run.
            Me.Show()
            ' Column styles must exist before any data is bound, so this runs ahead of the catalog
            ' load.
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC890010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

#End Region


    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub
    Private Sub TomaCatalogo()
        Try
            ' Companies are filtered by the trimmed login of the current user.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
            If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Selecting index 0 makes the first company current, and CveEmpresa is read here
                ' directly because the change handler may still be gated by lcontinua.
                cmbEmpresa.SelectedIndex = 0
                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraPuestos()
            Else
                ' With no companies everything is disabled, including btnNuevo, since no company
                ' key exists to add under.
                cmbEmpresa.Enabled = False
                dgDatos.Enabled = False
                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub
    Private Sub FiltraPuestos()
        Try
            dtPUESTOS = CLS_GENERAL.GetCatPuestosUnico(CveEmpresa.Trim, "")

            If Not dtPUESTOS Is Nothing AndAlso dtPUESTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtPUESTOS
                dgDatos.Select(0)
                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True
            Else
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraPuestos : " & ex.Message)
        End Try
    End Sub
    Private Sub SetTableStyle_()
        Dim ts1 As DataGridTableStyle
        Dim aColStyle As DataGridTextBoxColumn


        Try
            dgDatos.AllowNavigation = True

            ' Relies on a table style already present at index 0; if the collection is empty the
            ' indexer throws and the catch shows the message.
            ts1 = dgDatos.TableStyles(0)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                ' MappingName must match a column name in the table returned by GetCatPuestosUnico
                ' for the style to bind to it.
                .MappingName = "cve10"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 55
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                .MappingName = "txt6"
                .HeaderText = "Descripcion"
                .Alignment = HorizontalAlignment.Left
                .Width = 235
                .NullText = ""
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                .MappingName = "txt342"
                .HeaderText = "Factor"
                .Alignment = HorizontalAlignment.Left
                .Width = 50
                .NullText = ""
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                .MappingName = "num9"
                .HeaderText = "Sueldo Base"
                .Alignment = HorizontalAlignment.Right
                .Width = 75
                .NullText = ""
                ' A value of 12345.5 is shown as 12,345.50.
                .Format = "##,###0.00"
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                .MappingName = "num10"
                .HeaderText = "Plazas"
                .Alignment = HorizontalAlignment.Right
                .Width = 45
                .Format = "##,###0"
                .NullText = ""
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                .MappingName = "cuota_sindical"
                .HeaderText = "Cuota Sindical"
                .Alignment = HorizontalAlignment.Right
                .Width = 83
                .Format = "##,###0.000"
                ' A null union fee shows as "0", while the other columns show blank for null.
                .NullText = "0"
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            aColStyle = New DataGridTextBoxColumn
            With aColStyle
                .MappingName = "OCUP_STPS"
                .HeaderText = "Clave STPS"
                .Alignment = HorizontalAlignment.Right
                .Width = 88
                .NullText = ""
            End With
            ts1.GridColumnStyles.Add(aColStyle)

            ' Grid cells cannot be edited in place; changes go through NC890011.
            ts1.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub TomaValor()
        Try
            Dim dtPlazas As DataTable = dgDatos.DataSource
            If Not dtPlazas Is Nothing Then
                If dtPlazas.Rows.Count > 0 Then
                    ' Reads the row under the grid's CurrencyManager and goes through
                    ' DataRowView.Row, so the underlying DataRow is returned even when the grid is
                    ' sorted.
                    Dim myRow As DataRow = CType(CType(dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember), CurrencyManager).Current, DataRowView).Row
                    ' When the table has no rows these assignments are skipped, and CvePuesto
                    ' keeps its previous value.
                    CvePuesto = myRow("cve10")
                    _desPuesto = myRow("txt6")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        ' Saved before the dialog so that the line after the reload can reselect the same company.
        _ValorSelec = CveEmpresa.Trim()
        Dim form As New NC890011
        form.Operacion = Operacion.Trim
        form.CveEmpresa = CveEmpresa.Trim
        form.cvePuesto = ""
        form.usuario = gUSUARIO.Login
        ' ShowDialog blocks until the child form closes. The catalog is then reloaded whether or
        ' not anything was saved.
        form.ShowDialog()
        form.Dispose()
        TomaCatalogo()
        Me.cmbEmpresa.SelectedValue = _ValorSelec.Trim
    End Sub

    ''' <summary>
    ''' A double-click on the grid also runs this handler as an edit.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.DoubleClick, btnEditar.Click
        If dgDatos.DataSource Is Nothing Then Exit Sub
        TomaValor()
        Operacion = "E"

        _ValorSelec = CveEmpresa.Trim()
        Dim form As New NC890011
        form.Operacion = Operacion.Trim
        form.CveEmpresa = CveEmpresa.Trim
        form.cvePuesto = CvePuesto.Trim
        form.usuario = gUSUARIO.Login
        form.ShowDialog()
        form.Dispose()
        TomaCatalogo()
        Me.cmbEmpresa.SelectedValue = _ValorSelec.Trim

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        mPUESTOS = New CLS_GENERAL
        _ValorSelec = CveEmpresa.Trim()
        Try
            ' A True result means the position was already replicated and was not deleted; False
            ' means it was deleted.
            If mPUESTOS.BorraPuestosUnico(CveEmpresa.Trim, CvePuesto.Trim) = True Then
                MessageBox.Show("El Puesto ya fue replicado, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The audit text records the operation, company, and position key with its
                ' description.
                _descripcionBITA = "CATALOGO PUESTOS UNICO, " & "Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Puesto : " & CvePuesto.Trim & "-" & _desPuesto.Trim
                CreaBitacora()
                MessageBox.Show("Puesto Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        End Try
        ' Runs after either branch and after an exception, so the selected company is always put
        ' back.
        Me.cmbEmpresa.SelectedValue = _ValorSelec.Trim


    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' The other buttons are disabled during the blocking export and then all four are enabled
        ' again, whatever their state was before.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False
        ExportaDataGridToExcel(dgDatos)
        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim fila As Integer
        Dim DeRow As DataRow
        Dim exApp As Object
        Dim j As Integer

        Dim ts As DataGridTableStyle
        Dim dgColumna As DataGridColumnStyle
        ' Each array holds 201 entries, which caps the number of exported columns; this grid
        ' defines seven.
        Dim Tokens(200) As String
        Dim MapTokens(200) As String

        Dim columna As Integer
        Dim dato As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            fila = 1
            j = 0

            columna = 0
            If Not Datos.TableStyles(0) Is Nothing Then
                ts = Datos.TableStyles(0)
                ' Headers and mapping names are collected in column-style order, so the sheet
                ' columns follow the grid's column order.
                For Each dgColumna In ts.GridColumnStyles
                    Tokens(columna) = dgColumna.HeaderText
                    MapTokens(columna) = dgColumna.MappingName
                    columna = columna + 1
                Next
            End If

            ' Late-bound COM automation; this needs Excel registered on the machine.
            exApp = CreateObject("Excel.Application")
            With exApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For j = 0 To columna - 1
                    dato = Tokens(j)
                    ' Excel cells are 1-based, so grid column j goes to sheet column j + 1, with
                    ' the headers in row 1.
                    .Cells(fila, j + 1).Value = dato
                Next
                fila = fila + 1
                ' Values come raw from the DataTable in table order, so the grid's Format strings
                ' and any grid sorting are not applied.
                For Each DeRow In CType(Datos.DataSource, DataTable).Rows
                    j = 1
                    For j = 0 To columna - 1
                        .Cells(fila, j + 1).Value = DeRow(MapTokens(j).Trim)
                    Next
                    fila = fila + 1
                Next
                ' The workbook is made visible only after every row is written.
                exApp.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If exApp IsNot Nothing Then
                ' Releases this process's COM reference; Excel itself stays open because it was
                ' made visible.
                If System.Runtime.InteropServices.Marshal.IsComObject(exApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(exApp)
            End If
        End Try
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myDataGridCell As DataGridCell
        ' On every cell change the cursor is moved to column 0 and the whole row is selected, so
        ' the grid behaves like a row picker.
        myDataGridCell.RowNumber = dgDatos.CurrentRowIndex
        myDataGridCell.ColumnNumber = 0
        dgDatos.CurrentCell = myDataGridCell
        dgDatos.Select(myDataGridCell.RowNumber)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores changes until Load has finished.
        If lcontinua = True Then
            CveEmpresa = cmbEmpresa.SelectedValue

            FiltraPuestos()
        End If
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mBitacora As CLS_PARAMETROS
            mBitacora = New CLS_PARAMETROS
            ' Truncates the audit text to at most 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mBitacora.Bita_Fecha = Now.Date
            ' The time is stored as a 24-hour string, for example 14:05:09.
            mBitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            mBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            mBitacora.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath & "   forma : " & Me.Name
            mBitacora.Bita_Descripcion = _descripcionBITA
            ' The machine name is read from the COMPUTERNAME environment variable.
            mBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            mBitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

#Region "Formularios Videos"

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 selects the first help video registered for this form.
        Ejecuta_Link_Video(0)
    End Sub
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Forma As String = Me.Name.Trim
            Dim URLlbl As String
            Dim Ejecutable As String = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Drops the last four characters of the file name, so "App.exe" becomes "App", the key
            ' used for the video lookup.
            Ejecutable = Mid(Ejecutable.Trim, 1, Len(Ejecutable.Trim) - 4)
            URLlbl = CLS_CATALOGOS.GetLinkURLVideo(Ejecutable.Trim, Forma.Trim, Secuencia)
            ' An empty URL means no video is registered, and a warning is shown instead.
            If URLlbl.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", URLlbl.Trim)
            Else
                MessageBox.Show("La Pantalla " & Forma.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch EX As Exception
            ' Any failure, from the lookup or from starting the browser, ends in this one generic
            ' message.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
End Namespace
