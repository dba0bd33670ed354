' Shows a payroll reconciliation catalog in a grid for a chosen company, year and month, and
' exports it to one or more xlsx files. On load the form builds its business-layer objects, hooks
' the background callback and fills the company, month and year combos. The query button then
' calls GetData, which binds the returned table to the grid and keeps it in DtGrid. Export hands
' DtGrid to a worker thread that writes it in chunks of 200000 rows and reports progress through
' CallBack, whose handler drives the splash and the bEnableEvents flag by step name. An unbound
' column turns each row's verificacion value into a check or delete icon.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Threading
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports VeltaRixCore
Imports VeltaRixCore.BusinessLayer
Imports VeltaRixCore.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Styles
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils


Namespace VeltaRix.Forms
Public Class xINC310020

    Dim ProfileUserBAL As CLS_ProfileUser_BAL  'Representa la capa de negocio
    Dim EmpresaBall As CLS_DatosEmpresasBAL  'Representa la capa de negocio
    Dim ReporteNominaBall As CLS_ReporteNominaBAL 'Representa la capa de negocio
    Dim CallBack As CLS_BackgroundCallBack 'Maneja los ejecución de los métodos en back ground
    Dim Splash As CTRL_LoadingSplash
    Dim DataTa As DataTable
    Dim cONFIGBAL As New CLS_InvertConfig_BAL
    Dim CONFIGinfo As CLS_InvertConfig_INFO
    ''' <summary>
    ''' Last table bound to the grid, set by GetData and by the LOADDATA step; export writes the
    ''' rows of this table, not the grid view's filtered or sorted rows.
    ''' </summary>
    Dim DtGrid As DataTable


#Region "GENERALES"

    ''' <summary>
    ''' Procesa las respuestas del Back Ground
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            ' Each step name sets a fixed UI state: INIT and LOADEXPORT block events and show the
            ' splash, LOADDATA binds the table, and FINISHED and ERROR hide the splash and unblock
            ' events; any other name is ignored.
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(String.Format("{0}", e.Response.MssgError))
                    Splash.Hide()
                    bEnableEvents = True
                Case "INIT" 'prepara el grid
                    bEnableEvents = False
                    GridControlReporte.DataSource = Nothing
                    GridViewReporte.Columns.Clear()
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Splash.Hide()
                    GridControlReporte.DataSource = e.Response.TableValue
                    DtGrid = e.Response.TableValue
                Case "FINISHED"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    bEnableEvents = True
                    Splash.Hide()
                Case "LOADEXPORT"
                    bEnableEvents = False
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
            End Select

        Catch ex As Exception
            ' Only the message is kept, prefixed with the handler name.
            Throw New Exception(String.Format("CallBack_GralCallBack:{0}", ex.Message()))
        End Try
    End Sub


    Private Sub LoadBusiness()

        Dim dt As DataTable
        Try
            dt = ProfileUserBAL.GetBusiness([GLOBAL].gUsuario.Login())

            If (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    ' Items read "key - name", for example "001 - Norte"; GetData recovers the key
                    ' by splitting on the first hyphen, so a key must not contain one.
                    ComboBoxEditBusiness.Properties.Items.Add(String.Format("{0} - {1}", dr("cve153"), dr("txt204")))
                Next
                ' With no rows the combo stays empty and nothing is selected.
                ComboBoxEditBusiness.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetData()
        Dim concepto As String = String.Empty
        Dim mes As String = String.Empty
        Dim cveEmpresa As String = String.Empty

        Try


            ' The month is sent as its name, such as "Marzo", not as a number 1 to 12.
            mes = ComboBoxEditMes.SelectedItem.ToString()
            ' The year item is an object from the data table, so it goes through its text to
            ' become an Integer; an unselected combo throws here and the catch shows the message.
            Dim ejercicio As Integer = CType(ComboBoxEditEjercicio.SelectedItem.ToString, Integer)
            ' "001 - Norte" yields "001".
            cveEmpresa = ComboBoxEditBusiness.Text.Split("-"c)(0).Trim()


            'Valida que se ha seleccionado una empresa
            Me.EmpresaBall.GetEntity(cveEmpresa)

            Dim ReporteNominaBll As New CLS_ReporteNominaBAL

            Me.GridControlReporte.MainView = GridViewReporte

            GridControlReporte.DataSource = ReporteNominaBll.GetCatalogoNominaConciliacion(ejercicio, mes, cveEmpresa)
            ' If the source is not a DataTable, TryCast leaves DtGrid as Nothing.
            DtGrid = TryCast(GridControlReporte.DataSource, DataTable)

            ' Runs after binding so the icon column sits beside the bound columns.
            columnaCustonMensual()

        Catch ex As Exception
            MessageBox.Show(String.Format("GetData: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            ' Runs on success and on failure so the form is never left blocked or with a wait
            ' cursor.
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub xINC310020_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag makes the setup run only while events are enabled, and it is cleared during
        ' setup so nested events are skipped.
        If (bEnableEvents) Then
            bEnableEvents = False
            Try
                CONFIGinfo = cONFIGBAL.GetConfig()
                Cursor = Cursors.WaitCursor
                Me.FormNameBarStaticItem.Caption = Me.Name

                Me.ProfileUserBAL = New CLS_ProfileUser_BAL
                Me.EmpresaBall = New CLS_DatosEmpresasBAL
                Me.ReporteNominaBall = New CLS_ReporteNominaBAL

                Me.CallBack = New CLS_BackgroundCallBack
                ' The handler must be attached before any background work fires steps.
                AddHandler Me.CallBack.GralCallBack, AddressOf CallBack_GralCallBack
                Me.Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Default) 'Para que tome la apariencia del splash, y el parent

                'Carga Empresas asignadas
                LoadBusiness()

                'verifica si se va adigitar o a importar
                CheckTypeImport()

                'Carga combo de meses
                LlenarMesesCombo()


                ' The combos must be filled first, which LlenarMesesCombo does above.
                ComboBoxEditEjercicio.SelectedIndex = 0
                ComboBoxEditMes.SelectedIndex = 0

            Catch ex As Exception
                MessageBox.Show(String.Format("ButtonEditIdProyect_ButtonClick: {0}", ex.Message()))
            Finally

                SetProgramMessage("")
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Verifica si se importa o se digita
    ''' </summary>
    Public Sub CheckTypeImport()

    End Sub


    Private Sub BarButtonItemConsultar_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConsultar.ItemClick
        ' The query runs on the UI thread, not through CallBack.
        GetData()
    End Sub


    ''' <summary>
    ''' Exporta los datos del grid a excel
    ''' </summary>
    Private Sub BarButtonItemExportar_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Cursor = Cursors.WaitCursor

                ' RowCount counts the grid view's rows, so an empty view stops the export before a
                ' file name is asked for.
                If GridViewReporte.RowCount > 0 Then
                    Dim nameFile = CLS_Excel.AskForExcelFileNameToSave2()


                    ' RunMethod starts the worker and this handler goes on to its Finally; from
                    ' then on the worker's LOADEXPORT and FINISHED or ERROR steps set the flag and
                    ' splash.
                    CallBack.RunMethod(New Threading.Thread(Sub() GetAndSaveDataByLimit(CallBack, DtGrid, nameFile)))
                Else
                    MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItemExportar_ItemClick: {0}", ex.Message()), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread and talks to the UI only through CallBack events, plus the closing
    ''' message box.
    ''' </summary>
    Private Shared Sub GetAndSaveDataByLimit(CallBack As CLS_BackgroundCallBack, ByVal dt As DataTable, nameFile As String)
        Try
            Dim fileRoute As New FileInfo(nameFile)
            Dim maxRows As Integer = 200000
            Dim newFileName = nameFile
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADEXPORT", .MssgGral = "Procesando....", .MssgDet = "Iniciando Exportacion"})

            Dim nameFileSinExtension As String = Path.GetFileNameWithoutExtension(nameFile)
            Dim DivisionNumber As Integer = 0
            Dim dtAux As DataTable
            ' With 450000 rows skipRows takes 0, 200000 and 400000, giving three passes; with
            ' 200000 or fewer there is one pass.
            For skipRows = 0 To dt.Rows.Count - 1 Step maxRows

                ' Each pass copies at most maxRows rows in table order into a new table; skipRows
                ' is always below the row count, so the sequence is never empty.
                dtAux = dt.Select().Skip(skipRows).Take(maxRows).CopyToDataTable()
                dtAux.TableName = nameFileSinExtension

                dt.TableName = nameFileSinExtension

                ' Only a split export renames anything; a single pass saves to the chosen path
                ' with the sheet named after the file.
                If dt.Rows.Count > maxRows Then
                    dtAux.TableName = String.Format("{0}-Parte{1}", nameFileSinExtension, DivisionNumber)

                    ' For 450000 rows this gives name.xlsx, name-Parte1.xlsx and name-Parte2.xlsx
                    ' in the chosen folder, with sheets name-Parte0, name-Parte1 and name-Parte2.
                    newFileName = If(DivisionNumber > 0,
                                       Path.Combine(fileRoute.DirectoryName, $"{nameFileSinExtension}-Parte{DivisionNumber}.xlsx"),
                                       Path.Combine(fileRoute.DirectoryName, $"{nameFileSinExtension}.xlsx"))
                End If

                SaveExcel(dtAux, newFileName)

                'Clear excel
                dtAux.Dispose()
                ' Each chunk is released before the next is copied so only one chunk stays in
                ' memory.
                dtAux = Nothing
                DivisionNumber += 1

            Next
            ' Sent only after every part is saved; the handler then hides the splash and unblocks
            ' events.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})

        Catch ex As Exception
            ' Errors go to the UI as an ERROR step, which shows the message and unblocks events.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("GetAndSaveDataByLimit: {0}", ex.Message())})
        Finally
            ' Shown after both success and failure.
            MessageBox.Show("Proceso finalizado")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one table to the first sheet of a new workbook as a styled Excel table and saves it
    ''' as xlsx, overwriting FileName.
    ''' </summary>
    Private Shared Sub SaveExcel(ByVal dt As DataTable, ByVal FileName As String)
        Try

            Using workbook As New Workbook()

                Dim sheet As Worksheet = workbook.Worksheets(0)
                ' The file name without extension becomes the sheet name, cut to the 31
                ' characters an Excel sheet name allows.
                sheet.Name = If(dt.TableName.Length > 31, dt.TableName.Substring(0, 31), dt.TableName)
                ' True writes the column names as the first row, with the data starting at A1.
                sheet.Import(dt, True, 0, 0)
                ''Create a table and apply built-in style to it.
                ''Table styles indicate formatting settings for headers and banded rows/columns.

                Dim range As CellRange = sheet.GetUsedRange()
                ' The used range covers the header row and data, and True marks its first row as
                ' the table header.
                workbook.Worksheets(0).Tables.Add(range, True)

                ' A new workbook has just this table, so index 0 is the one added above.
                Dim table As Table = sheet.Tables(0)
                Dim tableStyle As TableStyle = workbook.TableStyles(BuiltInTableStyleId.TableStyleLight10)
                table.Style = tableStyle

                ' Stripes are turned off after the style is set, so the style gives only its
                ' header and border format.
                table.ShowTableStyleRowStripes = False
                table.ShowTableStyleColumnStripes = False
                workbook.SaveDocument(FileName, DocumentFormat.Xlsx)

            End Using

            ' Run after each part so memory from one workbook is reclaimed before the next chunk
            ' is written.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
            Throw New Exception(String.Format("SaveExcel: {0}", ex.Message()))
        End Try
    End Sub

    ''' <summary>
    ''' Llena el combo de meses 
    ''' </summary>
    Public Sub LlenarMesesCombo()

        Dim dt As DataTable
        Dim dtEjercicio As DataTable

        Try
            dt = New DataTable("Meses")
            dt.Columns.Add("Clave", GetType(Integer))
            dt.Columns.Add("NombreMes", GetType(String))

            Dim arrMeses = New String() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}

            ' Clave runs 1 to 12, but only the names reach the combo.
            For i As Integer = 0 To 11 Step 1
                Dim dr As DataRow = dt.NewRow
                dr("Clave") = i + 1
                dr("NombreMes") = arrMeses(i)
                dt.Rows.Add(dr)
            Next


            For Each drTipos As DataRow In dt.Rows
                ComboBoxEditMes.Properties.Items.Add(drTipos("NombreMes"))
            Next


            dtEjercicio = New DataTable("Ejercicio")
            ' The years come from the business layer's Ejercicio column, in the order it returns
            ' them.
            dtEjercicio = ReporteNominaBall.GetEjerciciosAcumulados

            For Each drEjercicio As DataRow In dtEjercicio.Rows
                ComboBoxEditEjercicio.Properties.Items.Add(drEjercicio("Ejercicio"))
            Next
        Catch ex As Exception
            MessageBox.Show(String.Format("LlenarMesesCombo:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Public Sub columnaCustonMensual()
        ' The check stops a second icon column on repeated queries; INIT clears all columns, so
        ' the next query adds it again.
        If GridViewReporte.Columns.ColumnByFieldName("verificacion_icono") Is Nothing Then
            Dim VerificacionColumna As GridColumn = GridViewReporte.Columns.AddVisible("verificacion_icono", "Verificación")
            VerificacionColumna.UnboundType = DevExpress.Data.UnboundColumnType.Object

            Dim piEdit As New RepositoryItemPictureEdit
            ' Zoom scales each icon to the cell.
            piEdit.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
            GridViewReporte.GridControl.RepositoryItems.Add(piEdit)
            VerificacionColumna.ColumnEdit = piEdit
        End If
    End Sub

    Private Sub GridViewReporte_CustomUnboundColumnData(sender As System.Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridViewReporte.CustomUnboundColumnData
        ' The grid asks for each unbound cell here; IsGetData skips the writes back from the grid.
        If e.Column.FieldName = "verificacion_icono" AndAlso e.IsGetData Then

            ' The value is read from the bound row by its source index, so sorting or filtering
            ' the view does not shift the icons; 1 shows the check and any other value shows the
            ' delete icon.
            If Convert.ToInt32(GridViewReporte.GetListSourceRowCellValue(e.ListSourceRowIndex, "verificacion")) = 1 Then
                e.Value = My.Resources.Symbol_Check
            Else
                e.Value = My.Resources.Symbol_Delete_12x12
            End If

        End If
    End Sub


End Class
End Namespace
