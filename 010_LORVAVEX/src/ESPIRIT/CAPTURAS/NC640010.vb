' A Windows form that lists login-to-profile assignments in a read-only DataGrid. It opens
' NC640011 to add or edit an assignment, deletes an assignment directly in SQL, and exports the
' grid to Excel through COM. Load builds the column styles and then fills the grid through
' TomaCatalogo, and every add, edit or delete calls TomaCatalogo again. TomaValor copies the
' current row into _cveLogin and _desLogin, which edit and delete read. A delete writes an audit
' record through CreaBitacora using _descripcionBITA. The export reads headers and field names
' from the same column styles, so those mapping names must match the data's columns.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC640010
    ''' <summary>
    ''' dtPERFILES is the full catalog bound to the grid. dtPERFILES2 is queried with "A" and only
    ''' decides whether the new button is enabled.
    ''' </summary>
    Dim dtPERFILES As New DataTable
    Dim dtPERFILES2 As New DataTable
    Dim bContinua As Boolean = True
    Dim txtCurrent As TextBox
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' Filled by TomaValor from the current grid row and read by edit and delete. When the grid is
    ''' empty or the read fails, they keep their earlier values.
    ''' </summary>
    Dim _cveLogin, _desLogin As String
    ''' <summary>
    ''' "A" is new, "E" is edit, "B" is delete. The new and edit values are passed on to NC640011.
    ''' </summary>
    Private Operacion As String
    Dim _usuario, _descripcionBITA As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Column styles are added before the data is bound. Both helpers catch their own exceptions,
    ''' so lcontinua becomes True even when they report an error.
    ''' </summary>
    Private Sub NC640010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC640010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub
    ''' <summary>
    ''' Reloads both catalogs. When the first one is empty, the grid is unbound and disabled, and
    ''' edit, delete and export are turned off. This keeps the row-based handlers from being reached
    ''' through those controls.
    ''' </summary>
    Private Sub TomaCatalogo()

        Try

            dtPERFILES = CLS_GENERAL.GetCatPerfilesUsuario("", "", gCONFIG.DbPass)

            If Not dtPERFILES Is Nothing AndAlso dtPERFILES.Rows.Count > 0 Then

                dgDatos.Enabled = True
                dgDatos.DataSource = dtPERFILES

                ' Highlights the first row after each reload.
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

            ' The new button depends only on this second query returning at least one row, not on
            ' the grid having data.
            dtPERFILES2 = CLS_GENERAL.GetCatPerfilesUsuario("", "A", gCONFIG.DbPass)

            If Not dtPERFILES2 Is Nothing AndAlso dtPERFILES2.Rows.Count > 0 Then

                btnNuevo.Enabled = True

            Else
                btnNuevo.Enabled = False

            End If

        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Appends three columns to the existing first table style. Each call adds them again, so this
    ''' is only called once, from Load. Each MappingName must equal a column name in the returned
    ''' table, and the export uses these same names.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With dgDatos
                .AllowNavigation = True
                Dim myGridTable As DataGridTableStyle = .TableStyles(0)
                Dim myDataColumn As DataGridTextBoxColumn

                myDataColumn = New DataGridTextBoxColumn
                With myDataColumn
                    .MappingName = "clave_usuario"
                    .HeaderText = "Login"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 110
                End With
                myGridTable.GridColumnStyles.Add(myDataColumn)

                myDataColumn = New DataGridTextBoxColumn
                With myDataColumn
                    .MappingName = "nombre"
                    .HeaderText = "Descripcion"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 225
                    .NullText = ""
                End With
                myGridTable.GridColumnStyles.Add(myDataColumn)

                myDataColumn = New DataGridTextBoxColumn
                With myDataColumn
                    .MappingName = "perfil"
                    .HeaderText = "Perfil"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 225
                    .NullText = ""
                End With
                myGridTable.GridColumnStyles.Add(myDataColumn)

                myGridTable.ReadOnly = True

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the row at the BindingContext position, which follows the grid's current row. A DBNull
    ''' login makes the String cast throw, so a message is shown and the old values stay. The name
    ''' goes through ToString, so DBNull becomes an empty string.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim _dt As DataTable
            _dt = CType(dgDatos.DataSource, DataTable)
            If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                Dim _drow As DataRow
                _drow = CType(Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row

                _cveLogin = CType(_drow("clave_usuario"), String)
                _desLogin = _drow("nombre").ToString()

            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' A new assignment starts with an empty login key. The dialog is modal, and the grid is
    ''' reloaded once it closes.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Operacion = "A"
        Dim frm As New NC640011
        frm.Operacion = Operacion.Trim
        frm.usuario = gUSUARIO.Login
        frm.cveLogin = ""
        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()

    End Sub

    ''' <summary>
    ''' Double-clicking the grid also runs this handler. The login key comes from the current row.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick

        If dgDatos.DataSource Is Nothing Then Exit Sub

        TomaValor()

        Operacion = "E"
        Dim frm As New NC640011
        frm.Operacion = Operacion.Trim
        frm.usuario = gUSUARIO.Login
        frm.cveLogin = _cveLogin.Trim
        frm.ShowDialog()
        frm.Dispose()
        TomaCatalogo()

    End Sub
    ''' <summary>
    ''' Removes every dbPERFILES_USUARIO row whose CLAVE_USUARIO equals the current login. The key
    ''' is sent as a parameter rather than joined into the SQL.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click


        TomaValor()
        Operacion = "B"

        Dim _sql As String
        Dim cnEdit As SqlConnection = Nothing
        Dim cmEdit As SqlCommand = Nothing
        Dim daEdit As SqlDataAdapter = Nothing
        Dim drEdit As DataTable

        drEdit = New DataTable

        Try

            _sql = "DELETE FROM " & _
                   "dbPERFILES_USUARIO " & _
                   "WHERE (CLAVE_USUARIO = @CLAVE_USUARIO)"

            cnEdit = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnEdit.Open()

            cmEdit = New SqlCommand
            cmEdit.Connection = cnEdit
            ' CommandTimeout is in seconds, so this allows 30000 seconds.
            cmEdit.CommandTimeout = 30000
            cmEdit.CommandType = CommandType.Text
            cmEdit.CommandText = _sql
            cmEdit.Parameters.AddWithValue("@CLAVE_USUARIO", _cveLogin.Trim)

            daEdit = New SqlDataAdapter(cmEdit)
            ' Fill runs the DELETE. The statement returns no result set, so drEdit stays empty.
            daEdit.Fill(drEdit)

            ' The same cleanup runs again in Finally. The disposed objects accept repeated Close
            ' and Dispose calls.
            cnEdit.Close()

            cmEdit.Dispose()
            drEdit.Dispose()
            daEdit.Dispose()
            cnEdit.Dispose()

            ' For example, login "U01" with name "ADMIN" gives "ASIGNAR PERFIL, Operacion: BORRAR,
            ' Usuario: U01-ADMIN".
            _descripcionBITA = "ASIGNAR PERFIL, Operacion: BORRAR"
            _descripcionBITA += ", Usuario: " & _cveLogin.Trim & "-" & _desLogin.Trim

            Call CreaBitacora()

            MessageBox.Show("Registro borrado")
            ' Clears the highlight on the deleted row's index. TomaCatalogo then selects row 0 of
            ' the fresh data.
            dgDatos.UnSelect(dgDatos.CurrentRowIndex)
            TomaCatalogo()
            Exit Sub

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
            Exit Sub
        Finally
            If Not cnEdit Is Nothing Then cnEdit.Close()
            If Not cmEdit Is Nothing Then cmEdit.Dispose()
            drEdit.Dispose()
            If Not daEdit Is Nothing Then daEdit.Dispose()
            If Not cnEdit Is Nothing Then cnEdit.Dispose()
        End Try

    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        ' Buttons are locked while Excel is filled. Afterwards they are all set back to enabled,
        ' whatever their state was before.
        btnNuevo.Enabled = False
        btnEditar.Enabled = False
        btnBorrar.Enabled = False
        btnCerrar.Enabled = False
        Call ExportaDataGridToExcel(dgDatos)

        btnNuevo.Enabled = True
        btnEditar.Enabled = True
        btnBorrar.Enabled = True
        btnCerrar.Enabled = True

    End Sub
    ''' <summary>
    ''' Headers and field names come from the first table style, and the arrays hold at most 201
    ''' columns. x is an Object, so Excel members are resolved at run time. Excel cells are 1-based,
    ''' so index Con goes to column Con+1. With three styles, Col is 3, headers fill A1 to C1, and
    ''' the first data row fills A2 to C2.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim fila As Integer
        Dim Row As DataRow
        Dim x As Object = Nothing
        Dim Con As Integer
        Dim GridTableStylee As DataGridTableStyle
        Dim myGridColumn As DataGridColumnStyle
        Dim Caption(200), Campo(200), cad As String
        Dim Col As Integer

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            fila = 1
            Con = 0
            Col = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                GridTableStylee = Datos.TableStyles(0)

                For Each myGridColumn In GridTableStylee.GridColumnStyles
                    Caption(Col) = myGridColumn.HeaderText
                    Campo(Col) = myGridColumn.MappingName
                    Col = Col + 1
                Next
            End If

            x = CreateObject("Excel.Application")
            With x
                .SheetsInNewWorkbook = 1 'Permite solo una hoja en el libro de excel
                .Workbooks.Add() 'Agrega un libro
                .Worksheets(1).Select() 'Selecciona la hoja 1 del libro

                ' The message box blocks until OK is pressed, and only then are the cells written.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                'Agrega encabezados de columnas
                For Con = 0 To Col - 1
                    cad = Caption(Con)
                    .Cells(fila, Con + 1).Value = cad
                Next
                fila = fila + 1 'Pasa al siguiente renglón
                ' Walks the DataTable's own Rows collection in order and looks each value up by
                ' its trimmed mapping name.
                For Each Row In CType(Datos.DataSource, DataTable).Rows
                    Con = 1 'se  inicializa la variable
                    For Con = 0 To Col - 1
                        .Cells(fila, Con + 1).Value = Row(Campo(Con).Trim)
                    Next Con
                    fila = fila + 1
                Next Row
                ' Excel is shown only after every cell has been written.
                x.Visible = True

            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            Exit Sub

        Finally
            ' Releases the .NET reference to the Excel object. The visible Excel window is left
            ' open for the user.
            If Not x Is Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(x) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(x)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell to column 0 and selects the whole row, so clicking any cell
    ''' highlights the full row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim mine As DataGridCell
        mine.RowNumber = dgDatos.CurrentRowIndex
        mine.ColumnNumber = 0
        dgDatos.CurrentCell = mine
        dgDatos.Select(mine.RowNumber)

    End Sub
    ''' <summary>
    ''' Each record stores the date, the time as 24-hour "HH:mm:ss", the login, the executable path
    ''' with the form name, and the COMPUTERNAME variable. A failure is reported and swallowed, so a
    ''' delete that already ran is not undone.
    ''' </summary>
    Private Sub CreaBitacora()
        Try

            Dim objBitacora As New CLS_PARAMETROS

            ' Mid keeps at most the first 2000 characters, and shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            objBitacora.Bita_Fecha = Now.Date
            objBitacora.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            objBitacora.Bita_Usuario = gUSUARIO.Login.Trim
            objBitacora.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            objBitacora.Bita_Descripcion = _descripcionBITA
            objBitacora.Bita_NombrePc = Environ("COMPUTERNAME")
            objBitacora.InsertBitacoraUsuarios()

            Exit Sub
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
            Exit Sub
        End Try
    End Sub
End Class
End Namespace
