Imports LORVAVEX.ESPIRIT.BusinessLayer
Imports LORVAVEX.ESPIRIT.DataLayer
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports Xunit

''' <summary>
''' 011 LORVAVEX.ESPIRIT: its business objects through their data layers, on the SQL Server stand-in.
''' </summary>
<Collection("SqlServer")>
Public Class Part011Tests

    <Fact>
    Public Sub StampedReceiptsComeThroughTheReceiptsReport()
        SqlHelper.ExecuteNonQuery("INSERT INTO RECIBOSTIMBRADOS VALUES ('E11', 'S1', 'Q', '1', 'T2', 'U2', 100, '2026-01-15 00:00:00', '2026-01-16 00:00:00', NULL), " &
                                  "('E11', 'S1', 'Q', '1', 'T1', 'U1', 200, '2026-01-31 00:00:00', '2026-02-01 00:00:00', NULL), " &
                                  "('E11', 'S2', 'Q', '1', 'T3', 'U3', 300, '2026-01-20 00:00:00', '2026-01-21 00:00:00', '2026-01-25 00:00:00'), " &
                                  "('E11', 'S1', 'Q', '2', 'T4', 'U4', 400, '2026-02-15 00:00:00', '2026-02-16 00:00:00', NULL)", [GLOBAL].CONFIG.SystemConnectionString)
        Dim recibos As New CLS_ReciboBAL

        Dim timbrados As DataTable = recibos.GetRecibosTimbrados("E", "E11", "", "Q", "1", "2026-01-01", "2026-01-31", "TIMBRADOS")
        Assert.Equal({"U1", "U2"}, timbrados.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("UUID"))).ToArray())
        Assert.Equal(200D, CDec(timbrados.Rows(0)("SUBTOTAL")))

        Dim canceladas As DataTable = recibos.GetRecibosTimbrados("E", "E11", "S2", "Q", "1", "2026-01-01", "2026-01-31", "CANCELADAS")
        Assert.Equal("U3", CStr(canceladas.Rows.Cast(Of DataRow).Single()("UUID")))
    End Sub

    <Fact>
    Public Sub FixedCatalogStructureIsMadeOnceAndKept()
        Dim ramas As New CLS_dtRAMAIMSSBAL
        ramas.CreaEstructura()
        SqlHelper.ExecuteNonQuery("INSERT INTO dtRAMAIMSS (CLAVE, DESCRIPCION) VALUES ('RT', 'RIESGOS DE TRABAJO')", [GLOBAL].CONFIG.SystemConnectionString)
        ramas.CreaEstructura()

        Assert.Equal("RIESGOS DE TRABAJO", CStr(SqlHelper.ExecuteScalar("SELECT DESCRIPCION FROM dtRAMAIMSS WHERE CLAVE = 'RT'", [GLOBAL].CONFIG.SystemConnectionString)))
    End Sub

    <Fact>
    Public Sub BookDocumentIsWrittenReadAndRewritten()
        Dim dal As New CLS_AcumuladosAnualDAL
        Dim acumulado As New CLS_AcumuladosAnualInfo With {.ClaveTrabajador = "7", .Ano = "2025"}
        acumulado.Detalle.Add(New CLS_AcumuladosAnualDETInfo With {.ClaveConcepto = "1", .Anual = 1500.5D, .Aguinaldo = 30})
        acumulado.Detalle.Add(New CLS_AcumuladosAnualDETInfo With {.ClaveConcepto = "2", .Anual = 20})

        Dim id As Integer = dal.Insert(acumulado)
        Dim leido As CLS_AcumuladosAnualInfo = dal.GetEntityObject(id)
        Assert.Equal("7", leido.ClaveTrabajador)
        Assert.Equal({1500.5D, 20D}, leido.Detalle.Select(Function(d) d.Anual).ToArray())
        Assert.Equal(30D, leido.Detalle(0).Aguinaldo)

        leido.Ano = "2026"
        leido.Detalle.RemoveAt(1)
        Assert.Equal(id, dal.Update(leido))
        Dim reescrito As CLS_AcumuladosAnualInfo = dal.GetEntityObject(id)
        Assert.Equal(2026D, CDec(reescrito.Ano))
        Assert.Equal("1", reescrito.Detalle.Single().ClaveConcepto)
        Assert.NotEqual(id, dal.Insert(acumulado))

        ' A header-only book: Update rewrites the same document.
        Dim frecuencias As New CLS_FrecuenciaDAL
        Dim frecuencia As New CLS_FrecuenciaInfo With {.Clave = "Q", .Descripcion = "QUINCENAL"}
        frecuencia.Id = frecuencias.Insert(frecuencia)
        frecuencia.Descripcion = "CATORCENAL"
        Assert.Equal(frecuencia.Id, frecuencias.Update(frecuencia))
        Assert.Equal("CATORCENAL", frecuencias.GetEntityObject(frecuencia.Id).Descripcion)
    End Sub

End Class
