' Runs a background import cycle from a form. Load reads the configuration and fills the grid with
' the log table. The Start button or the timer launches InitData on a worker thread through
' CallBack, and the Stop button or the worker itself cancels it through CanceThread. InitData
' first calls VerifyBitacora to pick the year and month of the next log record. It then fetches
' receipts for that month or imports XML, validates receipts and saves the record as OK or ERROR.
' The worker reaches controls only through CallBack events, handled by CallBack_GralCallBack, or
' through BeginInvoke, and it shares BitacoraINFO, IdBitacora and EstatusBitacora with the handler
' and the cancel path.
Imports System.IO
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports LORVAVEX.PROCNASA.BackgroundTask
Namespace InvertNomina.Forms
''' <summary>
''' Monitor de importación XML
''' </summary>
Public Class xINC300010
    ''' <summary>
    ''' Assigned in Load but never read in this form; InitData declares its own local of the same
    ''' name for each run.
    ''' </summary>
    Dim gMaestraBAL As InvertNominaCore.BusinessLayer.CLS_gMaestra_BAL
    ''' <summary>
    ''' Created in Load, together with the handler subscription. Every method that starts, reports
    ''' on or cancels the worker goes through it, so none of them may run before Load succeeds.
    ''' </summary>
    Dim CallBack As CLS_BackgroundCallBack

    ''' <summary>
    ''' Total row count announced by the "Init" event; UpdateRows divides by it and does nothing
    ''' while it is 0.
    ''' </summary>
    Dim CountRows As Integer = 0
    ''' <summary>
    ''' While True, each timer tick tries to start a new cycle. Start and the restart button set it,
    ''' and both cancel methods clear it.
    ''' </summary>
    Dim Processing = False
    ''' <summary>
    ''' Latched on the first run whose configured year and month are the current ones; it is never
    ''' cleared here, so a later run for the same configuration cancels itself in VerifyBitacora.
    ''' </summary>
    Dim ValidateMesActual = False
    Dim MesActual = False
    ''' <summary>
    ''' Set when both the configured year and the logged year differ from the current year, or once
    ''' the configured year has replaced the logged one. It then stops VerifyBitacora from taking
    ''' the year from the configuration again, and only an empty log table clears it.
    ''' </summary>
    Dim ValidateFecha = False
    ''' <summary>
    ''' Remembers the XML input path between runs, so InitData can tell a repeated folder from a new
    ''' one.
    ''' </summary>
    Private PathTemp As String = String.Empty
    ''' <summary>
    ''' Window size captured at the end of Load, restored by ShowForm when the form comes back from
    ''' the tray.
    ''' </summary>
    Dim MeSiza As Size
    Private ConfigInvertINFO As InvertNominaCore.EntityObjects.CLS_InvertConfig_INFO
    Private ConfigInvertBAL As InvertNominaCore.BusinessLayer.CLS_InvertConfig_BAL
    ''' <summary>
    ''' -1 means no log record has been saved in the current run; InitData resets it and stores the
    ''' Id returned by Save, which later saves reuse.
    ''' </summary>
    Private IdBitacora As Integer = -1
    ''' <summary>
    ''' Final status of the current run, empty until InitData finishes. CanceThread skips its
    ''' cancelled-status save only when this is "OK".
    ''' </summary>
    Private EstatusBitacora As String = String.Empty
    Private BitacoraINFO As InvertNominaCore.EntityObjects.CLS_BitacoraImportacion_INFO
    Private BitacoraBAL As InvertNominaCore.BusinessLayer.CLS_BitacoraImportacion_BAL
    Private ImportNominaBAL As InvertNominaCore.BusinessLayer.CLS_ImportNomiva_BAL
    ''' <summary>
    ''' numero de registros por pagina
    ''' </summary>
    Private _RowsPerPage As Integer
    ''' <summary>
    ''' Passed as the page size to InitGetReceipt; it stays 0 unless the caller sets it before
    ''' starting.
    ''' </summary>
    Public Property RowsPerPage As Integer
        Get
            Return _RowsPerPage
        End Get
        Set(value As Integer)
            _RowsPerPage = value
        End Set
    End Property

    ''' <summary>
    ''' Restoring the state and size after Show undoes the minimized state that sent the form to the
    ''' tray; hiding the icon afterwards stops Activated from calling this again.
    ''' </summary>
    Public Sub ShowForm()
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Size = MeSiza
        Me.Activate()
        Me.Focus()
        NotifyIconImport.Visible = False
    End Sub
    ''' <summary>
    ''' The balloon is shown only on the first hide, while the icon is still invisible, so repeated
    ''' minimizing does not repeat it.
    ''' </summary>
    Public Sub HideForm()
        Me.ShowInTaskbar = False
        Me.Hide()
        If Not NotifyIconImport.Visible Then
            Me.Hide()
            NotifyIconImport.BalloonTipTitle = Me.Text
            NotifyIconImport.BalloonTipText = "La aplicación seguirá ejecutandose en segundo plano."
            NotifyIconImport.ShowBalloonTip(2000)
            NotifyIconImport.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Finds the grid row of the current log record. The record's NUM_DOC comes from the months
    ''' table for the configured origin and project, and that text is searched for in column index
    ''' 10, starting at the focused row. It returns 0 when the table is empty or that column does
    ''' not exist. When no log row matches, "0" is searched for. Each call queries the database
    ''' again.
    ''' </summary>
    Private Function FocusedRowHandle() As Integer

        Try
            Dim index As Integer = 0
            Dim MaxdiaCalculationDecimo As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigInvertINFO.Origin, ConfigInvertINFO.IdProject)
            If MaxdiaCalculationDecimo IsNot Nothing Then
                If MaxdiaCalculationDecimo.Rows.Count > 0 Then
                    Dim r As DataRow = MaxdiaCalculationDecimo.Select(String.Format("OrigenDato = '{0}' AND  IdProyecto = {1}", ConfigInvertINFO.Origin, ConfigInvertINFO.IdProject)).FirstOrDefault()

                    Dim BandedGridView As ColumnView
                    Dim column As GridColumn
                    BandedGridView = CType(Me.GridControlImportAutomatic.FocusedView, ColumnView)
                    column = BandedGridView.Columns(10)
                    If column IsNot Nothing Then
                        ' The handle comes from LocateByDisplayText, so a number not shown in the
                        ' grid gives the grid's invalid-handle value instead of 0.
                        index = BandedGridView.LocateByDisplayText(GridViewImportAutomatic.FocusedRowHandle, column, CStr(If(r Is Nothing, index, r("NUM_DOC").ToString)))
                    End If
                    Return index
                Else
                    Return index
                End If
            Else
                Return index

            End If
        Catch ex As Exception
            Throw New Exception($"FocusedSelect:{ex.Message}")
        End Try


    End Function

    ''' <summary>
    ''' Maps "Resumen" to a summary request and any other text to a detail request, then lets the
    ''' import object report through this form's CallBack.
    ''' </summary>
    Private Sub TotalImport(ImportBLL As InvertNominaCore.BusinessLayer.CLS_ImportNomiva_BAL, TypeSummary As String)
        Dim IsDetail As Boolean = False
        If Not TypeSummary.Equals("Resumen") Then
            IsDetail = True
        End If
        ImportBLL.CallBack = CallBack
        ImportBLL.GetSummaryDetails(IsDetail)
    End Sub


    ''' <summary>
    ''' Fills BitacoraINFO for the next run. With a matching log row it advances one month past the
    ''' logged one; with no log rows it starts from the configured year and month; with a logged
    ''' month after the current one it aborts. It runs on the worker thread and ends by cancelling
    ''' when there is nothing left to process.
    ''' </summary>
    Public Sub VerifyBitacora()
        Try
            ' Tells the UI thread to switch to the running state (Stop on, Start off) before any
            ' check can cancel.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "DisableControl", .BoolValue = True})

            If Not CallBack.CancellationPending Then
                ConfigInvertINFO = ConfigInvertBAL.GetConfig()

                ' For non-XML origins the current month is allowed once per form lifetime: the
                ' first hit marks MesActual for InitData, and any later hit cancels.
                If Not ConfigInvertINFO.Origin.Equals("XML") Then
                    If ConfigInvertINFO.ProcessYear = Now.Year Then
                        If ConfigInvertINFO.processMonth = Now.Month Then
                            If Not ValidateMesActual Then
                                MesActual = True
                                ValidateMesActual = True
                            Else
                                CanceThread()
                            End If
                        End If
                    End If
                End If
                BitacoraINFO = New InvertNominaCore.EntityObjects.CLS_BitacoraImportacion_INFO
                ' Only the row for the configured origin and project is used, even if the table
                ' holds others.
                Dim MaxdiaCalculationDecimo As DataTable = BitacoraBAL.GetMonthsBitacora(ConfigInvertINFO.Origin, ConfigInvertINFO.IdProject)
                If MaxdiaCalculationDecimo IsNot Nothing AndAlso MaxdiaCalculationDecimo.Rows.Count > 0 Then

                    Dim r As DataRow = MaxdiaCalculationDecimo.Select(String.Format("OrigenDato = '{0}' AND  IdProyecto = {1}", ConfigInvertINFO.Origin, ConfigInvertINFO.IdProject)).FirstOrDefault()
                    ' An XML origin with no matching row starts a fresh record with Id 0 and no
                    ' year or month.
                    If r Is Nothing AndAlso ConfigInvertINFO.Origin.Equals("XML") Then
                        BitacoraINFO.Id = 0
                        BitacoraINFO.UsuarioLogin = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                        BitacoraINFO.Origen = ConfigInvertINFO.Origin
                        BitacoraINFO.Fecha = Date.Now
                        BitacoraINFO.Proceso = "Automatico"
                    Else
                        ' Loads the last logged record; a null NUM_DOC or DiasImportacion becomes
                        ' 0, a null text field becomes an empty string.
                        BitacoraINFO.Id = CInt(IIf(IsDBNull(r("NUM_DOC")), 0, r("NUM_DOC")))
                        BitacoraINFO.Idproyecto = CInt(IIf(IsDBNull(r("IdProyecto")), "", r("IdProyecto")))
                        BitacoraINFO.Anio = CInt(IIf(IsDBNull(r("anio")), "", r("anio")))
                        BitacoraINFO.Meses = CStr(IIf(IsDBNull(r("Meses")), "", r("Meses")))
                        BitacoraINFO.Estatus = CStr(IIf(IsDBNull(r("Estatus")), "", r("Estatus")))

                        BitacoraINFO.Origen = CStr(IIf(IsDBNull(r("OrigenDato")), "", r("OrigenDato")))
                        BitacoraINFO.DiaImportMesActual = CInt(IIf(IsDBNull(r("DiasImportacion")), 0, r("DiasImportacion")))
                        BitacoraINFO.UsuarioLogin = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                        BitacoraINFO.Proceso = "Automatico"
                        BitacoraINFO.Fecha = Date.Now
                        ' Proceeds only when the logged month is not after the current one.
                        ' Example: with a current month of 6, a log of month 4 this year passes,
                        ' and a log of month 8 this year reaches the Abort.
                        If BitacoraINFO.Anio <= Now.Year Then
                            If BitacoraINFO.Anio < Now.Year OrElse BitacoraINFO.Meses <= Now.Month Then
                                ' Both years must differ from the current one; once set, this
                                ' latch keeps the month-advance path below in use on later runs.
                                If Not ConfigInvertINFO.ProcessYear = Now.Year Then
                                    If Not BitacoraINFO.Anio = Now.Year Then
                                        ValidateFecha = True
                                    End If
                                End If

                                ' A finished, running or failed record means its month is done, so
                                ' a new record (Id 0) for the following month is prepared; any
                                ' other status keeps the Id and relabels the same record.
                                If BitacoraINFO.Estatus.Equals("OK") OrElse BitacoraINFO.Estatus.Equals("En proceso") OrElse BitacoraINFO.Estatus.Equals("ERROR") Then
                                    If Not BitacoraINFO.Origen.Equals("XML") Then
                                        Dim IntMesBitacora As Integer
                                        ' When the configured year is earlier than the logged one,
                                        ' the configuration wins: the year comes from it, and the
                                        ' month too, with 0 or empty becoming 1.
                                        If Not ValidateFecha AndAlso ConfigInvertINFO.ProcessYear < BitacoraINFO.Anio Then
                                            BitacoraINFO.Anio = If(String.IsNullOrEmpty(ConfigInvertINFO.ProcessYear), Now.Year, ConfigInvertINFO.ProcessYear)
                                            BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigInvertINFO.processMonth) OrElse ConfigInvertINFO.processMonth = 0, 1, ConfigInvertINFO.processMonth)
                                            ValidateFecha = True
                                        Else
                                            ' Advances the month as a number. Example: a logged
                                            ' month 5 becomes 6; a logged month 12 becomes 13,
                                            ' which the check below turns into a cancel.
                                            IntMesBitacora = CInt(BitacoraINFO.Meses)
                                            IntMesBitacora += 1
                                            BitacoraINFO.Meses = Convert.ToInt32(BitacoraINFO.Meses) + 1
                                        End If
                                        If BitacoraINFO.Meses > 12 Then

                                            CanceThread()

                                        End If
                                    End If

                                    ' Id 0 makes the later Save in InitData create a new record
                                    ' rather than reuse the logged one's number.
                                    BitacoraINFO.Id = 0
                                Else
                                    ' The existing Id is kept, so the unfinished record is reused
                                    ' with this status.
                                    BitacoraINFO.Estatus = "1._Procesando XML"

                                End If

                            Else
                                ' Reached when the logged month of the current year lies after
                                ' the current month.
                                CallBack.Abort()
                            End If
                        Else
                            CallBack.Abort()

                        End If

                    End If
                Else
                    ' With no log rows at all, a new record is built from the configuration: for
                    ' non-XML origins the project, the year (current year if empty) and the month
                    ' (1 if empty or 0).
                    BitacoraINFO.Id = 0
                    BitacoraINFO.UsuarioLogin = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                    BitacoraINFO.Origen = ConfigInvertINFO.Origin
                    BitacoraINFO.Fecha = Date.Now
                    BitacoraINFO.Proceso = "Automatico"

                    If Not ConfigInvertINFO.Origin.Equals("XML") Then
                        BitacoraINFO.Idproyecto = ConfigInvertINFO.IdProject
                        BitacoraINFO.Anio = If(String.IsNullOrEmpty(ConfigInvertINFO.ProcessYear), Now.Year, ConfigInvertINFO.ProcessYear)
                        BitacoraINFO.Meses = If(String.IsNullOrEmpty(ConfigInvertINFO.processMonth) OrElse ConfigInvertINFO.processMonth = 0, 1, ConfigInvertINFO.processMonth)
                        ValidateFecha = False
                    End If

                End If
            Else
                CanceThread()
            End If
        Catch ex As Exception
            Throw New Exception($"VerifyBitacora:{ex.Message}")
        End Try
    End Sub


    ''' <summary>
    ''' Worker-thread body of one cycle: choose the month (VerifyBitacora), save the log record and
    ''' publish the table, then fetch receipts or import XML, validate unique receipts and save the
    ''' final status. Each phase checks CancellationPending. Any exception is written to the log
    ''' file and reported through an "ERROR" event instead of escaping the thread.
    ''' </summary>
    Public Sub InitData()
        Try
            VerifyBitacora()
            Dim EstatusRecibos = ""
            If Not CallBack.CancellationPending Then

                ' Local to this If block; the call to ValidaReciboUNICO further down is outside it
                ' and so uses the form's field created in Load.
                Dim ImportNominaBAL = New InvertNominaCore.BusinessLayer.CLS_ImportNomiva_BAL()
                ImportNominaBAL.CallBack = CallBack
                ' A fresh read of the configuration, shadowing the field for the rest of this
                ' block.
                Dim ConfigInvertINFO As InvertNominaCore.EntityObjects.CLS_InvertConfig_INFO = New InvertNominaCore.BusinessLayer.CLS_InvertConfig_BAL().GetConfig()
                ' Reset before anything is saved, so a cancel during this run sees a run with no
                ' record and no status yet.
                EstatusBitacora = String.Empty
                IdBitacora = -1
                ' Records today's day when the record's month is the current month. The second
                ' branch also clears MesActual. Example: MesActual True from VerifyBitacora with a
                ' record for this year and month skips the first branch and takes the second.
                If Not ConfigInvertINFO.Origin.Equals("XML") AndAlso Not MesActual AndAlso Now.Year <= BitacoraINFO.Anio AndAlso Now.Month = BitacoraINFO.Meses Then
                    BitacoraINFO.DiaImportMesActual = Now.Day
                ElseIf BitacoraINFO.Anio = Now.Year AndAlso BitacoraINFO.Meses = Now.Month Then
                    BitacoraINFO.DiaImportMesActual = Now.Day

                    MesActual = False
                Else
                    MesActual = False
                End If
                If ConfigInvertINFO.Origin.Equals("XML") Then
                    ' An input folder with neither subfolders nor files means there is nothing to
                    ' import, so the run cancels.
                    If Directory.GetDirectories(ConfigInvertINFO.InputPath).Count() = 0 Then
                        If Directory.GetFiles(ConfigInvertINFO.InputPath).Length = 0 Then
                            CanceThread()

                        End If
                    Else
                        ' With subfolders present, the first run stores the path. A later run
                        ' cancels while the path is still the stored one and clears the memory
                        ' when the path has changed.
                        If String.IsNullOrEmpty(PathTemp) Then
                            PathTemp = ConfigInvertINFO.InputPath
                        Else
                            If PathTemp = ConfigInvertINFO.InputPath Then
                                CanceThread()
                            Else
                                PathTemp = String.Empty
                            End If
                        End If
                    End If
                End If
                ' Picks the import type from GetBitacoraCI; for "CI" the XML tables are emptied
                ' before importing.
                If BitacoraBAL.GetBitacoraCI() Then
                    BitacoraINFO.TipoImportacion = "CO"
                Else
                    BitacoraINFO.TipoImportacion = "CI"
                    ImportNominaBAL.LimpiarTablasXML()
                End If

                If Not ConfigInvertINFO.Origin.Equals("XML") Then
                    ' Same future-month guard as in VerifyBitacora; a record whose month lies
                    ' ahead ends the run through CanceThread_v2, which saves no cancelled status.
                    If BitacoraINFO.Anio <= Now.Year Then
                        If BitacoraINFO.Anio < Now.Year OrElse BitacoraINFO.Meses <= Now.Month Then

                            ' The first Save creates the record; its Id is kept so progress,
                            ' totals and the final status update it.
                            BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                            IdBitacora = BitacoraINFO.Id
                            Dim data = CType(BitacoraBAL.GetBitacoraALL(), DataTable)
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADBITACORA", .TableValue = data})
                            Dim gMaestraBAL = New InvertNominaCore.BusinessLayer.CLS_gMaestra_BAL
                            gMaestraBAL.CallBack = CallBack
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                            Try
                                ' Receipt-fetch failures are caught here so the run still reaches
                                ' validation and is saved as ERROR; the message is kept in
                                ' EstatusRecibos instead of "1".
                                gMaestraBAL.InitGetReceipt(BitacoraINFO.Anio, BitacoraINFO.Meses, "0", Nothing, RowsPerPage)

                                EstatusRecibos = "1"
                            Catch ex As Exception
                                EstatusRecibos = ex.Message
                            End Try
                        Else
                            CanceThread_v2()

                        End If

                    Else
                        CanceThread_v2()
                    End If

                Else
                    BitacoraINFO.Id = BitacoraBAL.Save(BitacoraINFO)
                    IdBitacora = BitacoraINFO.Id
                    Dim data = CType(BitacoraBAL.GetBitacoraALL(), DataTable)
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADBITACORA", .TableValue = data})


                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = "Consultando Recibos."})
                    ' Unlike the receipt fetch, an exception from the XML import is not caught
                    ' locally and skips straight to the outer handler, leaving the record without
                    ' a final status.
                    ImportNominaBAL.ImportXMl()
                    EstatusRecibos = "1"

                End If

            Else
                CallBack.Abort()
            End If

            If Not CallBack.CancellationPending Then
                If Me.BitacoraINFO.TipoImportacion <> "CI" Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = "Validando Recibos Unico."})
                End If

                ' Runs for both origins once the import phase was not cancelled.
                ImportNominaBAL.ValidaReciboUNICO()
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = "Finalizacion validación"})

            Else
                CallBack.Abort()
            End If

            If Not CallBack.CancellationPending Then
                If EstatusRecibos.Equals("1") Then
                    ' Day 0 of the next month rolls back to the last day of the current one, so
                    ' this is the month's length (28 to 31).
                    Dim dayOfMonths As Integer = DateSerial(Now.Year, Now.Month + 1, 0).Day

                    BitacoraINFO.Estatus = "OK"
                Else
                    BitacoraINFO.Estatus = "ERROR"
                End If
                EstatusBitacora = BitacoraINFO.Estatus
                ' Saves the same record again with OK or ERROR and stores the status, which later
                ' stops CanceThread from overwriting an OK record.
                BitacoraBAL.Save(BitacoraINFO)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = BitacoraINFO.Estatus})

            Else
                CallBack.Abort()
            End If
        Catch ex As Exception
            ' Logs to a file under the working directory first, so the failure is kept even if the
            ' event below cannot be shown.
            Call LORVAVEX.PROCNASA.BusinessLayer.CLS_EventLog.AppendToLogFile(String.Format("INIT DATA error {0} , detalle :{1}", ex.Message, ex.StackTrace), Path.Combine(Environment.CurrentDirectory, "logs\f"))
            ' An exception during cancellation is reported as "Proceso Finalizando" instead of its
            ' own message.
            If CallBack.CancellationPending Then
                Me.BeginInvoke(New MethodInvoker(Sub() GridViewImportAutomatic.RefreshData()))
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = "Proceso Finalizando"})
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Cancels like CanceThread but leaves the log record untouched; logging and rethrowing only
    ''' happen if firing or cancelling throws.
    ''' </summary>
    Public Sub CanceThread_v2()
        If Not CallBack.ThreadToRun Is Nothing Then
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "DisableControl", .BoolValue = False})
                Processing = False
                CallBack.CancelTask()
            Catch ex As Exception
                Call LORVAVEX.PROCNASA.BusinessLayer.CLS_EventLog.AppendToLogFile(String.Format("CanceThread_v2: error: {0} {1}", ex.Message, ex.StackTrace), Path.Combine(Environment.CurrentDirectory, "logs\f"))
                Throw New Exception($"CanceThread_v2: {ex.Message}")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Starts a cycle only when none is running, so timer ticks during a long import do nothing;
    ''' the timer restarts the loop after each cycle ends.
    ''' </summary>
    Private Sub ProcessInit()
        If IsNothing(CallBack.ThreadToRun) OrElse Not CallBack.ThreadToRun.IsAlive Then

            ' The thread is handed to CallBack first; the name, background flag and priority are
            ' set on it afterwards through ThreadToRun.
            CallBack.RunMethod(New System.Threading.Thread(Sub() InitData()))

            'Monitor para consultar los recibos de la empresa.
            CallBack.ThreadToRun.Name = "ImportProcess"

            ' As a background thread it does not keep the process alive when the form's
            ' application exits.
            CallBack.ThreadToRun.IsBackground = True
            CallBack.ThreadToRun.Priority = System.Threading.ThreadPriority.Normal
        End If
    End Sub
    ''' <summary>
    ''' Called from the Stop button on the UI thread and from the worker when a check fails. It
    ''' turns the buttons back, clears Processing so the timer stops restarting, cancels the task
    ''' and, unless the run already ended OK, saves the record as cancelled by the user.
    ''' </summary>
    Public Sub CanceThread()
        If Not CallBack.ThreadToRun Is Nothing Then
            ' Raised before the record is saved; on the worker thread the handler marshals this
            ' event to the UI thread and then calls Abort on the worker.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "DisableControl", .BoolValue = False})
            Processing = False
            CallBack.CancelTask()
            ' Effectively any status other than "OK", including a run with no saved record, whose
            ' cancelled status is then saved with Id -1.
            If (IdBitacora = -1 AndAlso String.IsNullOrEmpty(EstatusBitacora)) OrElse Not EstatusBitacora.Equals("OK") Then
                BitacoraINFO.Id = IdBitacora
                BitacoraINFO.Estatus = "Proceso cancelado por el usuario"
                BitacoraBAL.Save(BitacoraINFO)
                Dim bitacora = BitacoraBAL.GetBitacoraALL()
                ' The grid is rebound through BeginInvoke because this method may be running on
                ' the worker thread.
                Me.BeginInvoke(New MethodInvoker(Sub() GridControlImportAutomatic.DataSource = bitacora))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Converts a processed-row count into a percentage, writes it to the grid's Progreso cell and
    ''' saves it on the record. Any error is swallowed so progress reports never stop the import.
    ''' </summary>
    Public Sub UpdateRows(CurrentCountRow As Double)
        Try
            If CountRows > 0 Then


                ' Example: 25 of 200 rows gives 12.5; Convert.ToInt32 rounds to even, so the grid
                ' shows 12 while the record keeps 12.5.
                Dim percentage As Double = (CurrentCountRow / CountRows) * 100

                Dim percentageINT As Integer = Convert.ToInt32(percentage)
                ' For XML origins the first grid row is used when the log row cannot be located.
                Dim dr As DataRow = GridViewImportAutomatic.GetDataRow(FocusedRowHandle())
                If dr Is Nothing AndAlso BitacoraINFO.Origen.Equals("XML") Then
                    dr = GridViewImportAutomatic.GetDataRow(0)
                End If
                If dr IsNot Nothing Then
                    dr.BeginEdit()
                    dr("Progreso") = percentageINT
                    dr.EndEdit()

                End If
                BitacoraINFO.Id = IdBitacora
                ' A report of 0 processed rows is saved as 100 percent, although the grid cell
                ' above still receives 0.
                If CurrentCountRow = 0 Then
                    BitacoraINFO.Progreso = 100
                Else
                    BitacoraINFO.Progreso = percentage
                End If
                BitacoraBAL.Save(BitacoraINFO)
                GridViewImportAutomatic.RefreshData()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        ' The import's thread reports on the screen's own (Mono's grid fails when worked from another); turning the
        ' controls off still ends that thread, as the Abort below did when it ran there. A closed screen has no handle,
        ' so, as on .NET, its timer's runs report on their own thread (Mono's Invoke would throw there).
        If InvokeRequired AndAlso IsHandleCreated Then
            Invoke(New Action(Sub() CallBack_GralCallBack(sender, e)))
            If e.Response.StepCustom = "DisableControl" AndAlso Not e.Response.BoolValue Then CallBack.Abort()
            Return
        End If

        Try
            Select Case e.Response.StepCustom
                ' BoolValue True is the running state; False restores the idle state and aborts
                ' through CallBack.
                Case "DisableControl"

                    If e.Response.BoolValue Then
                        BarButtonItemStop.Enabled = True
                        BarButtonItemStart.Enabled = False
                        Me.GridControlImportAutomatic.RefreshDataSource()
                    Else
                        BarButtonItemStop.Enabled = False
                        BarButtonItemStart.Enabled = True
                        Me.GridControlImportAutomatic.RefreshDataSource()
                        CallBack.Abort()

                    End If
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    BarButtonItemStop.Enabled = False
                    BarButtonItemStart.Enabled = True


                Case "LOADBITACORA"

                    GridControlImportAutomatic.DataSource = e.Response.TableValue
                    GridControlImportAutomatic.RefreshDataSource()

                Case "UPDATEROW"


                    Dim value As String = e.Response.MssgGral
                    ' Focuses the record's row and writes the message into its Estatus cell;
                    ' FocusedRowHandle queries the database on each of its two calls.
                    GridViewImportAutomatic.FocusedRowHandle = FocusedRowHandle()
                    GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("Estatus"), value)
                    GridViewImportAutomatic.RefreshData()

                Case "LOADDATA"
                    ' Entry 0 is the worker total and entry 1 the receipt total; both go to the
                    ' saved record and to the grid row.
                    If e.Response.DictionaryList.Count > 0 Then
                        BitacoraINFO.Id = IdBitacora
                        BitacoraINFO.TotalTrabajadores = e.Response.DictionaryList(0).Value
                        BitacoraINFO.TotalComprobantes = e.Response.DictionaryList(1).Value
                        BitacoraBAL.Save(BitacoraINFO)
                        FocusedRowHandle()
                        GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("TotalTrabajadores"), e.Response.DictionaryList(0).Value)
                        GridViewImportAutomatic.SetRowCellValue(FocusedRowHandle(), GridViewImportAutomatic.Columns.ColumnByFieldName("TotalComprobantes"), e.Response.DictionaryList(1).Value)
                        GridViewImportAutomatic.RefreshData()
                    End If

                ' Sets the denominator for the "ProcessOnRow" progress reports that follow.
                Case "Init"
                    CountRows = e.Response.IntValue
                Case "ProcessOnRow"
                    UpdateRows(e.Response.IntValue)
            End Select
        Catch ex As Exception
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try

    End Sub
    ''' <summary>
    ''' Sets up the data objects, checks the configuration, subscribes to CallBack and fills the
    ''' grid. A missing configuration, or one not set to automatic, shows an information box and
    ''' closes the form; other errors are shown and leave it open.
    ''' </summary>
    Private Sub xINC300010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' bEnableEvents is cleared for the duration of loading and restored in Finally; a Load
        ' raised while it is False exits at once.
        If Not bEnableEvents Then
            Exit Sub
        Else
            bEnableEvents = False
        End If
        Dim isException As Boolean = False
        Me.Cursor = Cursors.WaitCursor
        Me.SetProgramMessage("Obteniendo informacion inicial...")
        Me.FormNameBarStaticItem.Caption = Me.Name
        Try


            gMaestraBAL = New InvertNominaCore.BusinessLayer.CLS_gMaestra_BAL

            ConfigInvertBAL = New InvertNominaCore.BusinessLayer.CLS_InvertConfig_BAL
            BitacoraBAL = New InvertNominaCore.BusinessLayer.CLS_BitacoraImportacion_BAL
            ImportNominaBAL = New InvertNominaCore.BusinessLayer.CLS_ImportNomiva_BAL
            BitacoraINFO = New InvertNominaCore.EntityObjects.CLS_BitacoraImportacion_INFO
            ConfigInvertINFO = ConfigInvertBAL.GetConfig()
            If ConfigInvertINFO Is Nothing Then
                isException = True
                Throw New Exception("Favor de agregar la configuración")
            End If

            If Not ConfigInvertINFO.ProcessAutomatic Then
                isException = True
                Throw New Exception("Favor de configurar el proceso en automático")
            End If
            ' Created only after both configuration checks pass, so a closed form never subscribes
            ' a handler.
            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            GridControlImportAutomatic.DataSource = BitacoraBAL.GetBitacoraALL()
            ' Captured here so ShowForm can restore this size after a tray round-trip.
            MeSiza = Me.Size

        Catch ex As Exception
            If isException Then
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show($"xINC300010_Load:{ex.Message}")
            End If


        Finally
            Me.SetProgramMessage("")
            bEnableEvents = True
            Me.Cursor = Cursors.Default
            If isException Then
                Me.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Setting Processing also makes every later timer tick start a new cycle once the current one
    ''' has ended.
    ''' </summary>
    Private Sub BarButtonItemStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemStart.ItemClick
        Try
            Processing = True
            ProcessInit()
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemStart_ItemClick:{ex.Message}")
        End Try

    End Sub

    Private Sub BarButtonItemStop_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemStop.ItemClick
        Try
            CanceThread()
        Catch ex As Exception
            MessageBox.Show($"BarButtonItemStop_ItemClick:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Activation while the tray icon is visible means the form came back from the tray, so it is
    ''' restored to its size.
    ''' </summary>
    Private Sub xINC300010_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            If NotifyIconImport.Visible Then
                ShowForm()
            End If
        Catch ex As Exception
            MessageBox.Show($"xINC300010_Activated:{ex.Message}")
        End Try
    End Sub

    Private Sub NotifyIconImport_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIconImport.DoubleClick
        Try
            ShowForm()

        Catch ex As Exception
            MessageBox.Show($"NotifyIconImport_DoubleClick:{ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Minimizing hides the form and moves it to the tray instead of leaving it in the taskbar.
    ''' </summary>
    Private Sub xINC300010_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            If Me.WindowState = FormWindowState.Minimized Then
                HideForm()
            End If
        Catch ex As Exception
            MessageBox.Show($"xINC300010_Resize:{ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Starts a new cycle only after Start or restart and until a cancel; ProcessInit ignores ticks
    ''' while a cycle is running.
    ''' </summary>
    Private Sub TimerProcess_Tick(sender As Object, e As EventArgs) Handles TimerProcess.Tick
        If Processing Then
            ProcessInit()

        End If
    End Sub

    Private Sub NotifyIconImport_MouseMove(sender As Object, e As MouseEventArgs) Handles NotifyIconImport.MouseMove
        NotifyIconImport.Text = "Monitor Importación-@Contoso"
    End Sub

    ''' <summary>
    ''' Asks before running LimpiarMonitorr, then starts monitoring whether or not the user
    ''' confirmed.
    ''' </summary>
    Private Sub ReinicioMonitorBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReinicioMonitorBarButtonItem.ItemClick
        Try
            If MessageBox.Show("Este proceso eliminara todo la información de InvertNomina. ¿Desea continuar?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                Dim BarBal As New InvertNominaCore.BusinessLayer.CLS_ImportNomiva_BAL
                BarBal.LimpiarMonitorr()
                MessageBox.Show("Se Borro registro Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Processing = True
            ProcessInit()


        Catch ex As Exception
            MessageBox.Show($"ReiniciarMonitor:{ex.Message}")
        End Try
    End Sub
End Class
End Namespace
