Imports System.IO
Imports InvertNomina.Classes
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.ESPIRIT.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Xunit

''' <summary>012 InvertNomina: the menu's options and what its screens show, on the SQL Server stand-in.</summary>
<Collection("SqlServer")>
Public Class Part012Tests
    Implements IClassFixture(Of DisplayFixture)

    ''' <summary>
    ''' Key 60 starts the capture program from the working folder with the user, the password and
    ''' the code (here a script of that name that writes down its arguments).
    ''' </summary>
    <Fact>
    Public Sub AKeyStartsItsProgramWithUserPasswordAndCode()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "Part012-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim program As String = Path.Combine(folder, "CAPTURAS_INVERT.exe")
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$@"" > args.tmp && mv args.tmp args.txt" & vbLf)
        Process.Start("chmod", "+x " & program).WaitForExit()
        Dim previous As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = folder
            LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = New CLS_USUARIO With {.Login = "user", .Password = "password"}
            Call New CLS_MenuOption("60").PerformOption()
            Dim args As String = Path.Combine(folder, "args.txt")
            Dim until As Date = Date.Now.AddSeconds(20)
            Do Until File.Exists(args) OrElse Date.Now > until
                Threading.Thread.Sleep(100)
            Loop
            Assert.Equal("user password 60", File.ReadAllText(args).Trim())
        Finally
            Environment.CurrentDirectory = previous
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>The accumulations screen (AAH): the worker typed in, then its monthly totals per concept.</summary>
    <Fact>
    Public Sub AWorkersMonthlyTotalsComeWithItsData()
        Dim trabajador As DataRow = New CLS_ABCTrabajadoresBAL().GetTrabDataBasic("1001").Rows.Cast(Of DataRow).Single()
        Assert.Equal("EMPRESA DEMO SA DE CV", CStr(trabajador("txt204")))
        Assert.Equal("ADMINISTRACION", CStr(trabajador("txt2")))

        Dim meses As DataTable = New CLS_AcumuladosMensualBAL().GetAcum("1001", CStr(trabajador("cve340")), "2024", "INVERT")
        Dim isr As DataRow = meses.Select("CLAVE_CONCEPTO = '51'").Single()
        Assert.Equal("ISR", CStr(isr("txt79")))
        Assert.Equal(512.4D, CDec(isr("Enero")))
        Assert.Empty(New CLS_AcumuladosMensualBAL().GetAcum("1001", "01", "2023", "INVERT").Rows)
    End Sub

    ''' <summary>
    ''' The accumulations screen's reconciliation: the month's accumulated amount of each concept
    ''' against the company's imported receipts of the worker, a cancelled one left out; their sum is a
    ''' decimal to the cent, as SQL Server sums a NUMERIC column (256.10 + 256.30 in floating point is 512.4000000000001).
    ''' </summary>
    <Fact>
    Public Sub TheReconciliationChecksTheAccumulatedAmountsAgainstTheImportedReceipts()
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        SqlHelper.ExecuteNonQuery("INSERT INTO ReciboNomina_INV (NUM_DOC, EmisorRFC, Cancelado) VALUES (9111, 'EDE010101AAA', 0), (9112, 'EDE010101AAA', 1); " &
                                  "INSERT INTO ComplementoNomina_INV (NUM_DOC, IdReciboNomina, FechaPago, NumEmpleado) VALUES (9211, 9111, '2024-01-15', '1001'), (9212, 9112, '2024-01-31', '1001'); " &
                                  "INSERT INTO DeduccionesNomina_INV (NUM_DOC, IdComplementoNomina, Clave, Importe) VALUES (9411, 9211, '51', 256.10), (9412, 9212, '51', 99), (9413, 9211, '51', 256.30)", cn)
        Try
            Dim enero As DataTable = New CLS_AcumuladosMensualBAL().GetAcumConciliacion("1001", "2024", "Enero", "INVERT", "01")
            Dim isr As DataRow = enero.Select("CLAVE_CONCEPTO = '51'").Single()
            Assert.Equal({512.4D, 512.4D, 1D}, {CDec(isr("ImportePagado")), Assert.IsType(Of Decimal)(isr("Comprobacion")), CDec(isr("verificacion"))})
            Assert.Equal(0, CInt(enero.Select("CLAVE_CONCEPTO = 'DIAS'").Single()("verificacion")))
        Finally
            SqlHelper.ExecuteNonQuery("DELETE FROM ReciboNomina_INV WHERE NUM_DOC IN (9111, 9112); DELETE FROM ComplementoNomina_INV WHERE NUM_DOC IN (9211, 9212); " &
                                      "DELETE FROM DeduccionesNomina_INV WHERE NUM_DOC IN (9411, 9412, 9413)", cn)
        End Try
    End Sub

    ''' <summary>The accumulations and their reconciliation show each concept's SAT key as 51 keeps it (REFERENCIA_SAT), not its state.</summary>
    <Fact>
    Public Sub TheReconciliationShowsTheConceptsSATKey()
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        SqlHelper.ExecuteNonQuery("INSERT INTO dbCONCEPTOS_CONFIG (CLAVE_CONCEPTO, REFERENCIA_SAT) VALUES ('51', '002')", cn)
        Try
            Assert.Equal("002", CStr(New CLS_AcumuladosMensualBAL().GetAcum("1001", "01", "2024", "INVERT").Select("CLAVE_CONCEPTO = '51'").Single()("clave_sat")))
            Dim anual As DataTable = New CLS_AcumuladosAnualBAL().GetAcumConciliacionAnual(Nothing, "2024", "INVERT", "01")
            Assert.Equal({"002"}, anual.Select("CLAVE_CONCEPTO = '51'").Select(Function(r) CStr(r("clave_sat"))).Distinct().ToArray())
        Finally
            SqlHelper.ExecuteNonQuery("DELETE FROM dbCONCEPTOS_CONFIG WHERE CLAVE_CONCEPTO = '51'", cn)
        End Try
    End Sub

    ''' <summary>
    ''' The monthly summary (AAN, xINC220010): the company's imported receipts of the year by month,
    ''' under the year's rules (7 the perceptions, 8 the deductions, by regime); a cancelled receipt
    ''' and another company's stay out.
    ''' </summary>
    <Fact>
    Public Sub TheMonthlySummaryTotalsTheImportedReceiptsByMonth()
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        SqlHelper.ExecuteNonQuery("INSERT INTO ReglasConceptosVisor (CLAVE, CONDICION, Periodo, TipoRegimen) VALUES ('7', '001,005', 2025, '02'), ('8', '002', 2025, '02'); " &
                                  "INSERT INTO ReciboNomina_INV (NUM_DOC, EmisorRFC, Cancelado) VALUES (9101, 'RFC012', 0), (9102, 'RFC012', 0), (9103, 'RFC012', 1), (9104, 'OTRO', 0); " &
                                  "INSERT INTO ComplementoNomina_INV (NUM_DOC, IdReciboNomina, FechaPago, TipoRegimen) VALUES " &
                                  "(9201, 9101, '2025-01-15', '02'), (9202, 9102, '2025-02-15', '02'), (9203, 9103, '2025-01-31', '02'), (9204, 9104, '2025-01-15', '02'); " &
                                  "INSERT INTO PercepcionesNomina_INV (NUM_DOC, IdComplementoNomina, TipoPercepcion, ImporteGravado, ImporteExento) VALUES " &
                                  "(9301, 9201, '001', 1000, 0), (9302, 9201, '005', 0, 100), (9303, 9202, '001', 2000, 0), (9304, 9203, '001', 5000, 0), (9305, 9204, '001', 7000, 0); " &
                                  "INSERT INTO DeduccionesNomina_INV (NUM_DOC, IdComplementoNomina, TipoDeduccion, Importe) VALUES (9401, 9201, '002', 150), (9402, 9202, '002', 300)", cn)
        Dim callBack As New CLS_BackgroundCallBack
        Dim steps As New List(Of String)
        Dim meses As DataTable = Nothing
        AddHandler callBack.GralCallBack, Sub(sender, e)
                                              steps.Add(e.Response.StepCustom & e.Response.MssgError)
                                              If e.Response.StepCustom = "LOADDATA" Then meses = CType(e.Response.Obj, DataTable)
                                          End Sub

        Try
            Call New CLS_VisorSatNomina_BAL().GetTotalNominaMesual(callBack, "RFC012", 2025)
        Finally
            SqlHelper.ExecuteNonQuery("DELETE FROM ReglasConceptosVisor; DELETE FROM ReciboNomina_INV WHERE NUM_DOC BETWEEN 9101 AND 9104; DELETE FROM ComplementoNomina_INV WHERE NUM_DOC BETWEEN 9201 AND 9204; " &
                                      "DELETE FROM PercepcionesNomina_INV WHERE NUM_DOC BETWEEN 9301 AND 9305; DELETE FROM DeduccionesNomina_INV WHERE NUM_DOC BETWEEN 9401 AND 9402", cn)
        End Try

        Assert.Equal("INIT|LOADDATA|FINISHED", String.Join("|", steps))
        Assert.Equal({1, 2}, meses.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("IdMes"))).ToArray())
        Assert.Equal({1100D, 100D, 150D}, {CDec(meses.Rows(0)("TotalNomina")), CDec(meses.Rows(0)("TotalExento")), CDec(meses.Rows(0)("TotalISR"))})
        Assert.Equal(2000D, CDec(meses.Rows(1)("TotalNomina")))
    End Sub
    ''' <summary>
    ''' The viewer's rules 4 and 8 of 2025, their keys numbers as a sheet's cells give them (AEC), and the
    ''' company's receipts of January and February 2025.
    ''' </summary>
    Private Shared Sub RecibosDelVisor(ByVal cn As String)
        Using conexion As New SqlClient.SqlConnection(cn)
            conexion.Open()
            For Each regla In {Tuple.Create(4.0R, "001", "Percepciones"), Tuple.Create(8.0R, "002", "ISR")}
                Dim cm As New SqlClient.SqlCommand("INSERT INTO ReglasConceptosVisor (CLAVE, CONDICION, Periodo, TipoRegimen, Concepto) VALUES (@CLAVE, @CONDICION, 2025, '02', @CONCEPTO)", conexion)
                cm.Parameters.AddWithValue("@CLAVE", regla.Item1)
                cm.Parameters.AddWithValue("@CONDICION", regla.Item2)
                cm.Parameters.AddWithValue("@CONCEPTO", regla.Item3)
                cm.ExecuteNonQuery()
            Next
        End Using
        SqlHelper.ExecuteNonQuery("INSERT INTO ReciboNomina_INV (NUM_DOC, EmisorRFC, Cancelado) VALUES (9501, 'EDE010101AAA', 0), (9502, 'EDE010101AAA', 0); " &
                                  "INSERT INTO ComplementoNomina_INV (NUM_DOC, IdReciboNomina, FechaPago, TipoRegimen) VALUES (9601, 9501, '2025-01-15', '02'), (9602, 9502, '2025-02-15', '02'); " &
                                  "INSERT INTO PercepcionesNomina_INV (NUM_DOC, IdComplementoNomina, TipoPercepcion, ImporteGravado, ImporteExento) VALUES (9701, 9601, '001', 1000, 100), (9702, 9602, '001', 500, 0); " &
                                  "INSERT INTO DeduccionesNomina_INV (NUM_DOC, IdComplementoNomina, TipoDeduccion, Clave, Concepto, Importe) VALUES (9801, 9601, '002', 'D001', 'ISR', 150)", cn)
    End Sub

    Private Shared Sub BorraRecibosDelVisor(ByVal cn As String)
        SqlHelper.ExecuteNonQuery("DELETE FROM ReglasConceptosVisor; DELETE FROM DetalleVisorNomina WHERE Periodo = 2025; DELETE FROM ReciboNomina_INV WHERE NUM_DOC IN (9501, 9502); " &
                                  "DELETE FROM ComplementoNomina_INV WHERE NUM_DOC IN (9601, 9602); DELETE FROM PercepcionesNomina_INV WHERE NUM_DOC IN (9701, 9702); DELETE FROM DeduccionesNomina_INV WHERE NUM_DOC = 9801", cn)
    End Sub

    ''' <summary>
    ''' Two queries in a row on one screen (AAK: Calcular shows the perceptions, then the deductions are
    ''' chosen): the second shows under its own columns, not under the first one's.
    ''' </summary>
    <Fact>
    Public Sub ASecondQueryShowsUnderItsOwnColumns()
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        Dim campo As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        RecibosDelVisor(cn)
        Try
            Using F As New InvertNomina.Forms.xINC190010
                Dim columnas = Function() String.Join(",", CType(CType(F.GetType().GetField("Grid", campo).GetValue(F), GridControl).MainView, GridView).Columns.Select(Function(c) c.FieldName))
                Part010ReportTests.Mensajes(Sub()
                                          F.Show()
                                          CType(F.GetType().GetField("Year", campo).GetValue(F), TextEdit).Text = "2025"
                                          CType(F.GetType().GetProperty("RibbonControl", campo).GetValue(F), DevExpress.XtraBars.Ribbon.RibbonControl).Items.OfType(Of BarButtonItem).Single(Function(b) b.Caption = "Calcular").PerformClick()
                                      End Sub, Pantalla:=F)
                Assert.Equal("FechaPago,TipoRegimen,ImporteExento,ImporteGravado", columnas())
                CType(F.GetType().GetProperty("Result", campo).GetValue(F), ComboBoxEdit).SelectedIndex = 1
                Assert.Equal("FechaPago,TipoRegimen,Clave,TipoDeduccion,Importe,Concepto", columnas())
            End Using
        Finally
            BorraRecibosDelVisor(cn)
        End Try
    End Sub

    ''' <summary>
    ''' Calcular Visor SAT (AAK) keeps the company's ruled totals of the year, once however often it
    ''' runs, as the payroll side that the viewer's general report (AAL) shows.
    ''' </summary>
    <Fact>
    Public Sub TheViewersGeneralReportShowsItsCalculation()
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        RecibosDelVisor(cn)
        Try
            Call New CLS_VisorSatNomina_BAL().CalculaVisor("EDE010101AAA", 2025)
            Call New CLS_VisorSatNomina_BAL().CalculaVisor("EDE010101AAA", 2025)
            Dim reporte As DataTable = New InvertNominaCore.DataLayer.CLS_VisorSatNomina_DAL().GetData("EDE010101AAA", 2025)
            Assert.Equal({"4:Percepciones:1600:1100:500", "8:ISR:150:150:0"},
                         reporte.Rows.Cast(Of DataRow).Select(Function(r) String.Format("{0}:{1}:{2:0.##}:{3:0.##}:{4:0.##}", r("Clave"), r("Concepto"), r("Total"), r("Enero"), r("Febrero"))).OrderBy(Function(x) x).ToArray())
        Finally
            BorraRecibosDelVisor(cn)
        End Try
    End Sub

    ''' <summary>
    ''' The import monitor (AAB 1, xINC300010) with the XML origin: a run stages the folder's receipts and
    ''' logs itself done.
    ''' </summary>
    <Fact>
    Public Sub AnXMLImportRunIsLoggedDone()
        CorridaXML(Sub(F) Part010ReportTests.Mensajes(Sub()
                                                          F.Show()
                                                          F.InitData()
                                                      End Sub, Pantalla:=F))
    End Sub

    ''' <summary>
    ''' The monitor closed by its close box (ShowDialog, not disposed, its handle gone) keeps its timer, as on .NET: the
    ''' run it starts then reports on its own thread and ends done, throwing nothing that would end the menu.
    ''' </summary>
    <Fact>
    Public Sub AClosedMonitorsNextRunEndsDone()
        CorridaXML(Sub(F)
                       AddHandler F.Shown, Sub() F.Close()
                       F.ShowDialog()
                       Dim fallo As Exception = Nothing
                       Dim corrida As New Threading.Thread(Sub()
                                                               Try
                                                                   F.InitData()
                                                               Catch ex As Exception
                                                                   fallo = ex
                                                               End Try
                                                           End Sub) With {.IsBackground = True}
                       corrida.Start()
                       Assert.True(corrida.Join(60000))
                       Assert.Null(fallo)
                   End Sub)
    End Sub

    ''' <summary>
    ''' The monitor (AAB 1) with the ledger's origin, its latest log entry last year's December, cancelled: the run takes
    ''' that month again and logs it done, in whatever month of this year it runs.
    ''' </summary>
    <Fact>
    Public Sub LastYearsDecemberIsImportedAgainThisYear()
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        Part007Tests.LibroMaestro({Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper})
        LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        SqlHelper.ExecuteNonQuery("UPDATE dbINVERTCONFIG SET ProcessAutomatic = 1", cn)
        SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO BitacoraImportacion (NUM_DOC, OrigenDato, IdProyecto, anio, Meses, TipoImportacion, Estatus) VALUES (9901, 'AUDITANET', 1, {0}, 12, 'CI', 'Proceso cancelado por el usuario')", Now.Year - 1), cn)
        Try
            Using F As New InvertNomina.Forms.xINC300010 With {.RowsPerPage = 1500}
                Part010ReportTests.Mensajes(Sub()
                                                F.Show()
                                                F.InitData()
                                            End Sub, Pantalla:=F)
            End Using
            Dim entrada As DataRow = SqlHelper.ExecuteDatatable("SELECT anio, Meses, Estatus FROM BitacoraImportacion WHERE NUM_DOC = 9901", cn).Rows(0)
            Assert.Equal({CStr(Now.Year - 1), "12", "OK"}, {CStr(entrada("anio")), CStr(entrada("Meses")), CStr(entrada("Estatus"))})
        Finally
            File.Delete(LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project.FileName)
            SqlHelper.ExecuteNonQuery("DELETE FROM dbINVERTCONFIG", cn)
            Dim dal As New InvertNominaCore.DataLayer.CLS_ImportINomina_DAL
            dal.TrucateBooks()
            dal.ReiniciarMonitor()
        End Try
    End Sub

    ''' <summary>Runs the monitor with the XML origin on a folder holding one receipt: the receipt is staged and the run logged OK.</summary>
    Private Shared Sub CorridaXML(ByVal Corre As Action(Of InvertNomina.Forms.xINC300010))
        Dim cn As String = [GLOBAL].CONFIG.SystemConnectionString
        Dim entrada As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "xml-" & Guid.NewGuid().ToString("N"))).FullName
        Dim salida As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lotes-" & Guid.NewGuid().ToString("N"))).FullName
        Dim uuid As String = Guid.NewGuid().ToString().ToUpper()
        File.WriteAllText(Path.Combine(entrada, "recibo.xml"), Part007Tests.Receipt(uuid))
        LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Call New CLS_InvertConfig_BAL().SaveConfig(New InvertNominaCore.EntityObjects.CLS_InvertConfig_INFO With {.Origin = "XML", .ProcessAutomatic = True, .InputPath = entrada, .OutputPath = salida})
        Try
            Using F As New InvertNomina.Forms.xINC300010
                Corre(F)
            End Using
            Assert.Equal(1, CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM ReciboNomina WHERE UUID = '{0}'", uuid), cn)))
            Assert.Equal("OK", CStr(SqlHelper.ExecuteScalar("SELECT Estatus FROM BitacoraImportacion WHERE NUM_DOC = (SELECT MAX(NUM_DOC) FROM BitacoraImportacion)", cn)))
        Finally
            Dim dal As New InvertNominaCore.DataLayer.CLS_ImportINomina_DAL
            dal.TrucateBooks()
            dal.ReiniciarMonitor()
            SqlHelper.ExecuteNonQuery("DELETE FROM dbINVERTCONFIG", cn)
            Directory.Delete(entrada, True)
            Directory.Delete(salida, True)
        End Try
    End Sub

    ''' <summary>
    ''' AABAV with parameters (xINC300011): Importar stages the month's payroll receipts of the configured project's
    ''' ledger, found by its book (gmaestraSAT), that the database's own ReciboNomina, named with the database, lacks.
    ''' </summary>
    <Fact>
    Public Sub AABAVImportsTheLedgersReceiptsOfTheMonth()
        Dim uuids As String() = {Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper}
        Dim campo As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Part007Tests.LibroMaestro(uuids)
        Try
            Using F As New InvertNomina.Forms.xINC300011
                Assert.Empty(Part010ReportTests.Mensajes(Sub()
                                                             F.Show()
                                                             CType(F.GetType().GetField("Year", campo).GetValue(F), TextEdit).Text = "2024"
                                                             CType(F.GetType().GetField("Month", campo).GetValue(F), ComboBoxEdit).SelectedIndex = 0
                                                             CType(F.GetType().GetProperty("RibbonControl", campo).GetValue(F), DevExpress.XtraBars.Ribbon.RibbonControl).Items.OfType(Of BarButtonItem).Single(Function(b) b.Caption = "Importar").PerformClick()
                                                         End Sub, Pantalla:=F))
            End Using
            Assert.Equal(2, CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM ReciboNomina WHERE UUID IN ('{0}', '{1}', '{2}')", uuids(0), uuids(1), uuids(2)), [GLOBAL].CONFIG.SystemConnectionString)))
        Finally
            File.Delete(LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project.FileName)
            SqlHelper.ExecuteNonQuery("DELETE FROM dbINVERTCONFIG", [GLOBAL].CONFIG.SystemConnectionString)
            Call New InvertNominaCore.DataLayer.CLS_ImportINomina_DAL().TrucateBooks()
        End Try
    End Sub

    ''' <summary>
    ''' AABAV without parameters (xINC120010): Importar migrates the ledger's receipts of the month date by date, and
    ''' its grid keeps what each date imported, its payment date a date, whole pesos on one date and cents on the next.
    ''' </summary>
    <Fact>
    Public Sub AABAVShowsTheReceiptsItImported()
        Dim uuids As String() = {Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper}
        Dim campo As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Part007Tests.LibroMaestro(uuids)
        SqlHelper.ExecuteNonQuery("UPDATE GMAESTRASAT SET XMLSAT = REPLACE(XMLSAT, 'TotalDeducciones=""1500.00""', 'TotalDeducciones=""1410.35""') WHERE NUM_DOC = 2", [GLOBAL].CONFIG.SystemConnectionString)
        Try
            Using F As New InvertNomina.Forms.xINC120010
                Assert.Empty(Part010ReportTests.Mensajes(Sub()
                                                             F.Show()
                                                             CType(F.GetType().GetField("Year", campo).GetValue(F), TextEdit).Text = "2024"
                                                             CType(F.GetType().GetField("Month", campo).GetValue(F), ComboBoxEdit).SelectedIndex = 0
                                                             CType(F.GetType().GetProperty("RibbonControl", campo).GetValue(F), DevExpress.XtraBars.Ribbon.RibbonControl).Items.OfType(Of BarButtonItem).Single(Function(b) b.Caption = "Importar").PerformClick()
                                                         End Sub, Pantalla:=F))
                Dim resumen As DataTable = CType(CType(F.GetType().GetField("Grid", campo).GetValue(F), GridControl).DataSource, DataTable)
                Assert.Equal({1500D, 1410.35D}, resumen.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("TotalDeducciones"))).ToArray())
                Assert.Equal(New Date(2024, 1, 15), Assert.IsType(Of Date)(resumen.Rows(0)("FechaPago")))
            End Using
        Finally
            File.Delete(LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project.FileName)
            SqlHelper.ExecuteNonQuery("DELETE FROM dbINVERTCONFIG", [GLOBAL].CONFIG.SystemConnectionString)
            Call New InvertNominaCore.DataLayer.CLS_ImportINomina_DAL().TrucateBooks()
        End Try
    End Sub

    ''' <summary>
    ''' The accumulations screen (xINC160010): a worker with no registration or reset date is looked up all the same,
    ''' and the monthly reconciliation shows the month box, so that another month can be chosen.
    ''' </summary>
    <Fact>
    Public Sub AWorkerWithNoDatesIsLookedUpAndTheReconciliationOffersTheMonth()
        LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        SqlHelper.ExecuteNonQuery("UPDATE dbENC77 SET fha90 = NULL, fha569 = NULL WHERE cve107 = '1001'", [GLOBAL].CONFIG.SystemConnectionString)
        Try
            Using F As New InvertNomina.Forms.xINC160010
                Assert.Empty(Part010ReportTests.Mensajes(Sub()
                                                             F.Show()
                                                             Part010ReportTests.Control(Of TextEdit)(F, "TextEdit1NumEmpleado").Text = "1001"
                                                             F.GetType().GetMethod("TextEdit1NumEmpleado_Leave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {Nothing, EventArgs.Empty})
                                                             Part010ReportTests.Control(Of RadioGroup)(F, "RadioGroupType").SelectedIndex = 3
                                                         End Sub, Pantalla:=F))
                Assert.Equal({"JUAN PEREZ LOPEZ", "", ""}, {Part010ReportTests.Control(Of TextEdit)(F, "TextEditName").Text, Part010ReportTests.Control(Of TextEdit)(F, "TextEditDateInit").Text, Part010ReportTests.Control(Of TextEdit)(F, "TextEditDateReset").Text})
                Assert.True(Part010ReportTests.Control(Of ComboBoxEdit)(F, "ComboBoxMes").Visible)
            End Using
        Finally
            SqlHelper.ExecuteNonQuery("UPDATE dbENC77 SET fha90 = '2020-03-01 00:00:00', fha569 = '2020-03-01 00:00:00' WHERE cve107 = '1001'", [GLOBAL].CONFIG.SystemConnectionString)
        End Try
    End Sub
End Class
