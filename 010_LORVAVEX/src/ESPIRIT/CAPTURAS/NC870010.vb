' Shows the job-position groups of a chosen company in a grid and lets the user add, edit, delete
' and export them. On load the grid columns are styled first, then the company combo is filled
' from the companies returned for the login, and the groups of the first company are loaded.
' Changing the combo reloads only the groups. Add and edit open NC870011 as a modal dialog and
' reload everything after it closes. Delete sends operation "B" through CLS_GENERAL and then
' writes an audit record through CLS_PARAMETROS.
Imports CO.LORVAVEX.ESPIRIT.BASEDATOS.CLS_SEGURIDAD.Login
Imports System.IO

Namespace ESPIRIT.CAPTURAS
Public Class NC870010

    ''' <summary>
    ''' Companies returned for the current login, bound to cmbEmpresa with CLAVE_COMPANIA as the
    ''' value and nombre_compania as the text.
    ''' </summary>
    Dim dtEMPRESA As New DataTable
    Dim dtGPOPUESTOS As New DataTable

    Private bContinua As Boolean = True
    Private txtCurrent As TextBox
    ''' <summary>
    ''' Stays False until Load has finished, so SelectedIndexChanged events raised while the combo
    ''' is first bound do not call FiltraGpoPuestos; TomaCatalogo calls it itself. If Load throws,
    ''' it stays False and changing the combo does nothing.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Key of the selected company, copied from cmbEmpresa.SelectedValue and passed to the dialog,
    ''' to the group query and to the delete.
    ''' </summary>
    Private CveEmpresa As String
    ''' <summary>
    ''' "A" for add and "E" for edit, handed to NC870011.
    ''' </summary>
    Private Operacion As String

    'Variables CatalogoGeneral_Puesto
    Private _usuario As String
    ''' <summary>
    ''' _desPuesto is filled by TomaValor; _descripcionBITA is built in btnBorrar_Click and cut to
    ''' length in CreaBitacora.
    ''' </summary>
    Private _descripcionBITA, _desPuesto As String
    Private mPUESTOS As CLS_GENERAL
    ''' <summary>
    ''' Set by TomaValor from CLAVE_GRUPO of the grid's current row.
    ''' </summary>
    Private CveGpoPuesto As String

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Private Sub NC870010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is shown before the catalogs load, so its window is already on screen while
            ' the queries run.
            Me.Show()
            ' Column styles go onto the designer's first table style before any table is bound to
            ' the grid.
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC870010_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

#Region "CatalogoGeneral_GPOPUESTOS"

    Private Sub SetCatalogosGenerales()

        TomaCatalogo()

    End Sub

    Private Sub TomaCatalogo()

        Try
            ' If the query returns Nothing or no rows, the else branch disables the grid and all
            ' four action buttons, so only Cerrar stays usable.
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            If dtEMPRESA IsNot Nothing _
                AndAlso dtEMPRESA.Rows.Count > 0 Then

                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                ' Picking index 0 starts on the first company. CveEmpresa is read here directly
                ' because during load the combo's change handler is gated by lcontinua.
                cmbEmpresa.SelectedIndex = 0

                CveEmpresa = cmbEmpresa.SelectedValue
                FiltraGpoPuestos()

            Else

                cmbEmpresa.Enabled = False
                dgDatos.Enabled = False

                btnNuevo.Enabled = False
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False

            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " + ex.Message)
        End Try

    End Sub

    Private Sub FiltraGpoPuestos()

        Try

            ' CveEmpresa is trimmed here, so it must already hold a value; any exception is shown
            ' in the message box below.
            dtGPOPUESTOS = CLS_CATALOGOS.GetGrupoPuestos(CveEmpresa.Trim, "")

            If dtGPOPUESTOS IsNot Nothing AndAlso dtGPOPUESTOS.Rows.Count > 0 Then
                dgDatos.Enabled = True
                dgDatos.DataSource = dtGPOPUESTOS

                ' The first row is selected so that Edit and Delete have a row to work on.
                dgDatos.Select(0)

                btnEditar.Enabled = True
                btnBorrar.Enabled = True
                btnExcel.Enabled = True

            Else
                ' The grid is unbound and Edit, Delete and Excel are disabled. btnNuevo is left as
                ' it was, so a first group can still be added.
                dgDatos.Enabled = False
                dgDatos.DataSource = Nothing
                btnEditar.Enabled = False
                btnBorrar.Enabled = False
                btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("FiltraGpoPuestos : " + ex.Message)
        End Try

    End Sub

    Private Sub SetTableStyle_()
        Try

            dgDatos.AllowNavigation = True

            ' Needs a table style at index 0; if there is none, the exception is reported and no
            ' columns are added.
            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)
            Dim Col As DataGridTextBoxColumn

            Col = New DataGridTextBoxColumn
            With Col
                .MappingName = "id"
                .HeaderText = "id"
                .Alignment = HorizontalAlignment.Left
                ' Width 0 hides id on screen, but ExportaDataGridToExcel still exports it because
                ' it walks every column style.
                .Width = 0
            End With
            ts.GridColumnStyles.Add(Col)

            Col = New DataGridTextBoxColumn
            With Col
                .MappingName = "CLAVE_GRUPO"
                .HeaderText = "Clave"
                .Alignment = HorizontalAlignment.Left
                .Width = 100
                .NullText = ""
            End With
            ts.GridColumnStyles.Add(Col)

            Col = New DataGridTextBoxColumn
            With Col
                .MappingName = "DESCRIPCION"
                .HeaderText = "Descripcion"
                .Alignment = HorizontalAlignment.Left
                .Width = 440
                .NullText = ""
            End With
            ts.GridColumnStyles.Add(Col)

            ' The grid is read-only; groups are changed only through NC870011 or the delete
            ' button.
            ts.ReadOnly = True

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub

    Private Sub TomaValor()

        Dim dtGruposPuestos As DataTable
        Dim myRowView As DataRowView
        Dim myRow As DataRow

        Try
            dtGruposPuestos = dgDatos.DataSource
            If dtGruposPuestos IsNot Nothing AndAlso dtGruposPuestos.Rows.Count > 0 Then

                ' The current row comes from the grid's CurrencyManager, and .Row gives its
                ' underlying DataRow.
                myRowView = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView)

                myRow = myRowView.Row

                ' When the grid holds no rows, these two fields keep whatever values they had
                ' before.
                CveGpoPuesto = myRow("CLAVE_GRUPO")
                _desPuesto = myRow("DESCRIPCION")

            End If

        Catch ex As Exception
            MessageBox.Show("TomaValor : " + ex.Message)
        End Try

    End Sub

    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Dim catGpos As NC870011

        ' Add mode passes an empty group key, so the dialog starts with no group.
        Operacion = "A"
        catGpos = New NC870011
        With catGpos
            .Operacion = Operacion.Trim
            .CveEmpresa = CveEmpresa.Trim
            .TitEmpresa = cmbEmpresa.Text.Trim
            .cveGpoPuesto = ""
        End With
        catGpos.ShowDialog()
        ' ShowDialog blocks until the dialog closes. TomaCatalogo then rebinds the companies,
        ' which sets the combo back to the first company.
        catGpos.Dispose()

        TomaCatalogo()

    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        ' dgDatos.DoubleClick also runs this handler, so this check stops a double-click from
        ' editing while Edit is disabled, for example when there are no groups.
        If Not btnEditar.Enabled Then
            Exit Sub
        End If

        TomaValor()

        Dim catGpos As NC870011

        Operacion = "E"
        catGpos = New NC870011
        With catGpos
            .Operacion = Operacion.Trim
            .TitEmpresa = cmbEmpresa.Text.Trim
            .CveEmpresa = CveEmpresa.Trim
            .cveGpoPuesto = CveGpoPuesto.Trim
            .DesGpoPuesto = _desPuesto.Trim
        End With
        catGpos.ShowDialog()
        catGpos.Dispose()

        TomaCatalogo()

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        ' Key and description of the current row are sent with operation "B".
        TomaValor()

        mPUESTOS = New CLS_GENERAL

        Try


            With mPUESTOS
                .CveEmpresa = CveEmpresa.Trim()
                .CvePuesto = CveGpoPuesto.Trim
                .Descripcion = _desPuesto.Trim
            End With
            mPUESTOS.ActualizaGrupoPuestos("B")

            '*********** BITACORA **************
            _descripcionBITA = "CATALOGO GRUPO PUESTOS, Operacion: " + "BORRAR"
            ' Example: company 01 and group G1 with description Ventas give "CATALOGO GRUPO
            ' PUESTOS, Operacion: BORRAR, Empresa: 01, Grupo Puesto : G1-Ventas".
            _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
            _descripcionBITA += ", Grupo Puesto : " + CveGpoPuesto.Trim + "-" + _desPuesto.Trim

            CreaBitacora()

            MessageBox.Show("Grupo de Puesto Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' The deleted row is unselected before the list is rebuilt.
            dgDatos.UnSelect(dgDatos.CurrentRowIndex)
            TomaCatalogo()

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " + ex.Message)
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        ' Buttons are disabled during the export so that no other action can start, then
        ' re-enabled afterwards whatever the result.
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

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim rs As DataTable
        Dim dr As DataRow
        ' Indexes 0 to 200 give room for 201 column styles; headers and mapping names share the
        ' same index.
        Dim columns(200), fields(200), field As String
        Dim Col As DataGridColumnStyle
        Dim NumRow, NumCols, i As Integer
        Dim Ts As DataGridTableStyle
        Dim appxls As Object = Nothing

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            NumRow = 1
            i = 0
            NumCols = 0

            'tomo las columnas del datagrid
            If Datos.TableStyles(0) IsNot Nothing Then
                Ts = Datos.TableStyles(0)
                ' Headers and mapping names are collected in column-style order, and that order
                ' becomes the column order in Excel.
                For Each Col In Ts.GridColumnStyles
                    columns(NumCols) = Col.HeaderText
                    fields(NumCols) = Col.MappingName
                    NumCols = NumCols + 1
                Next
            End If

            'Se procedio a exportar a excel
            appxls = CreateObject("Excel.Application")

            With appxls
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                For i = 0 To NumCols - 1
                    field = columns(i)
                    ' Row 1 holds the headers. Excel cells are 1-based, so grid column i goes to
                    ' sheet column i+1.
                    .Cells(NumRow, i + 1).Value = field
                Next

                NumRow = NumRow + 1
                For Each dr In CType(Datos.DataSource, DataTable).Rows
                    'Llena el columns
                    i = 1
                    For i = 0 To NumCols - 1
                        ' Each value is looked up by mapping name. For example, 3 styles and 2
                        ' data rows fill A1:C3.
                        .Cells(NumRow, i + 1).Value = dr(fields(i).Trim())
                    Next
                    NumRow = NumRow + 1
                Next

                ' The workbook is shown only after it is filled and is left open for the user.
                appxls.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If appxls IsNot Nothing Then
                ' Releasing the COM reference in Finally frees this process's handle to Excel
                ' whether or not the export succeeded.
                If System.Runtime.InteropServices.Marshal.IsComObject(appxls) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(appxls)
            End If
        End Try

    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myCellStruct As DataGridCell

        ' Moves the current cell to column 0 of the clicked row and highlights the whole row.
        myCellStruct.RowNumber = dgDatos.CurrentRowIndex
        myCellStruct.ColumnNumber = 0

        dgDatos.CurrentCell = myCellStruct

        dgDatos.Select(myCellStruct.RowNumber)

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            CveEmpresa = cmbEmpresa.SelectedValue
            FiltraGpoPuestos()
        End If
    End Sub

    Private Sub CreaBitacora()
        Dim cls As CLS_PARAMETROS

        Try
            cls = New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With cls
                .Bita_Fecha = Now.Date
                ' The time is stored as a 24-hour "HH:mm:ss" string, separate from the date.
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Formulario As String
            Dim Aplicacion As String
            Formulario = Me.Name.Trim
            Aplicacion = Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            ' Drops the last four characters of the file name, for example "APP.exe" becomes
            ' "APP", to get the application key used in the lookup.
            Aplicacion = Mid(Aplicacion.Trim, 1, Len(Aplicacion.Trim) - 4)
            Dim url As String
            url = CLS_CATALOGOS.GetLinkURLVideo(Aplicacion.Trim, Formulario.Trim, Secuencia)
            ' An empty URL means no help video is registered for this form and sequence.
            If url.Trim <> String.Empty Then
                ' The URL is opened in Internet Explorer.
                System.Diagnostics.Process.Start("Iexplore.exe", url.Trim)
            Else
                MessageBox.Show("La Pantalla " + Formulario.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
End Namespace
