' Tests the import of stamped payroll receipts. Receipt builds a CFDI payroll XML, Import writes
' receipts as files into a temp folder and runs CLS_ImportNomiva_BAL over it, and
' ExectStoredMigration then moves them into the _INV tables, which the tests read with Scalar.
' Progress arrives as CLS_BackgroundCallBack events collected in Steps, so tests look for steps
' such as FINISHED, FIN and ERROR. Further tests cover monthly receipt lists, the group catalog,
' import from the GMAESTRASAT ledger through a project file, and the installer that writes books,
' reports and menu options.
Imports System.IO
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.CHK_NET.EntityObjects
Imports Xunit

''' <summary>
''' 007 InvertNominaCore and 006 InvertNominaCore.BusinessLayer: the import of payroll receipts, their
''' queries, the groups, the master ledger and the installer, through the SQL Server stand-in.
''' </summary>
<Collection("SqlServer")>
Public Class Part007Tests
    ''' <summary>
    ''' Holds every response raised by callbacks made with NewCallBack. xUnit builds a new instance
    ''' for each test, so each test starts with an empty list.
    ''' </summary>
    Private ReadOnly Steps As New List(Of CLS_BackgroundResponseInfo)

    Public Sub New()
        ' Sets the shared gUSUARIO before any business object runs; this constructor runs once per
        ' test.
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
    End Sub

    Private Function NewCallBack() As CLS_BackgroundCallBack
        Dim callBack As New CLS_BackgroundCallBack
        ' Responses are appended in the order they are raised. Tests later search them by
        ' StepCustom, and take the Last match when a call is repeated.
        AddHandler callBack.GralCallBack, Sub(sender, e) Steps.Add(e.Response)
        Return callBack
    End Function

    Private Shared Function Scalar(ByVal Sql As String) As Object
        Return SqlHelper.ExecuteScalar(Sql, CONFIG.SystemConnectionString)
    End Function

    ''' <summary>A stamped payroll receipt (CFDI 4.0, or 3.3, with nomina12) of worker E001 paid on 2024-01-15.</summary>
    Friend Shared Function Receipt(ByVal UUID As String, Optional ByVal Type As String = "N", Optional ByVal Version As String = "4.0") As String
        ' Only UUID and TipoDeComprobante vary between receipts. Everything else is fixed, so
        ' queries can match on the issuer RFC, employee E001, a 10000 taxed perception and a 1500
        ' ISR deduction of type 002.
        Dim xml As String = <?xml version="1.0" encoding="utf-8"?>
               <cfdi:Comprobante xmlns:cfdi="http://www.sat.gob.mx/cfd/4" xmlns:nomina12="http://www.sat.gob.mx/nomina12" xmlns:tfd="http://www.sat.gob.mx/TimbreFiscalDigital"
                   Version="4.0" Serie="N" Folio="101" Fecha="2024-01-15T10:00:00" NoCertificado="00001000000500000001" SubTotal="10000.00" Descuento="1500.00"
                   Moneda="MXN" Total="8500.00" TipoDeComprobante=<%= Type %> Exportacion="01" MetodoPago="PUE" LugarExpedicion="06600">
                   <cfdi:Emisor Rfc="EMP010101AAA" Nombre="EMPRESA DE PRUEBA" RegimenFiscal="601"/>
                   <cfdi:Receptor Rfc="PEGJ800101AB1" Nombre="JUAN PEREZ GARCIA" DomicilioFiscalReceptor="06600" RegimenFiscalReceptor="605" UsoCFDI="CN01"/>
                   <cfdi:Conceptos>
                       <cfdi:Concepto ClaveProdServ="84111505" Cantidad="1" ClaveUnidad="ACT" Descripcion="Pago de nómina" ValorUnitario="10000.00" Importe="10000.00" Descuento="1500.00" ObjetoImp="01"/>
                   </cfdi:Conceptos>
                   <cfdi:Complemento>
                       <nomina12:Nomina Version="1.2" TipoNomina="O" FechaPago="2024-01-15" FechaInicialPago="2024-01-01" FechaFinalPago="2024-01-15" NumDiasPagados="15" TotalPercepciones="10000.00" TotalDeducciones="1500.00">
                           <nomina12:Emisor RegistroPatronal="Y1234567890"/>
                           <nomina12:Receptor Curp="PEGJ800101HDFRRN09" NumSeguridadSocial="12345678901" FechaInicioRelLaboral="2020-01-01" Antigüedad="P210W" TipoContrato="01" TipoJornada="01" TipoRegimen="02"
                               NumEmpleado="E001" Departamento="VENTAS" Puesto="VENDEDOR" RiesgoPuesto="1" PeriodicidadPago="04" SalarioBaseCotApor="700.00" SalarioDiarioIntegrado="700.00" ClaveEntFed="CMX"/>
                           <nomina12:Percepciones TotalSueldos="10000.00" TotalGravado="10000.00" TotalExento="0.00">
                               <nomina12:Percepcion TipoPercepcion="001" Clave="P001" Concepto="Sueldo" ImporteGravado="10000.00" ImporteExento="0.00"/>
                           </nomina12:Percepciones>
                           <nomina12:Deducciones TotalImpuestosRetenidos="1500.00">
                               <nomina12:Deduccion TipoDeduccion="002" Clave="D001" Concepto="ISR" Importe="1500.00"/>
                           </nomina12:Deducciones>
                       </nomina12:Nomina>
                       <tfd:TimbreFiscalDigital Version="1.1" UUID=<%= UUID %> FechaTimbrado="2024-01-15T10:05:00" RfcProvCertif="SAT970701NN3" SelloCFD="AAAA" NoCertificadoSAT="00001000000504465028" SelloSAT="BBBB"/>
                   </cfdi:Complemento>
               </cfdi:Comprobante>.ToString()
        ' For 3.3, the cfdi namespace and the Comprobante Version are rewritten as text. Only the
        ' Comprobante carries Version 4.0, so the complement's 1.2 and the stamp's 1.1 are left
        ' alone.
        Return If(Version = "3.3", xml.Replace("http://www.sat.gob.mx/cfd/4", "http://www.sat.gob.mx/cfd/3").Replace("Version=""4.0""", "Version=""3.3"""), xml)
    End Function

    ''' <summary>Imports the receipts as files of a folder, the way the import screen does, and migrates them.</summary>
    Private Function Import(ByVal ParamArray Receipts() As String) As CLS_ImportNomiva_BAL
        ' Each receipt becomes reciboN.xml in a new GUID-named folder. The folder is deleted as
        ' soon as ImportXMl returns, so the files must already be read by then; migration runs
        ' later on the returned object.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "recibos-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        For i As Integer = 0 To Receipts.Length - 1
            File.WriteAllText(Path.Combine(folder, String.Format("recibo{0}.xml", i)), Receipts(i))
        Next
        Dim bal As New CLS_ImportNomiva_BAL With {.CallBack = NewCallBack()}
        bal.ImportXMl(folder, "lote")
        Directory.Delete(folder, True)
        Return bal
    End Function

    <Fact>
    Public Sub ImportOfAPayrollFileReachesTheImportedTables()
        Dim uuid As String = Guid.NewGuid.ToString.ToUpper
        ' Import and migration run in sequence. The last assertion expects the main ReciboNomina
        ' table to stay empty, with the data only in the _INV tables.
        Import(Receipt(uuid)).ExectStoredMigration()

        Assert.Contains(Steps, Function(s) s.StepCustom = "FINISHED")
        ' ApellidoM is expected to hold the third word of the three-word receiver name.
        Assert.Equal(1, CInt(Scalar(String.Format("SELECT COUNT(*) FROM ReciboNomina_INV WHERE UUID = '{0}' AND EmisorRFC = 'EMP010101AAA' AND ApellidoM = 'GARCIA'", uuid))))
        ' This subquery is reused by both sums, so they count only this receipt's complement for
        ' E001 on its payment day.
        Dim complement As String = String.Format("SELECT C.NUM_DOC FROM ComplementoNomina_INV C INNER JOIN ReciboNomina_INV R ON C.IdReciboNomina = R.NUM_DOC WHERE R.UUID = '{0}' AND C.NumEmpleado = 'E001' AND C.FechaPago = '2024-01-15 00:00:00'", uuid)
        Assert.Equal(10000D, CDec(Scalar("SELECT SUM(ImporteGravado) FROM PercepcionesNomina_INV WHERE IdComplementoNomina IN (" & complement & ")")))
        Assert.Equal(1500D, CDec(Scalar("SELECT SUM(Importe) FROM DeduccionesNomina_INV WHERE TipoDeduccion = '002' AND IdComplementoNomina IN (" & complement & ")")))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM ReciboNomina")))
    End Sub

    <Fact>
    Public Sub AVersion33ReceiptIsImportedWithItsPayrollComplement()
        Dim uuid As String = Guid.NewGuid.ToString.ToUpper
        ' A 3.3 receipt must still yield its complement. The subquery requires Version '3.3' and
        ' the start date of the employment relationship read from the nomina12 Receptor.
        Import(Receipt(uuid, Version:="3.3")).ExectStoredMigration()

        Dim complement As String = String.Format("SELECT C.NUM_DOC FROM ComplementoNomina_INV C INNER JOIN ReciboNomina_INV R ON C.IdReciboNomina = R.NUM_DOC WHERE R.UUID = '{0}' AND R.Version = '3.3' AND C.NumEmpleado = 'E001' AND C.FechaInicioRelLaboral = '2020-01-01 00:00:00'", uuid)
        Assert.Equal(10000D, CDec(Scalar("SELECT SUM(ImporteGravado) FROM PercepcionesNomina_INV WHERE TipoPercepcion = '001' AND IdComplementoNomina IN (" & complement & ")")))
    End Sub

    <Fact>
    Public Sub AReceiverOfOneWordIsImportedWithTheSatSeal()
        Dim uuid As String = Guid.NewGuid.ToString.ToUpper
        ' The receiver name is cut to one word. The import must raise no ERROR step, and SelloSAT
        ' 'BBBB' from the stamp must land in SATSello.
        Import(Receipt(uuid).Replace("Nombre=""JUAN PEREZ GARCIA""", "Nombre=""JUAN""")).ExectStoredMigration()

        ' Joining all ERROR messages into the compared string shows every error text when the
        ' assertion fails.
        Assert.Equal("", String.Join(" | ", Steps.Where(Function(s) s.StepCustom = "ERROR").Select(Function(s) s.MssgError)))
        Assert.Equal("BBBB", Scalar(String.Format("SELECT SATSello FROM ReciboNomina_INV WHERE UUID = '{0}' AND Nombre = 'JUAN'", uuid)))
    End Sub

    <Fact>
    Public Sub AReceiptImportedAgainIsKeptOnceAndOtherDocumentsAreLogged()
        Dim uuid As String = Guid.NewGuid.ToString.ToUpper
        Import(Receipt(uuid)).ExectStoredMigration()
        ' The second batch repeats a migrated UUID and adds a receipt of type I. The type-I
        ' document is logged with cause TipoComprobante during import. After migration, the
        ' repeated UUID still has exactly one row.
        Dim bal As CLS_ImportNomiva_BAL = Import(Receipt(uuid), Receipt(Guid.NewGuid.ToString, "I"))

        Assert.Equal("TipoComprobante", Scalar("SELECT Causa FROM dbLogsErrorNomina"))
        bal.ExectStoredMigration()
        Assert.Equal(1, CInt(Scalar(String.Format("SELECT COUNT(*) FROM ReciboNomina_INV WHERE UUID = '{0}'", uuid))))
    End Sub

    <Fact>
    Public Sub ReceiptsOfAMonthAreListedForTheCompany()
        Dim uuid As String = Guid.NewGuid.ToString.ToUpper
        Import(Receipt(uuid)).ExectStoredMigration()

        Dim bal As New CLS_ReciboNomina_BAL
        ' GetRecibosFecha hands its table over through the callback's FINISHED step, not as a
        ' return value. January lists the receipt; February's FINISHED step carries zero rows.
        bal.GetRecibosFecha(NewCallBack(), 2024, 1, 0, "EMP010101AAA", False, 0)
        Dim receipts As DataTable = Steps.Last(Function(s) s.StepCustom = "FINISHED").TableValue
        Assert.Contains(receipts.Rows.Cast(Of DataRow), Function(r) CStr(r("UUID")) = uuid AndAlso CStr(r("NumEmpleado")) = "E001")
        bal.GetRecibosFecha(NewCallBack(), 2024, 2, 0, "EMP010101AAA", False, 0)
        Assert.Equal(0, Steps.Last(Function(s) s.StepCustom = "FINISHED").TableValue.Rows.Count)
    End Sub

    <Fact>
    Public Sub GroupsComeFromTheCatalogLeavingOutIdZero()
        ' The catalog is replaced outright so it holds just two rows. The id 0 row is left out,
        ' which leaves Single the XML001 row.
        SqlHelper.ExecuteNonQuery("DELETE FROM dbCAT_GRUPOS", CONFIG.SystemConnectionString)
        SqlHelper.ExecuteNonQuery("INSERT INTO dbCAT_GRUPOS (id, Clave, Nombre) VALUES (0, 'XML000', 'SIN GRUPO'), (1, 'XML001', 'GRUPO UNICO')", CONFIG.SystemConnectionString)

        Dim groups As DataTable = New CLS_GrupoBAL().GetGrupo()
        Assert.Equal("XML001", groups.Rows.Cast(Of DataRow).Single()("Clave"))
    End Sub

    ''' <summary>
    ''' The import configured for project 1, origin AUDITANET, whose master ledger (the stand-in's own database, in a
    ''' project file of the test's own) holds two payroll receipts of January 2024 and an invoice, under the UUIDs given.
    ''' </summary>
    Friend Shared Sub LibroMaestro(ByVal uuids As String())
        Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cn.Open()
            ' Clears the ledger and import configuration, then configures project 1 with origin
            ' AUDITANET and ProcessAutomatic 0.
            Dim cm As New SqlClient.SqlCommand("DELETE FROM GMAESTRASAT; DELETE FROM dbINVERTCONFIG; INSERT INTO dbINVERTCONFIG (IdProject, Origin, ProcessAutomatic) VALUES (1, 'AUDITANET', 0)", cn)
            cm.ExecuteNonQuery()
            cm.CommandText = "INSERT INTO GMAESTRASAT (NUM_DOC, UUIDSAT, XMLSAT, ORIGENSAT, FECHAPAGOSAT, VERSIONSAT, CANCELADOSAT, CLAVEENTFEDSAT) VALUES (@N, @U, @X, @O, @F, '4.0', 0, 'CMX')"
            ' Three ledger rows: two of origin "Recibos de Nómina" in the same month and one
            ' "Facturas". Each XMLSAT is a full receipt built with its own UUID, so the stored
            ' UUID and the XML agree.
            For Each row In {({1, uuids(0), "Recibos de Nómina", "2024-01-15 00:00:00"}), ({2, uuids(1), "Recibos de Nómina", "2024-01-31 00:00:00"}), ({3, uuids(2), "Facturas", "2024-01-15 00:00:00"})}
                ' The same command is reused, so parameters are cleared before each row.
                cm.Parameters.Clear()
                cm.Parameters.AddWithValue("@N", row(0)) : cm.Parameters.AddWithValue("@U", row(1)) : cm.Parameters.AddWithValue("@X", Receipt(CStr(row(1))))
                cm.Parameters.AddWithValue("@O", row(2)) : cm.Parameters.AddWithValue("@F", row(3))
                cm.ExecuteNonQuery()
            Next
        End Using
        Dim server As String = CONFIG.Server
        ' CLS_Project.FileName is shared state. It points at a new temp file, and the caller
        ' deletes that file in Finally.
        CLS_Project.FileName = Path.Combine(Path.GetTempPath(), "Projects-" & Guid.NewGuid.ToString("N") & ".sys")
        Using fs As FileStream = File.Create(CLS_Project.FileName)
            Dim project As New CLS_ProjectInfo With {.Id = 1, .EbookServer = server, .EbookDatabase = CONFIG.DbSystem, .EbookUser = CONFIG.Username, .EbookPassword = CONFIG.Password}
            ' Serialized as List(Of CLS_ProjectInfo). Project Id 1 matches IdProject in
            ' dbINVERTCONFIG, and the project's ledger connection points back at the test
            ' database.
            Call New Xml.Serialization.XmlSerializer(GetType(List(Of CLS_ProjectInfo))).Serialize(fs, New List(Of CLS_ProjectInfo) From {project})
        End Using
    End Sub

    <Fact>
    Public Sub TheMasterLedgerReceiptsOfAMonthAreImportedDateByDate()
        Dim uuids As String() = {Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper, Guid.NewGuid.ToString.ToUpper}
        LibroMaestro(uuids)
        Try
            Dim bal As New CLS_gMaestra_BAL With {.CallBack = NewCallBack()}
            ' This import signals completion with step FIN. Of the three UUIDs, only the two
            ' payroll receipts are expected in ReciboNomina_INV.
            bal.InitGetReceipt(2024, "1", "Todos", "Todos", 100)

            Assert.Equal("", String.Join(" | ", Steps.Where(Function(s) s.StepCustom = "ERROR").Select(Function(s) s.MssgError)))
            Assert.Contains(Steps, Function(s) s.StepCustom = "FIN")
            Assert.Equal(2, CInt(Scalar(String.Format("SELECT COUNT(*) FROM ReciboNomina_INV WHERE UUID IN ('{0}', '{1}', '{2}')", uuids(0), uuids(1), uuids(2)))))
            Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM ReciboNomina")))
        Finally
            ' Cleanup runs in Finally, so a failure still removes the project file and the import
            ' configuration.
            File.Delete(CLS_Project.FileName)
            SqlHelper.ExecuteNonQuery("DELETE FROM dbINVERTCONFIG", CONFIG.SystemConnectionString)
        End Try
    End Sub

    <Fact>
    Public Sub TheBookStructureCheckInstallsTheBooksReportsAndMenu()
        Dim chk As New CLS_CHKInvertNominaBAL
        Dim percents As New List(Of Short)
        ' Collects the progress values raised; the final one must be 100.
        AddHandler chk.ProgressPercent, Sub(p) percents.Add(p)
        ' Report 7001 is seeded with ActualizarPorChk 1. After the install its Name is still
        ' expected to read IMPORTNOMINAMAX.
        SqlHelper.ExecuteNonQuery("INSERT INTO dbREPORTS (Id, Name, ReportType, SQLStatement, ActualizarPorChk) VALUES (7001, 'IMPORTNOMINAMAX', 1, 'usp_RPT_IMPORTNOMINAMAX', 1)", CONFIG.SystemConnectionString)

        ' The call returns 2 here. It installs book ReciboNomina_INV, its reports and 135
        ' InvertNomina menu options, including one whose Arguments run CHK_INVERT.
        Assert.Equal(2, chk.ExecuteAssemblyBookStructure())
        Assert.Equal(100S, percents.Last)
        Assert.Equal("ReciboNomina_INV", Scalar("SELECT HeaderTableName FROM dbBOOKS WHERE Name = 'ReciboNomina_INV'"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM dbREPORTS WHERE Name = 'NOMIEXCELRECIBO'")))
        Assert.Equal("IMPORTNOMINAMAX", Scalar("SELECT Name FROM dbREPORTS WHERE Id = 7001"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM dbREPORTS WHERE Name = 'REPDETALLEVISOR'")))
        Dim options As Integer = CInt(Scalar("SELECT COUNT(*) FROM dbMENU WHERE ProgramCode = 'InvertNomina'"))
        Assert.Equal(135, options)
        Assert.Equal("&USR &PASS CHK_INVERT", Scalar("SELECT Arguments FROM dbMENU WHERE Code = '2802010002'"))

        ' A second run must leave the menu option count unchanged, so rerunning the installer adds
        ' no duplicate options.
        chk.ExecuteAssemblyBookStructure()
        Assert.Equal(options, CInt(Scalar("SELECT COUNT(*) FROM dbMENU WHERE ProgramCode = 'InvertNomina'")))
    End Sub
End Class
