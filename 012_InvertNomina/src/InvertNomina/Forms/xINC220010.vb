' Shows a company's monthly payroll totals for a chosen year in a grid, and lets the user export
' them or open one month's detail. On load the form builds its business-layer objects, hooks the
' background callback and fills the company list, whose first selection fills the year list.
' Verifying starts a query on its own thread. That thread reports through CallBack_GralCallBack,
' which moves to the form's thread and binds the grid. The RFC and year used for the query are
' kept in fields, so the month detail dialog opens with the values the grid was loaded from.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.MinetraEntities
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports InvertNominaCore.EntityObjects
Imports InvertNominaCore.DataLayer
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.Controls
Imports DevExpress.XtraPrinting
Imports System.IO
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraEditors

Namespace InvertNomina.Forms
Public Class xINC220010
#Region "Declaracion de Variables"
    Dim ProfileUserBAL As CLS_ProfileUser_BAL
    Dim EmpresaBall As CLS_DatosEmpresasBAL
    Dim VisorNominaBLL As CLS_VISORSATNOMINA_BAL

    ''' <summary>
    ''' GetData hands this one object to the query, which raises GralCallBack with the step names
    ''' handled in CallBack_GralCallBack.
    ''' </summary>
    Dim CallBack As CLS_BackgroundCallBack
    Dim Splash As CTRL_LoadingSplash

    Dim DataTa As DataTable
    Dim Empresa As CLS_DatosEmpresasInfo
    ''' <summary>
    ''' Set only in GetData, so they describe the last query run, not what the combos show now.
    ''' </summary>
    Dim RFCConsulta As String
    Dim EjercicioConsulta As String
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Lists the companies returned for the logged-in user as "key - name" entries, and both
    ''' handlers below split that key back out. Selecting index 0 raises SelectedIndexChanged, which
    ''' loads that company's years. With no rows the list stays empty and nothing is selected.
    ''' </summary>
    Private Sub LoadEmpresas()
        Try
            Dim Table As DataTable = ProfileUserBAL.GetBusiness([GLOBAL].gUsuario.Login)
            If (Table.Rows.Count > 0) Then
                For Each Row As DataRow In Table.Rows
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", Row("cve153"), Row("txt204")))
                Next
                ComboBoxEditBusiness.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                          ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetData()
        Try
            Dim cve153, Proceso, RFC As String
            Dim Ejercicio As Integer
            Dim VisorNominaBLL As CLS_VISORSATNOMINA_BAL
            cve153 = String.Empty
            Proceso = String.Empty
            RFC = String.Empty

            ' Non-numeric year text makes CInt throw, and the catch below shows that message.
            Ejercicio = CInt(ComboBoxEditYear.Text)

            ' Keeps the text before the first dash, so "0012 - Name" gives "0012".
            cve153 = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Empresa = EmpresaBall.GetEntity(cve153)
            RFCConsulta = Empresa.RFC
            EjercicioConsulta = ComboBoxEditYear.Text
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL
            ' The query runs on a new thread, so this returns at once and results arrive only
            ' through CallBack_GralCallBack.
            CallBack.RunMethod(New Threading.Thread(Sub() VisorNominaBLL.GetTotalNominaMesual(CallBack, Empresa.RFC, Ejercicio)))

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                          ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Eventos"
    Private Sub xINC220010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            VisorNominaBLL = New CLS_VISORSATNOMINA_BAL
            CallBack = New CLS_BackgroundCallBack
            ' The handler is attached before any query can start. EmpresaBall exists before
            ' LoadEmpresas because its first selection triggers the year lookup.
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.DefaultLoad, DevExpress.Utils.HorzAlignment.Default)
            LoadEmpresas()

            FormNameBarStaticItem.Caption = Me.Name
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                          ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BarButtonItemVerificar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemVerificar.ItemClick
        Try
            GetData()
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                         ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the StepCustom text and ignores any other value. INIT clears the grid and
    ''' shows the splash, LOADDATA hides it and binds the returned object, FINISHED turns events
    ''' back on, and ERROR shows the message and hides the splash.
    ''' </summary>
    Private Sub CallBack_GralCallBack(ByVal sender As Object, ByVal e As BackgroundTask.CLS_BackgroundResponse)
        ' The query's thread reports on the screen's own: Mono's grid fails when worked from another.
        If InvokeRequired Then
            ' Re-enters on the form's thread and returns, so the body below runs once, on that
            ' thread.
            Invoke(New Action(Sub() CallBack_GralCallBack(sender, e)))
            Return
        End If
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}",
                                                  e.Response.MssgError))
                    Splash.Hide()
                Case "INIT"
                    ' Stays False from INIT until FINISHED; the ERROR step does not set it back.
                    bEnableEvents = False
                    GridControl1.DataSource = Nothing
                    Splash.Show("Procesando", "Consultado Datos...")
                Case "LOADDATA"
                    Splash.Hide()
                    GridControl1.DataSource = e.Response.Obj
                Case "FINISHED"
                    bEnableEvents = True
                    Splash.Hide()
            End Select
        Catch ex As Exception
            ' Rewraps the error with the handler's name so the message shows where it came from.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}",
                                              ex.Message))
        End Try
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        ' Hands the whole grid to the shared Excel helper, which exports it and opens the file.
        CLS_Excel.ExportAndOpenExcelFile(GridControl1)

    End Sub

    ''' <summary>
    ''' Writes the grid to an xlsx file at path in WYSIWYG mode on a sheet named "Resumen Mensual",
    ''' with print options set to expand and include detail rows. Any failure is rethrown with the
    ''' method name added.
    ''' </summary>
    Public Function ExportToXlsx(gridView As GridView, ByVal path As String)
        Try
            GridView1.OptionsPrint.ExpandAllDetails = True
            GridView1.OptionsPrint.PrintDetails = True
            Dim gridControl As GridControl = gridView.GridControl
            Dim options As New XlsxExportOptionsEx With {.ExportType = DevExpress.Export.ExportType.WYSIWYG}
            options.SheetName = "Resumen Mensual"
            gridControl.ExportToXlsx(path, options)
        Catch ex As Exception
            Throw New Exception(String.Format("ExportToXlsx: {0}",
                                              ex.Message))
        End Try
    End Function

    Private Sub ExportarDetalladoBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ExportarDetalladoBarButtonItem.ItemClick
        Try
            ' The chosen file name goes straight to ExportToXlsx.
            Dim Nombre = CLS_Excel.AskForExcelFileNameToSave2

            ExportToXlsx(GridView1, Nombre)

        Catch ex As Exception
            MessageBox.Show(String.Format("ExportarDetallado: {0}",
                                          ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            ' Acts only when exactly one row is selected; with zero or several selected rows
            ' nothing happens.
            If GridView1.SelectedRowsCount = 1 Then
                Dim selection As Integer() = Me.GridView1.GetSelectedRows()
                Dim Dal As New CLS_VisorSatNomina_DAL
                Dim Row As DataRow = Me.GridView1.GetDataRow(selection(0))

                ' Opens the month detail modally with the RFC and year of the last query and the
                ' row's Mes value. Using disposes the dialog once it closes.
                Using xIFR As New xINC240010
                    xIFR.RFC = RFCConsulta
                    xIFR.Proceso = EjercicioConsulta
                    xIFR.Clave = Row("Mes")
                    xIFR.ShowDialog()
                End Using
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("{0}",
                                         ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ComboBoxEditBusiness_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedValueChanged

    End Sub

    ''' <summary>
    ''' Reloads the year list from the chosen company's import years. The list is cleared first so
    ''' years from a previous company do not remain. With no years a placeholder entry is added, and
    ''' index 0 is selected either way.
    ''' </summary>
    Private Sub ComboBoxEditBusiness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditBusiness.SelectedIndexChanged
        Try
            Dim cve153, Proceso As String
            cve153 = String.Empty

            cve153 = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Empresa = EmpresaBall.GetEntity(cve153)
            Dim ReciboNominaBAL As New CLS_ReciboNomina_BAL
            Dim Tb As DataTable = ReciboNominaBAL.GetYearImport(Empresa.RFC)

            ComboBoxEditYear.Properties.Items.Clear()
            If (Tb.Rows.Count > 0) Then
                For Each Row As DataRow In Tb.Rows
                    ComboBoxEditYear.Properties.Items.Add(Row("Anio"))
                Next
            Else
                ComboBoxEditYear.Properties.Items.Add("No existe año de importación")
            End If
            ComboBoxEditYear.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(String.Format("ComboBoxEditBusiness_SelectedValueChanged:{0}",
                                        ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
End Namespace
