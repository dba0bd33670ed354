' Maintains a catalog of academic grades grouped by academic level: the user picks a level in
' cmbNivel, its grades appear in dgDatos, and new, edit, delete, Excel export and help-video
' actions work on that level and the selected grade row. On load the grid columns are styled, then
' the level catalog is bound and FiltraNiveles loads the first level's grades. FiltraNiveles and
' TomaValor fill the shared fields CveNivelEsco, CveGradoEsco and _desGradoEsco, which the new,
' edit and delete handlers read. After each add, edit or delete, TomaCatalogo rebinds everything,
' which puts the combo back on its first level. Deletions are checked for references first and
' then written to the user log through CreaBitacora.
Imports VB = Microsoft.VisualBasic

Namespace ESPIRIT.CAPTURAS
Public Class NC740010

    '+++variables generales
    Dim dtNIVELES As New DataTable
    Dim dtGRADO As New DataTable
    ''' <summary>
    ''' Stays False until NC740010_Load has styled the grid and loaded the catalogs, so
    ''' SelectedIndexChanged events raised while the combo is first bound do not call FiltraNiveles;
    ''' TomaCatalogo calls it explicitly instead.
    ''' </summary>
    Dim bContinua As Boolean = False
    Dim txtCurrent As TextBox
    Dim bCambio As Boolean = False
    Dim CveNivelEsco As String
    ''' <summary>
    ''' Grade key and description of the current grid row, refreshed by TomaValor; if the grid has
    ''' no rows they keep their previous values.
    ''' </summary>
    Dim CveGradoEsco As String
    Dim _desGradoEsco As String
    ''' <summary>
    ''' Letter code set by each action handler ("A" new, "E" edit, "B" delete) and handed to
    ''' NC740011.
    ''' </summary>
    Dim Operacion As String
    Dim Clave_Concepto As String

    Private _usuario As String
    ''' <summary>
    ''' Log text assembled in btnBorrar_Click and cut to 2000 characters by CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(value As String)
            _usuario = value
        End Set
    End Property

#Region " Codigo generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    Private Sub NC740010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            ' Column styles are added before the first binding in TomaCatalogo so the grid shows
            ' only the clave and descripcion columns.
            SetTableStyle_()
            SetCatalogosGenerales()
            ' Set only if both steps above succeed; after an exception combo changes will not
            ' refilter the grid.
            bContinua = True
        Catch ex As Exception
            MessageBox.Show("NC740010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    Private Sub TomaCatalogo()
        Try
            dtNIVELES = CLS_GENERAL.GetCatNivelAcademico("", "S")
            If dtNIVELES IsNot Nothing AndAlso dtNIVELES.Rows.Count > 0 Then
                cmbNivel.Enabled = True
                cmbNivel.DataSource = dtNIVELES
                cmbNivel.DisplayMember = "descripcion"
                cmbNivel.ValueMember = "clave"
                ' Selecting index 0 and then calling FiltraNiveles directly loads the grades even
                ' while bContinua is still False during load.
                cmbNivel.SelectedIndex = 0
                FiltraNiveles()
            Else
                cmbNivel.Enabled = False
                cmbNivel.DataSource = Nothing
                ' DataSource was just set to Nothing, so each IIf yields False and all four action
                ' buttons end disabled.
                btnNuevo.Enabled = IIf(cmbNivel.DataSource IsNot Nothing, True, False)
                btnEditar.Enabled = IIf(cmbNivel.DataSource IsNot Nothing, True, False)
                btnBorrar.Enabled = IIf(cmbNivel.DataSource IsNot Nothing, True, False)
                btnExcel.Enabled = IIf(cmbNivel.DataSource IsNot Nothing, True, False)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub SetTableStyle_()
        Try
            dgDatos.AllowNavigation = True
            ' Relies on a table style already present at index 0; if there is none, the exception
            ' is caught and shown.
            Dim MyTableStyle As DataGridTableStyle = dgDatos.TableStyles(0)
            Dim MyColumStyle As New DataGridTextBoxColumn
            MyColumStyle.MappingName = "clave"
            MyColumStyle.HeaderText = "Clave"
            MyColumStyle.Alignment = HorizontalAlignment.Left
            MyColumStyle.Width = 60
            MyTableStyle.GridColumnStyles.Add(MyColumStyle)
            MyColumStyle = New DataGridTextBoxColumn
            MyColumStyle.MappingName = "descripcion"
            MyColumStyle.HeaderText = "Descripcion"
            MyColumStyle.Alignment = HorizontalAlignment.Left
            MyColumStyle.Width = 340
            MyColumStyle.NullText = ""
            MyTableStyle.GridColumnStyles.Add(MyColumStyle)
            ' The grid is view-only; changes are made through NC740011 or the delete button.
            MyTableStyle.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaValor()
        Try
            Dim dt As DataTable = dgDatos.DataSource
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim drFila As DataRow
                ' The grid's currency manager tracks the current row, which
                ' dgDatos_CurrentCellChanged keeps selected, so this reads the highlighted grade.
                drFila = CType(dgDatos.BindingContext.Item(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row()
                CveGradoEsco = drFila("clave")
                _desGradoEsco = drFila("descripcion")
            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        Dim pantalla As New NC740011
        With pantalla
            .Operacion = Operacion.Trim
            .CveNivelEsco = CveNivelEsco.Trim
            .CveGradoEsco = ""
            .usuario = gUSUARIO.Login
            ' ShowDialog blocks until NC740011 closes; the form is then disposed and TomaCatalogo
            ' reloads the grades with any changes.
            .ShowDialog()
            .Dispose()
        End With
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Also handles a double click on the grid, so double-clicking a row opens it for editing.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        TomaValor()
        Operacion = "E"
        Dim pantalla As New NC740011
        With pantalla
            .Operacion = Operacion.Trim
            .CveNivelEsco = CveNivelEsco.Trim
            .CveGradoEsco = CveGradoEsco.Trim
            .usuario = gUSUARIO.Login
            .ShowDialog()
            .Dispose()
        End With
        TomaCatalogo()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        TomaValor()
        Operacion = "B"
        Dim Sql As String
        Dim ConRenglones As SqlClient.SqlConnection
        Dim cmdRenglones As SqlClient.SqlCommand
        Dim daRenglones As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            ' Reference check: any row in dbENC76 with the same level and grade blocks the delete.
            Sql = "select txt586 from dbENC76 " &
                  "where (txt145 = @nivel) and (txt586 = @grado)"

            ConRenglones = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConRenglones.Open()
            cmdRenglones = New SqlClient.SqlCommand
            cmdRenglones.Connection = ConRenglones
            ' CommandTimeout is in seconds.
            cmdRenglones.CommandTimeout = 30000
            cmdRenglones.CommandType = CommandType.Text
            cmdRenglones.CommandText = Sql
            cmdRenglones.Parameters.AddWithValue("@nivel", CveNivelEsco.Trim)
            cmdRenglones.Parameters.AddWithValue("@grado", CveGradoEsco.Trim)
            daRenglones = New SqlClient.SqlDataAdapter(cmdRenglones)
            daRenglones.Fill(dt)

            If dt.Rows.Count > 0 Then
                MessageBox.Show("El grado academico tiene referencias en empleados, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The first connection and its objects are released before a second connection is
                ' opened for the delete.
                ConRenglones.Close()
                cmdRenglones.Dispose()
                dt.Dispose()
                daRenglones.Dispose()
                ConRenglones.Dispose()

                Sql = "delete from dtDET_ESCOLARIDAD " &
                      "where (CLAVE_ESCOLARIDAD = @nivel) and (CLAVE_CARRERA = @grado)"

                ConRenglones = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                ConRenglones.Open()
                cmdRenglones = New SqlClient.SqlCommand
                cmdRenglones.Connection = ConRenglones
                cmdRenglones.CommandTimeout = 180
                cmdRenglones.CommandType = CommandType.Text
                cmdRenglones.CommandText = Sql
                cmdRenglones.Parameters.AddWithValue("@nivel", CveNivelEsco.Trim)
                cmdRenglones.Parameters.AddWithValue("@grado", CveGradoEsco.Trim)
                daRenglones = New SqlClient.SqlDataAdapter(cmdRenglones)
                ' Fill runs the DELETE statement; it returns no rows, so dt stays empty.
                daRenglones.Fill(dt)
                ConRenglones.Close()
                cmdRenglones.Dispose()
                dt.Dispose()
                daRenglones.Dispose()
                ConRenglones.Dispose()


                ' Log entry combines the combo's level key and text with the stored grade key and
                ' description.
                _descripcionBITA = "CATALOGO GRADO ACADEMICO, Operacion: BORRAR"
                _descripcionBITA &= ", Nivel Academico: " & cmbNivel.SelectedValue.Trim & "-" & cmbNivel.Text.Trim
                _descripcionBITA += ", Grado Escolar: " & CveGradoEsco.Trim & "-" & _desGradoEsco.Trim
                CreaBitacora()

                MessageBox.Show("Grado academico Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clears the row highlight before TomaCatalogo rebinds the grid.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' Runs on every path; closing or disposing objects that were already released is
            ' allowed, and the Nothing checks cover an exception raised before an object was
            ' created.
            If ConRenglones IsNot Nothing Then ConRenglones.Close()
            If cmdRenglones IsNot Nothing Then cmdRenglones.Dispose()
            dt.Dispose()
            If daRenglones IsNot Nothing Then daRenglones.Dispose()
            If ConRenglones IsNot Nothing Then ConRenglones.Dispose()
        End Try
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Buttons are disabled while the synchronous Excel fill runs and re-enabled afterwards
        ' whatever the outcome.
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
        Dim fila As DataRow
        Dim xlApp As Object
        Dim i As Integer
        Dim j As Integer
        Dim columna As DataGridTableStyle
        Dim columna_estilo As DataGridColumnStyle
        ' Each array holds 201 entries (indexes 0 to 200); a table style with more columns raises
        ' an exception that is caught below.
        Dim arrHeader(200) As String
        Dim arrMapping(200) As String
        Dim vmax As Integer
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' i is the 1-based Excel row, starting at the header row; vmax counts the exported
            ' columns.
            i = 1 : j = 0 : vmax = 0
            If Not Datos.TableStyles(0) Is Nothing Then
                columna = Datos.TableStyles(0)
                ' Headers and field names come from the grid's table style, so only the styled
                ' columns are exported, in style order (here clave, then descripcion).
                For Each columna_estilo In columna.GridColumnStyles
                    arrHeader(vmax) = columna_estilo.HeaderText
                    arrMapping(vmax) = columna_estilo.MappingName
                    vmax = vmax + 1
                Next
            End If

            ' Late-bound COM automation; if Excel cannot be started, the exception is reported by
            ' the Catch block.
            xlApp = CreateObject("Excel.Application")

            With xlApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                For j = 0 To vmax - 1
                    ' Excel cells are 1-based, so with vmax = 2 the headers go to A1 and B1 and
                    ' the first data row is written to row 2.
                    .Cells(i, j + 1).Value = arrHeader(j)
                Next
                i = i + 1
                ' Rows are written in the DataTable's own order, not in any sort applied in the
                ' grid.
                For Each fila In CType(Datos.DataSource, DataTable).Rows
                    j = 1
                    For j = 0 To vmax - 1
                        .Cells(i, j + 1).Value = fila.Item(arrMapping(j).Trim)
                    Next
                    i = i + 1
                Next
                ' Excel is made visible only after every cell is filled, leaving the workbook open
                ' for the user.
                xlApp.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If xlApp IsNot Nothing Then
                ' Drops this process's COM reference; the visible Excel instance stays open.
                If System.Runtime.InteropServices.Marshal.IsComObject(xlApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Whenever any cell takes focus, focus moves to column 0 of the same row and the whole row is
    ''' selected, keeping the current row visibly highlighted for TomaValor.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim Posicion As New DataGridCell
        Posicion.RowNumber = dgDatos.CurrentRowIndex
        Posicion.ColumnNumber = 0
        dgDatos.CurrentCell = Posicion
        dgDatos.Select(Posicion.RowNumber)
    End Sub

    Private Sub FiltraNiveles()
        CveNivelEsco = CStr(cmbNivel.SelectedValue)
        ' Grades for the chosen level; an empty or missing result disables the grid and clears its
        ' binding.
        dtGRADO = CLS_GENERAL.GetCatGradoAcademico(CveNivelEsco.Trim, "")
        If dtGRADO IsNot Nothing AndAlso dtGRADO.Rows.Count > 0 Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtGRADO
            dgDatos.Select(0)
        Else
            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing
        End If
        ' IIf returns Object, which is converted to Boolean; the three buttons are enabled only
        ' when grades are bound.
        btnEditar.Enabled = IIf(dgDatos.DataSource IsNot Nothing, True, False)
        btnBorrar.Enabled = IIf(dgDatos.DataSource IsNot Nothing, True, False)
        btnExcel.Enabled = IIf(dgDatos.DataSource IsNot Nothing, True, False)
    End Sub

    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged
        If bContinua = True Then
            FiltraNiveles()
        End If
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim _Bitacora As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            _Bitacora.Bita_Fecha = VB.Now.Date
            ' Date and time are stored separately, the time formatted on a 24-hour clock.
            _Bitacora.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            _Bitacora.Bita_Usuario = gUSUARIO.Login.Trim
            _Bitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            _Bitacora.Bita_Descripcion = _descripcionBITA
            ' Machine name read from the COMPUTERNAME environment variable.
            _Bitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            _Bitacora.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Nombre As String, Aplicacion As String
            Aplicacion = Me.Name.Trim
            Nombre = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Removes the last four characters of the executable file name, e.g. "SISTEMA.exe"
            ' becomes "SISTEMA"; a name shorter than four characters makes Mid throw, which the
            ' Catch block reports.
            Nombre = Mid(Nombre.Trim, 1, Len(Nombre.Trim) - 4) 'Obtiene el nombre del sistema
            Dim LinkURLVideo As String
            ' The lookup uses the program name, this form's name and the sequence number (0 from
            ' LinkLabel1).
            LinkURLVideo = CLS_CATALOGOS.GetLinkURLVideo(Nombre.Trim, Aplicacion.Trim, Secuencia)
            If LinkURLVideo.Trim <> String.Empty Then
                Process.Start("Iexplore.exe", LinkURLVideo.Trim)
            Else
                MessageBox.Show("La Pantalla " + Aplicacion.Trim + " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Any failure shows the same generic message; the exception details are not shown.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
