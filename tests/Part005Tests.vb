' Runs the payroll business objects against a SQL Server database. Each test seeds rows with raw
' SQL through Exec, calls one business object, and checks what it returns or what it wrote back,
' reading rows through Rows. All SQL goes to CONFIG.SystemConnectionString, so every test shares
' one database. To keep seeded rows apart, each test uses its own document numbers and keys (the
' 500s, 600s, 700s and so on). The Collection attribute puts the class in xUnit's "SqlServer"
' collection, so its tests never run in parallel with other classes in that collection.
Imports System.IO
Imports LORVAVEX.ESPIRIT.Layers
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entities
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports Xunit

''' <summary>
''' Part 005: each job's business object through its data object and the database stand-in.
''' </summary>
<Collection("SqlServer")>
Public Class Part005Tests

    ''' <summary>
    ''' Runs a statement only for its side effect, and no result is read. Tests use it to seed rows
    ''' before they call the business object.
    ''' </summary>
    Private Shared Sub Exec(ByVal Sql As String)
        SqlHelper.ExecuteNonQuery(Sql, CONFIG.SystemConnectionString)
    End Sub

    ''' <summary>
    ''' Reads the rows a query returns as a DataTable, so a test can check what a business object
    ''' stored.
    ''' </summary>
    Private Shared Function Rows(ByVal Sql As String) As DataTable
        Return SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
    End Function

    <Fact>
    Public Sub WorkerIsReadAndOnlyAVigenteOneIsActive()
        ' Worker 501 has a birth-date row in dbENC76 and a worker row in dbENC77 with cve343 'SI'.
        ' Worker 502 has only a worker row, with 'NO'. The assertions tie 'SI' to an active
        ' worker.
        Exec("INSERT INTO dbENC76 (NUM_DOC, fha146) VALUES (501, '1990-04-02 00:00:00')")
        Exec("INSERT INTO dbENC77 (NUM_DOC, cve107, txt91, txt92, txt93, fha90, cve343, num76) VALUES (501, '501', 'PEREZ', 'LOPEZ', 'ANA', '2020-01-15 00:00:00', 'SI', 501)")
        Exec("INSERT INTO dbENC77 (NUM_DOC, cve107, txt91, txt92, txt93, fha90, cve343) VALUES (502, '502', 'RUIZ', 'SOTO', 'EVA', '2021-03-01 00:00:00', 'NO')")
        Dim bo As New CLS_TrabajadorBusinessObject

        Dim activo As CLS_TrabajadorInfo = bo.GetTrabajadorActivo(501)
        Assert.Equal("ANA", activo.Nombre)
        ' FechaIngreso comes from fha90 in dbENC77, and FechaNacimiento from fha146 in dbENC76. So
        ' one read combines both tables' rows that share NUM_DOC 501.
        Assert.Equal(#1/15/2020#, activo.FechaIngreso)
        Assert.Equal(#4/2/1990#, activo.FechaNacimiento)
        ' GetTrabajadorActivo returns Nothing for an inactive worker, yet GetTrabajador still
        ' finds that worker with Activo False. An unknown number gives Nothing.
        Assert.Null(bo.GetTrabajadorActivo(502))
        Assert.False(bo.GetTrabajador(502).Activo)
        Assert.Null(bo.GetTrabajador(503))
    End Sub

    <Fact>
    Public Sub WorkerWithoutMaternalNameIsRead()
        ' No value is given for txt92. The assertion expects Materno to read as an empty string
        ' rather than Nothing.
        Exec("INSERT INTO dbENC77 (NUM_DOC, cve107, txt91, txt93, fha90, cve343) VALUES (504, '504', 'SOLIS', 'LUZ', '2022-06-01 00:00:00', 'SI')")

        Dim trabajador As CLS_TrabajadorInfo = New CLS_TrabajadorBusinessObject().GetTrabajadorActivo(504)
        Assert.Equal("SOLIS", trabajador.Paterno)
        Assert.Equal("", trabajador.Materno)
    End Sub

    <Fact>
    Public Sub CurrentPayrollCarriesTheConceptAndLeavesOutEntriesWithoutPeriod()
        ' Concept P601 gets its text 'SUELDO' from txt79 of dbENC49. The second payroll row has an
        ' empty CLAVE_PERIODO and must be dropped, so one P601 row remains: 1500.5, not 99.
        Exec("INSERT INTO dbENC49 (NUM_DOC, cve93, txt79, cve94) VALUES (601, 'P601', 'SUELDO', 'P')")
        Exec("INSERT INTO dbTRABNOMI_ACT (CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, total) VALUES ('601', '501', 'P601', 1500.5)")
        Exec("INSERT INTO dbTRABNOMI_ACT (CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, total) VALUES ('', '501', 'P601', 99)")

        Dim nomina As DataTable = New CLS_NominaBusinessObject().GetNominaActualAsTable()

        ' The filter keeps only this test's concept, because dbTRABNOMI_ACT may hold rows seeded
        ' by other tests.
        Dim mias As DataRow() = nomina.Select("CLAVE_CONCEPTO = 'P601'")
        Assert.Single(mias)
        Assert.Equal("SUELDO", mias(0)("descripcion"))
        Assert.Equal(1500.5D, CDec(mias(0)("total")))
    End Sub

    <Fact>
    Public Sub CurrentPeriodIsReadByPayrollType()
        ' Document 701 links payroll type '7' (cve63) to period key S01, and the dates of S01 sit
        ' in dbDET46. Asking for "7" returns S01, with FechaFinal taken from fha65. Type "8" has
        ' no period, so the call yields Nothing.
        Exec("INSERT INTO dbENC45 (NUM_DOC, cve65, cve66) VALUES (701, 1, 1)")
        Exec("INSERT INTO dbENC46 (NUM_DOC, cve63, txt60, txt61) VALUES (701, '7', 'SEMANA 1', 'S01')")
        Exec("INSERT INTO dbDET46 (NUM_DOC, cve64, fha64, fha65, fha538, fha539, txt388, num49) VALUES (701, 'S01', '2024-01-01 00:00:00', '2024-01-07 00:00:00', '2023-12-30 00:00:00', '2024-01-05 00:00:00', 'ABIERTO', 701)")
        Dim bo As New CLS_PeriodoBusinessObject

        Dim periodo As CLS_PeriodoInfo = bo.GetPeriodoActualByTipoNomina("7")
        Assert.Equal("S01", periodo.Clave)
        Assert.Equal(7, periodo.TipoNomina)
        Assert.Equal(#1/7/2024#, periodo.FechaFinal)
        Assert.Null(bo.GetPeriodoActualByTipoNomina("8"))
    End Sub

    <Fact>
    Public Sub MonthlyAccumulationsAreReportedForTheYear()
        ' The two rows differ only in anio. Filtering by the year passed keeps only the second
        ' row, whose enero is 20, and the year comes back as text in Filtro.
        Exec("INSERT INTO dbTRABACUM_M (anio, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, enero) VALUES (1998, '501', 'P601', 10)")
        Exec("INSERT INTO dbTRABACUM_M (anio, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, enero) VALUES (1999, '501', 'P601', 20)")

        Dim reporte As CLS_ReporteInfo = New CLS_ReporteBusinessObject().GetAcumuladosMensual(1999)

        Assert.Equal("1999", reporte.Filtro)
        Assert.Single(reporte.Datos.Rows)
        Assert.Equal(20D, CDec(reporte.Datos.Rows(0)("enero")))
    End Sub

    <Fact>
    Public Sub HandPunchFileIsRecordedAsAnEntryAndExitPair()
        ' Company HP has prefix '3'. Its clock row points at this test's own database and has
        ' DIGITOS_CLAVE 5.
        Exec("INSERT INTO dbENC102 (NUM_DOC, cve153, txt204, PREFIJO) VALUES (801, 'HP', 'MANO', '3')")
        Exec("INSERT INTO dbRECONFIG (CLAVE_RELOJ, clave_empresa, BASE_DATOS, DIGITOS_CLAVE) VALUES ('R801', 'HP', '" & CONFIG.DbSystem & "', 5)")
        ' The GUID in the folder name keeps repeated runs from reading each other's punch files.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "handpunch-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        ' The file holds four lines: an entry and an exit for field 0031234, a blank line and a
        ' truncated line. Only the two complete lines are expected to become rows, and the batch
        ' must still return True.
        File.WriteAllLines(Path.Combine(folder, "punches.txt"), {"5,20240102,080000,1,0031234,*", "", "5,20240102,170000,2,0031234,#", "5,2024"})
        Dim configuracion As New ConfiguracionEntityObject With {.ClockStationOutputPath = folder, .ClockStationOutputFile = "punches.txt", .HasPrefix = True, .Usuario = "HANDP"}

        ' The folder is deleted in Finally, so a failing batch or assertion still removes it.
        Try
            Assert.True(New HandPunchBusinessObject().GetAndProccessTransactionsBatch(configuracion))
        Finally
            Directory.Delete(folder, True)
        End Try

        ' The expected worker key 001234 comes from field 0031234 under HP's prefix. Clock R005
        ' comes from the leading 5. Tipo 1 then 2 come from the fourth fields, and both rows have
        ' secuencia 1 because they form one pair.
        Dim checadas As DataTable = Rows("SELECT tipo, secuencia, CLAVE_RELOJ, autoriza, clave_empresa FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '001234' AND clave_empresa = 'HP' ORDER BY ID")
        Assert.Equal(2, checadas.Rows.Count)
        Assert.Equal({1, 2}, checadas.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("tipo"))))
        Assert.Equal({1, 1}, checadas.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("secuencia"))))
        Assert.Equal("R005", checadas.Rows(0)("CLAVE_RELOJ"))
        Assert.Equal("HANDP", checadas.Rows(1)("autoriza"))
        ' The pair table keeps both times on one row, as hours and minutes.
        Dim par As DataTable = Rows("SELECT hora_entrada, hora_salida FROM dbTBCHECADAS WHERE CLAVE_TRABAJADOR = '001234'")
        Assert.Equal("08:00", par.Rows(0)("hora_entrada"))
        Assert.Equal("17:00", par.Rows(0)("hora_salida"))
    End Sub

    <Fact>
    Public Sub HandPunchReadAgainIsADuplicateButTheSameTimeNextDayIsANewPair()
        Exec("INSERT INTO dbENC102 (NUM_DOC, cve153, txt204, PREFIJO) VALUES (802, 'HQ', 'MANO 2', '4')")
        Exec("INSERT INTO dbRECONFIG (CLAVE_RELOJ, clave_empresa, BASE_DATOS, DIGITOS_CLAVE) VALUES ('R802', 'HQ', '" & CONFIG.DbSystem & "', 5)")
        Dim folder As String = Path.Combine(Path.GetTempPath(), "handpunch-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Dim configuracion As New ConfiguracionEntityObject With {.ClockStationOutputPath = folder, .ClockStationOutputFile = "punches.txt", .HasPrefix = True}

        Try
            ' The first run stores one entry. The second run rereads that same line plus a punch
            ' at the same time one day later. The repeat must be skipped as a duplicate, while the
            ' next-day punch starts a new pair, so the sequences read 1 then 2.
            File.WriteAllLines(Path.Combine(folder, "punches.txt"), {"5,20240105,080000,1,0045678,*"})
            ' The return value is ignored here; only the stored rows are checked.
            Call New HandPunchBusinessObject().GetAndProccessTransactionsBatch(configuracion)
            File.WriteAllLines(Path.Combine(folder, "punches.txt"), {"5,20240105,080000,1,0045678,*", "5,20240106,080000,2,0045678,*"})
            Call New HandPunchBusinessObject().GetAndProccessTransactionsBatch(configuracion)
        Finally
            Directory.Delete(folder, True)
        End Try

        Dim checadas As DataTable = Rows("SELECT secuencia FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '005678' AND clave_empresa = 'HQ' ORDER BY ID")
        Assert.Equal({1, 2}, checadas.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("secuencia"))))
    End Sub

    <Fact>
    Public Sub ClockConfigurationLoadedAndSavedBackKeepsItsCompanyAndNightShift()
        Dim bo As New CLS_RelojBusinessObject
        ' Round trip: save with the company, read back, change Mensaje and save again. A read by
        ' key alone then sees the new message. After a further save through
        ' SaveConfiguracionReloj, Horario_Nocturno is still the same time of day on its fixed base
        ' date.
        bo.SaveConfiguracionRelojByEmpresa("RC", New CLS_RelojInfo With {.Clave = "R901", .ClaveEmpresa = "RC", .Mensaje = "HOLA", .Horario_Nocturno = #1/1/1900 10:00:00 PM#})

        Dim reloj As CLS_RelojInfo = bo.GetConfiguracionRelojByClaveByEmpresa("RC", "R901")
        reloj.Mensaje = "ADIOS"
        bo.SaveConfiguracionRelojByEmpresa("RC", reloj)
        Dim porClave As CLS_RelojInfo = bo.GetConfiguracionRelojByClave("R901")
        Assert.Equal("ADIOS", porClave.Mensaje)
        bo.SaveConfiguracionReloj(porClave)
        Assert.Equal(#1/1/1900 10:00:00 PM#, bo.GetConfiguracionRelojByClaveByEmpresa("RC", "R901").Horario_Nocturno)
    End Sub

    <Fact>
    Public Sub WorkerRequisitionIsSavedReadListedAndDeleted()
        Dim bal As New CLS_RequisicionTrabajadorBAL
        Dim requisicion As New CLS_RequisicionTrabajadorInfo With {.Nombres = "LUIS", .apellido_Paterno = "DIAZ", .cve_Empresa = "HP", .activo = True,
                                                                  .fecha_Ingerso = #2/1/2024#, .salario_Diario = 250.5, .fecha_Vencimiento = #12/31/2024#}
        ' The form fills every date; a date left unset is out of the range of the date columns.
        With requisicion
            .Fecha_Nacimiento = #5/5/1990# : .fecha_Nacimiento_1 = #1/1/1900# : .fecha_Nacimiento_2 = #1/1/1900#
            .fecha_Nacimiento_3 = #1/1/1900# : .fecha_Nacimiento_4 = #1/1/1900#
        End With

        ' On insert, Save returns a new positive ID. Saving an already-stored record returns 1,
        ' and Delete also returns 1.
        Dim id As Integer = bal.Save(requisicion)
        Assert.True(id > 0)
        Dim leida As CLS_RequisicionTrabajadorInfo = bal.GetEntityObjects(id)
        Assert.Equal("LUIS", leida.Nombres)
        Assert.Equal(#2/1/2024#, leida.fecha_Ingerso)
        Assert.Contains(bal.GetActiveEntityObject(), Function(r) r.ID = id)

        ' Clearing activo moves the record from the active list to the inactive one. After Delete,
        ' a read by the ID gives Nothing.
        leida.activo = False
        Assert.Equal(1, bal.Save(leida))
        Assert.Contains(bal.GetInActiveEntityObject(), Function(r) r.ID = id)
        Assert.Equal(1, bal.Delete(id))
        Assert.Null(bal.GetEntityObjects(id))
    End Sub

    <Fact>
    Public Sub ClockStructureCheckAddsTheMissingAuditColumns()
        ' The check returns 0 here. The data object then reads the table's columns back, and the
        ' assertions expect the db_Deleted audit column next to the table's own hora_salida.
        Assert.Equal(0, New CLS_EstructuraBusinessObject().CheckRelojDataStructures())

        Dim estructura As CLS_EstructuraInfo = New CLS_EstructuraDataObject().GetDataStructureInfo("dbTBCHECADAS")
        Assert.Contains(estructura.Fields, Function(f) f.FieldName = "db_Deleted")
        Assert.Contains(estructura.Fields, Function(f) f.FieldName = "hora_salida")
    End Sub

End Class
