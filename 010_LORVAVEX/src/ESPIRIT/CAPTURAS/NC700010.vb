' Shows the bank catalog in a read-only grid and lets the user add, edit, delete or export
' entries, or open a help video. On load, fixed columns are added to the grid's first table style.
' The catalog from GetCatBancos is then bound to the grid, and whether it has rows decides which
' buttons are enabled. Add and edit open NC700011 modally with an operation code, the selected key
' and the login, then reload the catalog. The selected key travels through CveBancos, which
' TomaValor fills before edit and delete.
Imports System.Windows.Forms
Imports CLS_CONFIGURACION
Imports CAPTURAS_INVERT.COMUN
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports CAPTURAS_INVERT
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_GENERAL

Namespace ESPIRIT.CAPTURAS
Public Class NC700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the last catalog returned by GetCatBancos; it is replaced on every TomaCatalogo call
    ''' and is the grid's data source whenever it has rows.
    ''' </summary>
    Private dtBANCOS As New DataTable

    Private bContinua As Boolean = True
    Private txtCurrent As System.Windows.Forms.TextBox
    Private bCambio As Boolean = False
    ''' <summary>
    ''' Key ("clave") of the current grid row as read by TomaValor; it stays Nothing until a row has
    ''' been read and is not cleared when the grid empties.
    ''' </summary>
    Private CveBancos As String
    ''' <summary>
    ''' Operation letter set by the button handlers: "A" for add, "E" for edit and "B" for delete;
    ''' only "A" and "E" are passed on to NC700011.
    ''' </summary>
    Private Operacion As String
    Private Clave_Concepto As String

    Private _usuario As String
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The form is shown before styling and loading so it is visible while the catalog query runs;
    ''' the columns are styled before data is bound so they apply on first display.
    ''' </summary>
    Private Sub NC700010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyle_()
            SetCatalogosGenerales()

        Catch ex As Exception
            MessageBox.Show("NC700010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes and frees it in one step.
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Reloads and rebinds the catalog; it runs at load and after every add, edit and delete so the
    ''' grid matches the database.
    ''' </summary>
    Private Sub TomaCatalogo()
        Try
            dtBANCOS = GetCatBancos("")

            ' With no table or no rows, the grid is unbound and disabled along with edit, delete
            ' and export, which all need a current row; add stays enabled.
            If Not dtBANCOS Is Nothing AndAlso dtBANCOS.Rows.Count > 0 Then
                Me.dgDatos.Enabled = True
                Me.dgDatos.DataSource = dtBANCOS
                ' Selecting row 0 gives the user a highlighted row right after each reload.
                Me.dgDatos.Select(0)
                Me.btnEditar.Enabled = True
                Me.btnBorrar.Enabled = True
                Me.btnExcel.Enabled = True
            Else
                Me.dgDatos.Enabled = False
                Me.dgDatos.DataSource = Nothing
                Me.btnEditar.Enabled = False
                Me.btnBorrar.Enabled = False
                Me.btnExcel.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one text column per catalog field to the first table style; each MappingName must
    ''' match a column name in the table GetCatBancos returns.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim aGridTableStyle As DataGridTableStyle
            Dim aGTBC As DataGridTextBoxColumn

            Me.dgDatos.AllowNavigation = True
            ' Relies on a table style already existing in the collection; if there is none, the
            ' exception is caught below and shown.
            aGridTableStyle = Me.dgDatos.TableStyles(0)

            'Campo id
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "id"
            aGTBC.HeaderText = "id"
            aGTBC.Alignment = HorizontalAlignment.Left
            ' Width 0 hides the id column in the grid, but it is still a column style, so the
            ' Excel export includes it as its first column.
            aGTBC.Width = 0
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            '****************************** INICIO - DATOS GENERALES **************************************
            'Campo clave
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "clave"
            aGTBC.HeaderText = "Clave"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 40
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo nombre
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "nombre"
            aGTBC.HeaderText = "Nombre"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 160
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo Referencia SAT
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "DESCRIPCION_SAT"
            aGTBC.HeaderText = "Referencia SAT"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 160
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo clave de banco
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "clave_banco"
            aGTBC.HeaderText = "Clave Banco"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 80
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo clave de sucursal
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "clave_sucursal"
            aGTBC.HeaderText = "Clave Sucursal"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo numero_contrato 
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "numero_contrato"
            aGTBC.HeaderText = "Numero Contrato"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo numero_cliente 
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "numero_cliente"
            aGTBC.HeaderText = "Numero Cliente"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo cuenta_cargo
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "cuenta_cargo"
            aGTBC.HeaderText = "Cuenta Cargo"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo Oficina Gestora
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "clave_gestora"
            aGTBC.HeaderText = "Oficina Gestora"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo Producto vales
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "clave_prod_vales"
            aGTBC.HeaderText = "Producto Vales"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo Producto nomina
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "clave_prod_nomina"
            aGTBC.HeaderText = "Producto Nomina"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            'Campo Sucursal_kit
            aGTBC = New DataGridTextBoxColumn
            aGTBC.MappingName = "sucursal_kit"
            aGTBC.HeaderText = "Sucursal Kit"
            aGTBC.Alignment = HorizontalAlignment.Left
            aGTBC.Width = 110
            aGTBC.NullText = ""
            aGridTableStyle.GridColumnStyles.Add(aGTBC)

            '****************************** FIN - DATOS GENERALES **************************************

            aGridTableStyle.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the key of the grid's current row into CveBancos; it does nothing when the grid has
    ''' no data.
    ''' </summary>
    Private Sub TomaValor()
        Try
            Dim DT As DataTable
            DT = dgDatos.DataSource

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                ' Asking the BindingContext with the grid's own DataSource and DataMember yields
                ' the same CurrencyManager the grid uses, so Current is the row the user is
                ' positioned on.
                Dim aRowCurr As DataRow = CType((CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember), CurrencyManager).Current), _
                DataRowView).Row
                ' A DBNull clave cannot convert to String; the cast fails and the error is shown
                ' instead of changing CveBancos.
                CveBancos = aRowCurr("clave")

            End If
        Catch ex As Exception
            MessageBox.Show("TomaValor : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' New entries start with an empty key; after the modal dialog closes, the catalog is reloaded
    ''' whatever the user did in it.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Operacion = "A"
        Dim onewBCO As New NC700011
        onewBCO.Operacion = Operacion.Trim
        onewBCO.CveBancos = ""
        onewBCO.usuario = gUSUARIO.Login
        onewBCO.ShowDialog()
        onewBCO.Dispose()
        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Double-clicking the grid behaves like the Edit button.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        TomaValor()
        ' Nothing here means no row has ever been read, so there is no key to edit.
        If CveBancos Is Nothing Then Exit Sub
        Operacion = "E"
        Dim oeditBCO As New NC700011
        oeditBCO.Operacion = Operacion.Trim
        oeditBCO.CveBancos = CveBancos.Trim
        oeditBCO.usuario = gUSUARIO.Login
        oeditBCO.ShowDialog()
        oeditBCO.Dispose()

        TomaCatalogo()
    End Sub

    ''' <summary>
    ''' Deletion first looks for the bank in dbENC73; only when no row references it is the catalog
    ''' row deleted from dbCAT_BANCOS.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim sSentencia As String
        TomaValor()
        Operacion = "B"

        Dim conn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            ' Grouping by banco returns at most one row, so the query serves only as an existence
            ' check.
            sSentencia = "select banco from dbENC73 where (banco = @banco) group by banco"
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            With cmd
                .Connection = conn
                ' CommandTimeout is in seconds, so this allows 30000 seconds.
                .CommandTimeout = 30000
                .CommandType = CommandType.Text
                .CommandText = sSentencia
                .Parameters.AddWithValue("@banco", CveBancos.Trim)
            End With
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            ' The server already filtered on the key, so any row here means the bank is in use;
            ' quotes are doubled for the DataTable filter syntax.
            Dim _rw As DataRow() = dt.Select("banco = '" & CveBancos.Trim.Replace("'", "''") & "'")
            If _rw.Length > 0 Then
                MessageBox.Show("El banco ya esta asignado a trabajadores, no se puede borrar.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The lookup objects are released before a new connection is opened for the
                ' delete.
                conn.Close()
                cmd.Dispose()
                dt.Dispose()
                da.Dispose()
                conn.Dispose()

                sSentencia = "delete from dbCAT_BANCOS where (clave = @clave)"
                conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                conn.Open()
                cmd = New SqlCommand
                With cmd
                    .Connection = conn
                    .CommandTimeout = 180
                    .CommandType = CommandType.Text
                    .CommandText = sSentencia
                    .Parameters.AddWithValue("@clave", CveBancos.Trim)
                End With
                da = New SqlDataAdapter(cmd)
                ' Fill is used only to run the DELETE; the statement returns no result set, so dt
                ' stays empty.
                da.Fill(dt)

                conn.Close()
                cmd.Dispose()
                dt.Dispose()
                da.Dispose()
                conn.Dispose()

                MessageBox.Show("Banco Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The current row is unselected before the reload, because that row is now gone.
                dgDatos.UnSelect(dgDatos.CurrentRowIndex)
                TomaCatalogo()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click  : " & ex.Message)
        Finally
            ' This block runs on every path, including the in-use branch where the first
            ' connection is still open; closing or disposing ADO.NET objects a second time has no
            ' further effect.
            If conn IsNot Nothing Then conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Other commands are disabled while Excel is filled so no catalog change runs mid-export; the
    ''' export catches its own errors, so the buttons are always re-enabled.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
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

    ''' <summary>
    ''' Writes the grid's columns and rows into a new Excel workbook through late-bound COM
    ''' automation.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim indice As Integer
        Dim oRow As DataRow
        Dim objApp As Object
        Dim j, Ind As Integer
        Dim DataStyle As DataGridTableStyle
        Dim DataColumn As DataGridColumnStyle

        ' The header and field arrays hold indexes 0 to 200, so at most 201 column styles fit.
        Dim titulo(200) As String
        Dim campo(200) As String
        Dim valor As String
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            indice = 1
            Ind = 0
            j = 0
            ' Headers and field order come from the table style, not the DataTable; with the 13
            ' styles above, j ends at 13 and columns 1 to 13 are filled, starting with the hidden
            ' id.
            If Not (Datos.TableStyles(0) Is Nothing) Then
                DataStyle = Datos.TableStyles(0)
                For Each DataColumn In DataStyle.GridColumnStyles
                    titulo(j) = DataColumn.HeaderText
                    campo(j) = DataColumn.MappingName
                    j = j + 1
                Next
            End If

            ' CreateObject needs Excel installed and registered for COM; otherwise it throws and
            ' the error is shown.
            objApp = CreateObject("Excel.Application")

            With objApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Row 1 of the sheet holds the header texts.
                For Ind = 0 To j - 1
                    valor = titulo(Ind)
                    .Cells(indice, Ind + 1).Value = valor
                Next
                indice += 1

                ' Data starts at sheet row 2 and walks the DataTable's rows, so n rows end at row
                ' n+1 in table order.
                For Each oRow In CType(Datos.DataSource, DataTable).Rows
                    Ind = 1
                    For Ind = 0 To j - 1
                        .Cells(indice, Ind + 1).Value = oRow(campo(Ind).Trim)
                    Next
                    indice += 1
                Next

                ' Excel is shown only after every cell is written and stays open for the user.
                objApp.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Only this process's COM reference is released; the Excel instance and workbook stay
            ' open.
            If objApp IsNot Nothing Then
                If Marshal.IsComObject(objApp) Then Marshal.ReleaseComObject(objApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 and selects the whole row, so clicks anywhere in
    ''' the grid act as row selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myCell As DataGridCell
        ' DataGridCell is a structure, so it can be filled without New.
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub

    ''' <summary>
    ''' Sequence 0 asks for this screen's first help video.
    ''' </summary>
    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Ejecuta_Link_Video(0)
    End Sub

    ''' <summary>
    ''' Looks up a help-video link by executable name, form name and sequence, then opens it in
    ''' Internet Explorer or warns that there is none.
    ''' </summary>
    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim Txt_Link As String
            Dim Nombre_Modulo As String = Me.Name.Trim
            Dim Nombre_Ejecutable As String = Path.GetFileName(Application.ExecutablePath)

            ' Removes the last four characters, the ".exe" extension, so "APP.exe" becomes "APP".
            Nombre_Ejecutable = Mid(Nombre_Ejecutable.Trim, 1, Len(Nombre_Ejecutable.Trim) - 4)
            Txt_Link = CLS_CATALOGOS.GetLinkURLVideo(Nombre_Ejecutable.Trim, Nombre_Modulo.Trim, Secuencia)

            ' An empty link means no video is registered, and the user sees a warning instead.
            If Txt_Link.Trim <> String.Empty Then
                System.Diagnostics.Process.Start("Iexplore.exe", Txt_Link.Trim)
            Else
                MessageBox.Show("La Pantalla " & Nombre_Modulo.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Any failure, including the lookup or a failed browser launch, ends in this single
            ' generic error message.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class

End Namespace
