' Shows accumulated data for one worker of a chosen company, with a grid view chosen by
' RadioGroupType, and exports the grid to Excel. On load the form fills the company list and sets
' the active company key. It then loads that company's workers and years, and fills a hidden month
' list. The worker number is entered directly or picked from a lookup. LoadTrab fills the worker
' fields and the TrabTd table, and LoadAcum then binds one of five grid views. Shared state must
' be set in order: ChangeBusiness sets m_BusinessActive and dtTRABAJADORES before LoadYear or the
' lookup use them, and LoadTrab must fill TrabTd before LoadAcum will bind anything.
#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports InvertNominaCore
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.DataLayer
Imports LORVAVEX.CONSOFT.DataBase
Imports LORVAVEX.CONSOFT.WinForms
Imports LORVAVEX.CONSOFT.WinForms.Common.Classes
Imports InvertNomina
Imports LORVAVEX.PROCNASA
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository

#End Region

Namespace InvertNomina.Forms
Public Class xINC160010

#Region "Atributos"

    ''' <summary>
    ''' Default type code; LoadType only preselects the first type entry when this is "I", and any
    ''' other value leaves the type combo as the designer set it.
    ''' </summary>
    Private m_Type As String = "I"
    ''' <summary>
    ''' Created in the Load handler and used for both the company list and the per-company worker
    ''' table.
    ''' </summary>
    Private ProfileUserBAL As CLS_ProfileUser_BAL

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Read by LoadType during the Load handler, so it has to be set before the form is shown to
    ''' have any effect.
    ''' </summary>
    Public Property Type() As String
        Get
            Return Me.m_Type
        End Get
        Set(ByVal value As String)
            Me.m_Type = value
        End Set
    End Property

#End Region

#Region "Métodos"

#Region "Métodos Privados"

    ''' <summary>
    ''' Serves the year list, the monthly view and the monthly reconciliation view.
    ''' </summary>
    Dim AcumuladosMesBAL As CLS_AcumuladosMensualBAL
    ''' <summary>
    ''' Company key parsed from the company combo text by ChangeBusiness; LoadYear filters years by
    ''' it.
    ''' </summary>
    Dim m_BusinessActive As String = String.Empty

    'Proceso para cargar empresas
    Private Sub LoadBusiness()

        Dim oDataTable As DataTable
        Try
            ' Each row becomes a combo item formatted "cve153 - txt204", a format ChangeBusiness
            ' relies on when it splits the text back apart.
            oDataTable = ProfileUserBAL.GetBusiness(gUsuario.Login)

            If oDataTable.Rows.Count > 0 Then

                For Each row As DataRow In oDataTable.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}",
                                                                             row.Item("cve153"),
                                                                             row.Item("txt204")))
                Next

                ' With no rows nothing is added or selected, so ChangeBusiness later reads empty
                ' text and the active key becomes an empty string.
                ComboBoxEditBusiness.SelectedIndex = 0

            End If
        Catch ex As Exception
            ' The error is shown rather than rethrown, so the Load handler goes on to
            ' ChangeBusiness and LoadYear.
            MessageBox.Show(String.Format("LoadBusiness:{0}", ex.Message),
                                           "Información",
                                           MessageBoxButtons.OK,
                                           MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub LoadType()
        Try
            If Me.m_Type.Equals("I") Then
                ComboBoxEditType.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ChangeBusiness()
        Dim atr As String = String.Empty
        ' Takes the text before the first hyphen, e.g. "012 - Some name" gives "012"; empty combo
        ' text gives a single empty part, so the key becomes "".
        atr = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim

        m_BusinessActive = atr

        ' The worker table is replaced on every company change; WorkersHelp searches this table,
        ' so the lookup only offers workers of the active company for this user.
        dtTRABAJADORES = ProfileUserBAL.GetTrabjadoresByBusinesAndUser(gUsuario.Login,
                                                                       m_BusinessActive)

    End Sub

    Private Sub LoadYear()
        Dim oDataTable As DataTable
        Try
            ' Depends on m_BusinessActive, so ChangeBusiness has to run before this method.
            oDataTable = AcumuladosMesBAL.GetAniosProcesos(m_BusinessActive.Trim)

            ' Cleared on each company change so that years from different companies do not
            ' pile up. With no rows the year list stays empty.
            Me.ComboBoxEditYear.Properties.Items.Clear()
            ' Resetting the edit value as well drops a year that was shown for the previous
            ' company but is no longer in the list.
            Me.ComboBoxEditYear.EditValue = Nothing

            If oDataTable.Rows.Count > 0 Then

                For Each row As DataRow In oDataTable.Rows
                    ComboBoxEditYear.Properties.Items.Add(row("anio"))
                Next

                ' Selecting a year raises no reload here; the grid is refreshed by the type,
                ' month, radio or key handlers.
                ComboBoxEditYear.SelectedIndex = 0

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                           ex.Message),
                                           "Información",
                                           MessageBoxButtons.OK,
                                           MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Filled by ChangeBusiness and read only by the worker lookup.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable = Nothing

    Private Sub WorkersHelp()

        Try

            ' Opens a lookup over the company's workers showing Nombre_C under "Nombre" and cve107
            ' under "Clave"; when no row comes back the employee number text is left unchanged.
            Dim row As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES,
                                                     String.Empty,
                                                     "Catálogo de Trabajadores",
                                                     "Nombre_C",
                                                     "Nombre",
                                                     "cve107",
                                                     "Clave",
                                                     String.Empty,
                                                     String.Empty,
                                                     String.Empty,
                                                     String.Empty)

            If row IsNot Nothing Then
                ' Only the key is copied; the worker details are filled afterwards by the caller
                ' through LoadTrab.
                TextEdit1NumEmpleado.Text = Trim(row("cve107"))
            End If
        Catch ex As Exception
            ' Rethrown as a new exception that carries only the original message.
            Throw New Exception(ex.Message)
        End Try

    End Sub

#End Region

#Region "Métodos Form"

    Private Sub xINC160010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Shows the form's own name in the status bar item.
        FormNameBarStaticItem.Caption = Me.Name

        Try

            ' All business objects are created before LoadBusiness, since selecting the first
            ' company can run the company change handler, which already needs them.
            ProfileUserBAL = New CLS_ProfileUser_BAL
            AcumuladosMesBAL = New CLS_AcumuladosMensualBAL
            AcumAnualBAL = New CLS_AcumuladosAnualBAL
            AcumBimBAL = New CLS_AcomuladosBimestralBAL

            LoadBusiness()
            ' Order matters: the company key must be set before LoadYear queries the years for it.
            ChangeBusiness()
            LoadType()
            LoadYear()

            ' The month list is filled and set to the first month, but stays hidden until the
            ' monthly reconciliation view asks for it.
            LlenarMesesCombo()
            ComboBoxMes.SelectedIndex = 0
            ComboBoxMes.Visible = False

        Catch ex As Exception
            MessageBox.Show(String.Format("Load:{0}",
                                          ex.Message),
                            "Informción",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' After a pick from the lookup, the worker data and then the grid are loaded; LoadAcum still
    ''' does nothing if LoadTrab found no row.
    ''' </summary>
    Private Sub TextEdit1NumEmpleado_DoubleClick(sender As Object, e As EventArgs) Handles TextEdit1NumEmpleado.DoubleClick

        WorkersHelp()

        If Not String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) Then
            LoadTrab()
            LoadAcum()
        End If


    End Sub

    ''' <summary>
    ''' Also drops TrabTd, so LoadAcum exits early until a worker is loaded again.
    ''' </summary>
    Public Sub ClearInput()
        TextEdit1NumEmpleado.Text = String.Empty
        TextEditCompani.Text = String.Empty
        TextEditDateInit.Text = String.Empty
        TextEditDateReset.Text = String.Empty
        TextEditSucursal.Text = String.Empty
        TextEditJob.Text = String.Empty
        TextEditName.Text = String.Empty
        TextEditDepartament.Text = String.Empty
        TrabTd = Nothing

        ' Unbinding the grid keeps the previous worker's data from staying visible after a clear.
        GridControlAcumData.DataSource = Nothing

    End Sub

    ''' <summary>
    ''' Single-row basic worker data; its cve340 value is the company key that LoadAcum passes to
    ''' every query, rather than the company combo value.
    ''' </summary>
    Dim TrabTd As DataTable = Nothing

    Private Sub LoadTrab()

        Try

            Dim MyTrab As New CLS_ABCTrabajadoresBAL
            ' Looked up by the trimmed employee number.
            TrabTd = MyTrab.GetTrabDataBasic(TextEdit1NumEmpleado.Text.ToString.Trim)

            If TrabTd.Rows.Count > 0 Then
                ' Full name built from the three text columns, separated by single spaces.
                TextEditName.Text = String.Format("{0} {1} {2}",
                                                  TrabTd.Rows(0).Item("txt93"),
                                                  TrabTd.Rows(0).Item("txt91"),
                                                  TrabTd.Rows(0).Item("txt92"))

                ' A null or blank date shows as empty text; otherwise the date is written as
                ' yyyy-MM-dd, e.g. "2021-03-05".
                TextEditDateInit.Text = If(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("fha569").ToString),
                                            String.Empty,
                                            Convert.ToDateTime(TrabTd.Rows(0).Item("fha569")).ToString("yyyy-MM-dd"))
                TextEditDateReset.Text = If(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("fha90").ToString),
                                             String.Empty,
                                             Convert.ToDateTime(TrabTd.Rows(0).Item("fha90")).ToString("yyyy-MM-dd"))

                ' Each of these four fields shows "key - description"; a blank part leaves only
                ' its side empty, e.g. " - Name" when the key is blank.
                TextEditCompani.Text = String.Format("{0} - {1}",
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve340")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("cve340").ToString),
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt204")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("txt204").ToString))
                TextEditSucursal.Text = String.Format("{0} - {1}",
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve111")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("cve111").ToString),
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt576")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("txt576").ToString))

                TextEditDepartament.Text = String.Format("{0} - {1}",
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve109")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("cve109").ToString),
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt2")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("txt2").ToString))
                TextEditJob.Text = String.Format("{0} - {1}",
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("cve110")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("cve110").ToString),
                                                     IIf(String.IsNullOrWhiteSpace(TrabTd.Rows(0).Item("txt6")),
                                                         String.Empty,
                                                         TrabTd.Rows(0).Item("txt6").ToString))

            Else
                ' An unknown number clears every field, including the typed number itself, and
                ' also unbinds the grid.
                ClearInput()
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub TextEdit1NumEmpleado_TabIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Leaving the box refreshes the worker fields only; the grid is not reloaded here.
    ''' </summary>
    Private Sub TextEdit1NumEmpleado_Leave(sender As Object, e As EventArgs) Handles TextEdit1NumEmpleado.Leave
        LoadTrab()

    End Sub

    Private Sub TextEdit1NumEmpleado_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        LoadTrab()
    End Sub

    Dim AcumAnualBAL As CLS_AcumuladosAnualBAL
    Dim AcumBimBAL As CLS_AcomuladosBimestralBAL

    ''' <summary>
    ''' RadioGroupType picks the view: 0 annual, 1 bimonthly, 2 monthly, 3 monthly reconciliation, 4
    ''' annual reconciliation; any other index changes nothing and leaves the grid as it was.
    ''' </summary>
    Private Sub LoadAcum()
        Try

            ' Without a loaded worker there is no company key to query with.
            If TrabTd Is Nothing OrElse TrabTd.Rows.Count = 0 Then Exit Sub

            ' Hidden on every reload, so the month list is only visible while case 3 is active.
            ComboBoxMes.Visible = False

            Select Case RadioGroupType.SelectedIndex

                Case 0
                    ComboBoxMes.Enabled = False
                    ' MainView is switched before the new DataSource is assigned, so the data is
                    ' bound through the view that matches its columns.
                    GridControlAcumData.MainView = GridViewAnual
                    ' Arguments are the untrimmed employee number, the worker's company key, and
                    ' the year and type as the combo texts show them.
                    GridControlAcumData.DataSource = AcumAnualBAL.GetAcum(TextEdit1NumEmpleado.Text,
                                                                          TrabTd.Rows(0).Item("cve340"),
                                                                          ComboBoxEditYear.Text,
                                                                          ComboBoxEditType.Text)
                Case 1
                    ComboBoxMes.Enabled = False
                    GridControlAcumData.MainView = GridViewBimestral
                    GridControlAcumData.DataSource = AcumBimBAL.GetAcum(TextEdit1NumEmpleado.Text,
                                                                        TrabTd.Rows(0).Item("cve340"),
                                                                        ComboBoxEditYear.Text,
                                                                        ComboBoxEditType.Text)
                Case 2
                    ComboBoxMes.Enabled = False
                    GridControlAcumData.MainView = GridViewMesual
                    GridControlAcumData.DataSource = AcumuladosMesBAL.GetAcum(TextEdit1NumEmpleado.Text,
                                                                                TrabTd.Rows(0).Item("cve340"),
                                                                                ComboBoxEditYear.Text,
                                                                                ComboBoxEditType.Text)
                Case 3
                    ComboBoxMes.Enabled = True
                    ComboBoxMes.Visible = True
                    GridControlAcumData.MainView = GridViewConciliacionM
                    ' The argument order differs from the other queries: the month is passed as
                    ' the selected month name, e.g. "Marzo", and the company key comes last.
                    GridControlAcumData.DataSource = AcumuladosMesBAL.GetAcumConciliacion(
                        TextEdit1NumEmpleado.Text,
                        ComboBoxEditYear.Text,
                        ComboBoxMes.SelectedItem,
                        ComboBoxEditType.Text,
                        TrabTd.Rows(0).Item("cve340"))
                    ' Adds the icon column once; later calls find it by field name and skip it.
                    Call columnaCustonMensual()
                Case 4
                    ComboBoxMes.Enabled = False
                    GridControlAcumData.MainView = GridViewConciliacionA
                    GridControlAcumData.DataSource = AcumAnualBAL.GetAcumConciliacionAnual(
                        TextEdit1NumEmpleado.Text,
                        ComboBoxEditYear.Text,
                        ComboBoxEditType.Text,
                        TrabTd.Rows(0).Item("cve340"))
                    Call columnaCustonAnual()

            End Select

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Reloads only when an employee number is present; LoadAcum itself checks that a worker row
    ''' exists.
    ''' </summary>
    Private Sub RadioGroupType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroupType.SelectedIndexChanged
        If Not String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) Then
            LoadAcum()
        End If

    End Sub

    ''' <summary>
    ''' Requires year and company text; the worker check is left to the guard in LoadAcum.
    ''' </summary>
    Private Sub ComboBoxEditType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditType.SelectedIndexChanged
        If Not String.IsNullOrWhiteSpace(ComboBoxEditYear.Text) AndAlso
           Not String.IsNullOrWhiteSpace(ComboBoxEditBusiness.Text) Then
            LoadAcum()
        End If


    End Sub

    Private Sub BarButtonItemExcel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExcel.ItemClick

        ' Exports whichever view is currently the grid's main view.
        CLS_Excel.ExportAndOpenExcelFile(GridControlAcumData)

    End Sub

    Private Sub BarButtonItemLimpiar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemLimpiar.ItemClick
        ClearInput()
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged

        ' Clearing first drops the old worker and grid; the new company key is then set before the
        ' years are queried with it.
        ClearInput()
        ChangeBusiness()
        LoadYear()

    End Sub

    Private Sub TextEdit1NumEmpleado_Enter(sender As Object, e As EventArgs) Handles TextEdit1NumEmpleado.Enter
    End Sub

    Private Sub TextEdit1NumEmpleado_KeyDown_1(sender As Object, e As KeyEventArgs) Handles TextEdit1NumEmpleado.KeyDown
        ' KeyData must match exactly, so a modified key such as Shift+Tab does not trigger the
        ' load.
        If e.KeyData = Keys.Enter OrElse e.KeyData = Keys.Tab Then
            LoadTrab()

            If Not String.IsNullOrWhiteSpace(ComboBoxEditYear.Text) AndAlso
               Not String.IsNullOrWhiteSpace(ComboBoxEditBusiness.Text) AndAlso
               Not String.IsNullOrWhiteSpace(TextEdit1NumEmpleado.Text) Then
                ' The grid is only reloaded when a year, a company and an employee number are all
                ' present.
                LoadAcum()
            End If
        End If

    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick

        ' Refreshes the worker fields only, without reloading the grid.
        LoadTrab()

    End Sub

    ''' <summary>
    ''' Items are appended without clearing, so only the month names reach the combo and the Clave
    ''' column goes unused; item index 0 is Enero, so index + 1 gives the month number.
    ''' </summary>
    Public Sub LlenarMesesCombo()
        Try
            ' Crear un DataTable en memoria
            Dim dtMeses As DataTable = New DataTable("Meses")
            dtMeses.Columns.Add("Clave", GetType(Integer))
            dtMeses.Columns.Add("NombreMes", GetType(String))

            ' Nombres de los meses
            Dim meses As String() = {
            "Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio",
            "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"
        }

            ' Agregar filas a la tabla
            For i As Integer = 0 To 11
                Dim row As DataRow = dtMeses.NewRow()
                row("Clave") = i + 1 ' La clave es el número del mes (1 - 12)
                row("NombreMes") = meses(i) ' El nombre del mes
                dtMeses.Rows.Add(row)
            Next

            ' Llenar el ComboBoxEdit
            For Each row As DataRow In dtMeses.Rows
                ComboBoxMes.Properties.Items.Add(row("NombreMes"))
            Next

        Catch ex As Exception
            MessageBox.Show(String.Format("LlenarMesesCombo:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The Load handler selects index 0 before any worker exists, and TrabTd is still Nothing then,
    ''' so LoadAcum exits.
    ''' </summary>
    Private Sub ComboBoxMes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxMes.SelectedIndexChanged
        If Not String.IsNullOrWhiteSpace(ComboBoxEditYear.Text) AndAlso
              Not String.IsNullOrWhiteSpace(ComboBoxEditBusiness.Text) Then
            LoadAcum()
        End If
    End Sub

    ''' <summary>
    ''' Adds an unbound object column with a zoomed picture editor, registered in the grid's
    ''' repository; its images come from the CustomUnboundColumnData handler.
    ''' </summary>
    Public Sub columnaCustonAnual()
        If GridViewConciliacionA.Columns.ColumnByFieldName("verificacion_icono") Is Nothing Then
            Dim aGridColumn As DevExpress.XtraGrid.Columns.GridColumn
            aGridColumn = GridViewConciliacionA.Columns.AddVisible("verificacion_icono", "Verificación")
            aGridColumn.UnboundType = DevExpress.Data.UnboundColumnType.Object
            Dim riPictureEdit As New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
            riPictureEdit.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
            GridViewConciliacionA.GridControl.RepositoryItems.Add(riPictureEdit)
            aGridColumn.ColumnEdit = riPictureEdit
        End If

    End Sub

    Private Sub GridViewConciliacionA_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridViewConciliacionA.CustomUnboundColumnData
        If e.Column.FieldName = "verificacion_icono" Then
            If e.IsGetData Then
                ' A verificacion value of 1 shows the check image; any other value, e.g. 0 or 2,
                ' shows the delete image.
                If Convert.ToInt32(GridViewConciliacionA.GetListSourceRowCellValue(e.ListSourceRowIndex, "verificacion")) = 1 Then

                    e.Value = My.Resources.Symbol_Check

                Else

                    e.Value = My.Resources.Symbol_Delete_12x12

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same icon column as columnaCustonAnual, but for the monthly reconciliation view.
    ''' </summary>
    Public Sub columnaCustonMensual()
        If GridViewConciliacionM.Columns.ColumnByFieldName("verificacion_icono") Is Nothing Then
            Dim aGridColumn As DevExpress.XtraGrid.Columns.GridColumn
            aGridColumn = GridViewConciliacionM.Columns.AddVisible("verificacion_icono", "Verificación")
            aGridColumn.UnboundType = DevExpress.Data.UnboundColumnType.Object
            Dim riPictureEdit As New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
            riPictureEdit.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
            GridViewConciliacionM.GridControl.RepositoryItems.Add(riPictureEdit)
            aGridColumn.ColumnEdit = riPictureEdit
        End If
    End Sub

    Private Sub GridViewConciliacionM_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridViewConciliacionM.CustomUnboundColumnData
        If e.Column.FieldName = "verificacion_icono" Then
            If e.IsGetData Then
                ' Same rule as the annual handler: 1 gives the check image and anything else gives
                ' the delete image.
                If Convert.ToInt32(GridViewConciliacionM.GetListSourceRowCellValue(e.ListSourceRowIndex, "verificacion")) = 1 Then

                    e.Value = My.Resources.Symbol_Check

                Else

                    e.Value = My.Resources.Symbol_Delete_12x12

                End If
            End If

        End If
    End Sub

#End Region

#End Region

End Class
End Namespace
