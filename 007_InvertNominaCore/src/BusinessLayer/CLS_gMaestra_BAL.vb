' Drives payroll receipt import for the configured project. The constructor caches the import
' configuration; each Init routine resolves the project database through VerifySelectProject,
' pulls receipt rows from the data layer and hands them to CLS_ImportNomiva_BAL, which shares the
' CallBack for progress events. InitGetReceipt is the main path: it counts rows per pay date, then
' per date and per page fetches, validates and imports a table, reports running totals through
' totalesAcumulados, runs SP_PROCESSMIGRATE and calls TruncateBooks. Errors either propagate or
' become ERROR events, depending on ProcessAutomatic.
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.EVRERA.DataAccess
Imports System.Threading.Tasks
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports InvertNominaCore.EntityObjects
Imports LORVAVEX.EVRERA.BackgroundTask
Imports InvertNominaCore.DataLayer
Imports System.Text
Imports System.IO

Namespace BusinessLayer
  Public Class CLS_gMaestra_BAL
    ''' <summary>
    ''' Shared by every Init routine; Satelites uses its own local instance instead.
    ''' </summary>
    Dim gMaestraDAL As New CLS_gMaestra_DAL
    ''' <summary>
    ''' Filled once by the constructor; IdProject, Origin, TypeImport and ProcessAutomatic are read
    ''' from it on every call.
    ''' </summary>
    Dim InvertConfigInfo As CLS_InvertConfig_INFO
    ''' <summary>
    ''' Must be assigned before any Init routine runs: every progress step calls FireEvent on it
    ''' without a null check, as does the error handler when ProcessAutomatic is false, and it is
    ''' handed to each CLS_ImportNomiva_BAL.
    ''' </summary>
    Public Property CallBack As CLS_BackgroundCallBack

    Public Sub New()
      Dim Invertconfig As New CLS_InvertConfig_BAL
      InvertConfigInfo = Invertconfig.GetConfig
    End Sub

    ''' <summary>
    ''' Does nothing unless the cached IdProject is positive. rowsPerPage decides paging per pay
    ''' date: a date with more rows than that is fetched in pages, otherwise in one query starting
    ''' at 0.
    ''' </summary>
    Public Sub InitGetReceipt(ByVal Year As Integer, ByVal Month As String, ByVal Day As String, ByVal VersionCFDI As String, ByVal rowsPerPage As Integer)
      Try
        If InvertConfigInfo.IdProject > 0 Then
          Dim LineasImportadas As Integer = 0
          Dim CountNum As Integer = 0

          Dim oldEmployes As Integer = 0
          Dim oldReceipt As Integer = 0

          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = "Iniciando Proceso..."})

          ' May return Nothing when the project database cannot be reached; the value is passed on
          ' to the data layer as is.
          Dim Project As String = VerifySelectProject(InvertConfigInfo.IdProject)

          Dim GImportNomina As New CLS_ImportNomiva_BAL
          GImportNomina.CallBack = CallBack

          ' These two origins skip counting and paging: one table for the month is fetched and
          ' imported with the second argument True, only when it has more than three columns.
          If InvertConfigInfo.Origin = "RECIBONET" Or InvertConfigInfo.Origin = "XML" Then
            Dim dt As DataTable = gMaestraDAL.GetNominaReciboNet(Year, Month, InvertConfigInfo.Origin)
            If dt.Columns.Count > 3 Then
              GImportNomina.GetRecibos(dt, True)
            End If
            dt.Dispose()

          Else
            ' Called before counting and again after each migrated page, so every page is
            ' validated after a fresh TruncateBooks call.
            GImportNomina.TruncateBooks()
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Obteniendo Conteo Rápido", .MssgDet = "Este proceso puede demorar unos segundos..."})
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = "Obteniendo Conteo Rápido"})

            ' Each returned row carries a FECHAPAGO pay date and a FILAS count that drive the loop
            ' below.
            Dim dtCountEmp As DataTable = gMaestraDAL.GetCountNominaPerDiaByModulo(Year, Month, Day, VersionCFDI, InvertConfigInfo.Origin, Project)

            ' A missing or empty count table ends the run with NO_DATA and a zero progress
            ' position; no FIN event is raised on this path.
            If dtCountEmp Is Nothing OrElse dtCountEmp.Rows.Count = 0 Then
              CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "NO_DATA", .BoolValue = InvertConfigInfo.ProcessAutomatic, .MssgGral = "No existe nómina a procesar", .MssgDet = "Cargando..."})
              CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ProcessOnRow", .IntValue = 0})

            Else

              Dim dt As New DataTable
              Dim Periodo As String = String.Empty

              ' Total rows across all pay dates, shown in messages, sent as IntValue of the
              ' validation Init events and passed as the total argument of totalesAcumulados.
              Dim Filas As Integer = dtCountEmp.Compute("SUM(FILAS)", String.Empty)
              Dim VECES_ITERACION As Integer = 0
              Dim FilasPeriodo As Integer = 0
              Dim FILAS_POR_ITERA As Integer = 0
              Dim RowsAcumuladas As Integer = 0
              Dim CountActualRows As Integer = 0

              CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Consultando Nómina", .MssgDet = String.Format("Cargando de {0} | Registros: {1}", InvertConfigInfo.TypeImport, Filas)})
              CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = String.Format("Consultando Nómina | Registros: {0}", Filas)})

              ' Rows can exist whose FILAS sum to zero; that case reports NO_DATA without opening
              ' the system connection.
              If Filas = 0 Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "NO_DATA", .BoolValue = InvertConfigInfo.ProcessAutomatic, .MssgGral = "No existe nómina a procesar", .MssgDet = "Cargando..."})

              Else

                ' A single system connection and command serve every SP_PROCESSMIGRATE call in the
                ' loop, each with a 9999-second timeout.
                Using SqlConnection As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                SqlConnection.Open()
                Using Command As SqlClient.SqlCommand = SqlConnection.CreateCommand()
                Command.CommandTimeout = 9999

                For Each nomina As DataRow In dtCountEmp.Rows
                  FilasPeriodo = Integer.Parse(nomina("FILAS"))
                  ' Date.Parse uses the current culture; Periodo only feeds progress text, while
                  ' the page queries parse FECHAPAGO again.
                  Dim fecha As Date = Date.Parse(nomina("FECHAPAGO"))
                  Periodo = fecha.ToString("yyyy-MM-dd")

                  ' Paging is chosen per date: FilasPeriodo 2500 with rowsPerPage 1000 gives
                  ' ceil(2500/1000) = 3 pages.
                  If FilasPeriodo > rowsPerPage Then

                    If rowsPerPage <= 0 Then
                      rowsPerPage = 0
                    Else
                      VECES_ITERACION = Math.Ceiling(FilasPeriodo / Math.Max(rowsPerPage, 1))
                    End If

                    For ITERA As Integer = 1 To VECES_ITERACION

                      ' Pages start at (ITERA-1)*rowsPerPage and count rowsPerPage rows, except
                      ' the last, which takes the remainder: for 2500 rows and 1000 per page the
                      ' starts are 0, 1000, 2000 with sizes 1000, 1000, 500, and RowsAcumuladas
                      ' grows by those sizes.
                      FILAS_POR_ITERA = ITERA * rowsPerPage
                      CountActualRows = (ITERA - 1) * rowsPerPage
                      FILAS_POR_ITERA = IIf(FILAS_POR_ITERA > FilasPeriodo, FilasPeriodo - (CountActualRows), rowsPerPage)
                      RowsAcumuladas = RowsAcumuladas + FILAS_POR_ITERA

                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Init", .IntValue = 0, .MssgGral = "Consultando Nómina", .MssgDet = $"{Periodo} | Página {ITERA}/{VECES_ITERACION} con {FILAS_POR_ITERA} registros"})
                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .IntValue = 0, .MssgGral = $"Consultando Nómina | {Periodo} | Página {ITERA}/{VECES_ITERACION} | {FILAS_POR_ITERA} registros"})

                      ' CountActualRows and rowsPerPage are passed on every page, including the
                      ' last; FILAS_POR_ITERA only feeds messages and the progress counter.
                      dt = gMaestraDAL.GetNominaAltoVolumenByModulo(CountActualRows, rowsPerPage, Date.Parse(nomina("FECHAPAGO").ToString), VersionCFDI, InvertConfigInfo.Origin, Project)

                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Process", .IntValue = 1})
                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Init", .IntValue = Filas, .MssgGral = "Validando e Importando Nómina", .MssgDet = $"{Periodo} | Página {ITERA}/{VECES_ITERACION} con {FILAS_POR_ITERA} registros"})
                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .IntValue = Filas, .MssgGral = $"Validando e Importando Nómina | {Periodo} | Página {ITERA}/{VECES_ITERACION} | {FILAS_POR_ITERA} registros"})

                      ' Validation runs on a pool thread, but Wait blocks until it finishes, so
                      ' pages are handled strictly one after another and dt is not replaced while
                      ' still in use. A failure inside the task is rethrown as it was
                      ' raised.
                      Task.Factory.StartNew(Sub()
                                              GImportNomina.GetRecibosValidateAndImport(dt)
                                            End Sub).GetAwaiter().GetResult()

                      ' RowsAcumuladas is a running position over all dates, so progress keeps
                      ' growing across pay dates instead of restarting.
                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ProcessOnRow", .IntValue = RowsAcumuladas})
                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = $"Migrando Nómina | {Periodo} | Página {ITERA}/{VECES_ITERACION} | {FILAS_POR_ITERA} registros"})
                      CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Migrando Nómina", .MssgDet = String.Format("{0} | {1} registros", Periodo, FilasPeriodo)})

                      ' Totals are read before the migration runs; the returned counts become the
                      ' carried values for the next page, so oldEmployes and oldReceipt hold the
                      ' sum over every page so far.
                      totalesAcumulados(LineasImportadas, CountNum, True, Filas, oldEmployes, oldReceipt)
                      oldEmployes = LineasImportadas
                      oldReceipt = CountNum

                      ' Order matters: migrate the validated page, then TruncateBooks, before the
                      ' next page is loaded into the same GImportNomina.
                      Command.CommandText = "EXEC SP_PROCESSMIGRATE"
                      Command.ExecuteNonQuery()
                      GImportNomina.TruncateBooks()
                    Next

                  Else

                    ' A date that fits in one page adds all its rows to the progress position at
                    ' once.
                    RowsAcumuladas = RowsAcumuladas + FilasPeriodo

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Init", .IntValue = 0, .MssgGral = "Consultando Nómina", .MssgDet = $"{Periodo} | {FilasPeriodo} registros"})
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .IntValue = 0, .MssgGral = $"Consultando Nómina {Periodo} | {FilasPeriodo} registros"})

                    ' Starting at 0 with rowsPerPage covers the whole date because FilasPeriodo
                    ' does not exceed rowsPerPage here.
                    dt = gMaestraDAL.GetNominaAltoVolumenByModulo(0, rowsPerPage, Date.Parse(nomina("FECHAPAGO").ToString), VersionCFDI, InvertConfigInfo.Origin, Project)

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Process", .IntValue = 1})
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Init", .IntValue = Filas, .MssgGral = "Validando e Importando Nómina", .MssgDet = $"{Periodo} | {FilasPeriodo} registros"})
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .IntValue = Filas, .MssgGral = $"Validando e Importando Nómina | {Periodo} | {FilasPeriodo} registros"})

                    Task.Factory.StartNew(Sub()
                                            GImportNomina.GetRecibosValidateAndImport(dt)
                                          End Sub).GetAwaiter().GetResult()

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ProcessOnRow", .IntValue = RowsAcumuladas})
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .MssgGral = $"Migrando Nómina | {Periodo} | {FilasPeriodo} registros"})

                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Migrando Nómina", .MssgDet = $"{Periodo} | {FilasPeriodo} registros"})

                    ' Same carry-over of totals and same migrate-then-TruncateBooks order as the
                    ' paged branch.
                    totalesAcumulados(LineasImportadas, CountNum, True, Filas, oldEmployes, oldReceipt)
                    oldEmployes = LineasImportadas
                    oldReceipt = CountNum

                    Command.CommandText = "EXEC SP_PROCESSMIGRATE"
                    Command.ExecuteNonQuery()
                    GImportNomina.TruncateBooks()
                  End If
                  ' Releases the table last fetched for this pay date before the next row of
                  ' dtCountEmp is handled.
                  GImportNomina.DestroyDatatable(dt)
                Next

                Project = String.Empty
                dtCountEmp.Dispose()
                Command.Dispose()
                SqlConnection.Close()
                End Using
                End Using
                ' Raised only after every pay date has been migrated and the connection released.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = InvertConfigInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
              End If
            End If
          End If
        End If
      Catch ex As Exception
        ' Every failure is appended to the log file under the current directory before it is
        ' reported.
        Call CLS_EventLog.AppendToLogFile($"initGetReceipt: error: {ex.Message} {ex.StackTrace}", Path.Combine(Environment.CurrentDirectory, "logs\f"))
        ' Automatic runs rethrow with only the message, so the caller sees the failure;
        ' interactive runs get an ERROR event and the method returns normally.
        If InvertConfigInfo.ProcessAutomatic Then
          Throw New Exception(String.Format("InitGetReceipt:{0}", ex.Message))

        Else
          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End If

      End Try
    End Sub

    ''' <summary>
    ''' The ByRef outputs receive the staging totals plus Old_Empleados and Old_Recibos. The local
    ''' InvertConfigInfo hides the field, so BoolValue reads the field's ProcessAutomatic through Me.
    ''' </summary>
    Sub totalesAcumulados(ByRef emplados1 As Integer, ByRef Recibos1 As Integer, ByVal TypeReporte As Boolean, ByVal total As Integer, ByVal Old_Empleados As Integer, ByVal Old_Recibos As Integer)
      Dim InvertConfigInfo As New CLS_InvertConfig_INFO
      Dim importNominaDal As New CLS_ImportINomina_DAL
      Try
        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CHECKDATA", .MssgGral = "Verificando datos", .MssgDet = "....."})
        ' Sent as TableValue of the LOADDATA event alongside the running totals.
        Dim dtTotalesPrevio As DataTable = importNominaDal.GetSummaryDetails(TypeReporte)

        ' Index 0 is read as the employee total and index 1 as the receipt total; a list with
        ' fewer than two entries throws, is reported as an ERROR event, and leaves the ByRef
        ' outputs unchanged.
        Dim DictionaryList As List(Of DictionaryEntry) = importNominaDal.GetTotals()
        Dim TotalEmpleado As Integer = DictionaryList(0).Value
        Dim TotalRecibo As Integer = DictionaryList(1).Value

        ' Example: this page yields 800 employees and the carried value is 1000, so 1800 is sent
        ' and returned.
        Dim totalEmpleadoConteo As Integer = TotalEmpleado + Old_Empleados
        Dim totalRecibosConteo As Integer = TotalRecibo + Old_Recibos
        DictionaryList(0) = New DictionaryEntry("Empleado", totalEmpleadoConteo)
        DictionaryList(1) = New DictionaryEntry("Recibos", totalRecibosConteo)
        emplados1 = DictionaryList(0).Value
        Recibos1 = DictionaryList(1).Value

        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = dtTotalesPrevio, .DictionaryList = DictionaryList, .BoolValue = Me.InvertConfigInfo.ProcessAutomatic})

      Catch ex As Exception
        ' Failures here do not stop the import; the caller goes on with the previous totals.
        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})

      End Try
    End Sub

    ''' <summary>
    ''' Repeats GetReceipt2 with identical arguments, importing each table with more than three
    ''' columns, until a pass returns no rows; only the first imported table gets True as the second
    ''' argument.
    ''' </summary>
    Public Sub InitGetReceipt2(ByVal Year As Integer, ByVal Month As String, Optional ByVal _Process As Boolean = False)
      Try
        Dim server As String = CONFIG.DbSystem.ToString
        If InvertConfigInfo.IdProject > 0 Then
          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
          Dim Project As String = VerifySelectProject(InvertConfigInfo.IdProject)

          Dim NumberRepeat As Integer = 1
          Dim Pagination As Integer = 0
          Do While NumberRepeat > 0
            Dim dt As DataTable = gMaestraDAL.GetReceipt2(Year, Month, InvertConfigInfo.Origin, Project, server, _Process)

            Dim n As New CLS_ImportNomiva_BAL
            n.CallBack = CallBack
            If dt.Columns.Count > 3 Then
              Dim boolcolums As Boolean = True
              If Pagination > 0 Then
                boolcolums = False
              End If
              n.GetRecibos(dt, boolcolums)
              Pagination = Pagination + 1
            End If

            ' NumberRepeat holds the row count of the last pass and serves only as the loop
            ' condition.
            If dt.Rows.Count = 0 Then
              NumberRepeat = 0
            Else
              NumberRepeat = dt.Rows.Count
            End If
            dt.Dispose()
          Loop
          Project = String.Empty
        End If

      Catch ex As Exception
        ' Same error policy as InitGetReceipt, but nothing is written to the log file.
        If InvertConfigInfo.ProcessAutomatic Then
          Throw New Exception(String.Format("InitGetReceipt:{0}", ex.Message))

        Else
          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Reads receipts directly from the project database: a block key whose description contains
    ''' the year and month is looked up in DBCONF_BLOQ, then every row of the DBENC table named
    ''' after that key is fetched and imported if it has more than three columns.
    ''' </summary>
    Public Sub InitGetReceiptBACK(ByVal Year As Integer, ByVal Month As String, Optional ByVal _Process As Boolean = False)

      Try

        If InvertConfigInfo.IdProject > 0 Then
          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
          Dim Project As String = VerifySelectProject(InvertConfigInfo.IdProject)
          Dim Mes As String = Month
          ' Month is a string compared numerically, so a value below 10 gains a leading zero and
          ' the pattern is the year followed by a two-digit month; a non-numeric Month throws
          ' here.
          If Month < 10 Then Mes = "0" & Month

          Dim SqlDatatable As New StringBuilder

          SqlDatatable.AppendLine(String.Format("SELECT TOP 1 CVE_BLOQ FROM DBCONF_BLOQ WHERE DES_BLOQ LIKE '%{0}{1}%'", Year, Mes))
          Dim Bloqueo As DataTable
          Bloqueo = SqlHelper.ExecuteDatatable(SqlDatatable.ToString, Project, 9999)
          SqlDatatable.Clear()

          SqlDatatable.AppendLine("SELECT ")
          SqlDatatable.AppendLine(" NUM_DOC, ")
          SqlDatatable.AppendLine("UUID AS NAME, ")
          SqlDatatable.AppendLine("CFDXML AS XML, ")
          ' CANCELADO is 0 only when IsCancelledSAT equals '0'; any other value, NULL included,
          ' gives 1.
          SqlDatatable.AppendLine("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO, ")
          SqlDatatable.AppendLine("CANCELLEDONSAT AS FECHACANCELADO ")
          ' If no block row matched, Rows(0) throws and the run ends through the error handler.
          SqlDatatable.AppendLine(String.Format("FROM DBENC{0}", Bloqueo.Rows(0)(0)))

          Dim dt As DataTable = SqlHelper.ExecuteDatatable(SqlDatatable.ToString, Project, 9999)
          Project = String.Empty

          Dim n As New CLS_ImportNomiva_BAL
          n.CallBack = CallBack
          If dt.Columns.Count > 3 Then
            n.GetRecibos(dt, True)
          End If

          dt.Dispose()

        End If

      Catch ex As Exception
        If InvertConfigInfo.ProcessAutomatic Then
          Throw New Exception(String.Format("InitGetReceipt:{0}", ex.Message))

        Else
          CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Resolves a project to a connection string: the local project list is tried first, then the
    ''' license web service; the string is returned only when SqlHelper confirms a connection,
    ''' otherwise Nothing.
    ''' </summary>
    Public Function VerifySelectProject(ByVal ProjectId As Integer) As String

      Try
        Dim _SelectdSysProject As CLS_ProjectInfo
        Dim _GetProject As New CLS_Project

        _SelectdSysProject = _GetProject.GetProjectFromSys(ProjectId)

        If _SelectdSysProject Is Nothing Then

          ' Verify from the webservice
          Using service As New LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.Service()

            ' The SOAP header credentials pass through CLS_Encryption.Encrypt before the call.
            service.AuthSoapHdValue = New LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.AuthSoapHd()
            service.AuthSoapHdValue.UserName = LORVAVEX.EVRERA.BusinessLayer.CLS_Encryption.Encrypt("licenseuser")
            service.AuthSoapHdValue.Password = LORVAVEX.EVRERA.BusinessLayer.CLS_Encryption.Encrypt("YOUR_LICENSE_SERVICE_PASSWORD")

            Dim objInfoprojwebservice As LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService.CLS_ProjectInfo = service.GetProject(Convert.ToInt32(ProjectId))

            If objInfoprojwebservice Is Nothing Then
              ' A project unknown to both sources raises an error, which the outer handler rewraps
              ' with the method name.
              Throw New Exception(String.Format("No fue posible encontrar al proyecto [{0}] especificado en el Projects.sys", ProjectId))
            Else
              _SelectdSysProject = New CLS_ProjectInfo
              _SelectdSysProject.EbookServer = objInfoprojwebservice.EbookServer
              _SelectdSysProject.EbookUser = objInfoprojwebservice.EbookUser
              _SelectdSysProject.EbookDatabase = objInfoprojwebservice.EbookDatabase
              _SelectdSysProject.EbookPassword = objInfoprojwebservice.EbookPassword
              ' Fields not copied from the service keep their defaults; IdSerial is set to 0
              ' explicitly.
              _SelectdSysProject.IdSerial = 0
              _SelectdSysProject.Id = objInfoprojwebservice.Id
              _SelectdSysProject.LicenseObjectId = objInfoprojwebservice.LicenseObjectId
              _SelectdSysProject.LicenseSerial = objInfoprojwebservice.SerialKey
            End If
          End Using

        End If

        Dim StringConnection As String = String.Empty
        ' With no database name the string stays empty and is still passed to
        ' VerifyDatabaseConnection, whose result decides between it and Nothing.
        If Not String.IsNullOrEmpty(_SelectdSysProject.EbookDatabase) Then
          StringConnection = String.Format("server={0};uid={1};pwd={2};database={3}",
                                           _SelectdSysProject.EbookServer, _SelectdSysProject.EbookUser,
                                           _SelectdSysProject.EbookPassword, _SelectdSysProject.EbookDatabase)
        End If

        If SqlHelper.VerifyDatabaseConnection(StringConnection) Then
          Return StringConnection
        Else
          Return Nothing
        End If

      Catch ex As Exception
        Throw New Exception(String.Format("VerifySelectProject:{0}", ex.Message))
      End Try

    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object; idproyecto is converted to Integer when
    ''' passed to VerifySelectProject, and a local data-layer instance shadows the field.
    ''' </summary>
    Function Satelites(ByVal idproyecto As String)
      Dim gMaestraDAL As New CLS_gMaestra_DAL
      Dim a = gMaestraDAL.Satelites(VerifySelectProject(idproyecto))
      Return a
    End Function
  End Class
End Namespace
