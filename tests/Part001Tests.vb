' Tests drive capture screens and a report through their controls and check what they save or
' print. Captura shows a form and clicks its new button. It then types each value into the control
' of that name, clicks save and returns the grid's DataTable, so a test only has to find its row.
' ReportText logs the report's first table on with the configured server, database and
' credentials. It then exports the report as Excel to a temporary file and reads that file back as
' text, so asserts look for tab-separated cells.
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ZALBENO.DEM
Imports Xunit

''' <summary>001 DEM_INVERT: the declaration's screens save through CLS_DECLARACION; its form report.</summary>
<Collection("SqlServer")>
Public Class Part001Tests

    ''' <summary>The report's exported text: logged on to the stand-in, as the viewer does.</summary>
    Public Shared Function ReportText(ByVal Reporte As ReportDocument) As String
        ' The log-on info is changed on a local copy and then applied back to the table, because
        ' the change only takes effect through ApplyLogOnInfo.
        Dim info = Reporte.Database.Tables(0).LogOnInfo
        info.ConnectionInfo = New CrystalDecisions.Shared.ConnectionInfo With {.ServerName = [GLOBAL].gCONFIG.Server,
            .DatabaseName = [GLOBAL].gCONFIG.DbSystem, .UserID = [GLOBAL].gCONFIG.Username, .Password = [GLOBAL].gCONFIG.Password}
        Reporte.Database.Tables(0).ApplyLogOnInfo(info)
        Dim file As String = Path.GetTempFileName()
        Reporte.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.Excel, file)
        Return System.IO.File.ReadAllText(file)
    End Function

    Private Shared Function Captura(ByVal F As Form, ByVal Valores As Dictionary(Of String, String)) As DataTable
        F.Show()
        ' Find with True also searches nested containers; indexing (0) throws when no control has
        ' the name.
        CType(F.Controls.Find("btnNuevo", True)(0), Button).PerformClick()
        For Each v In Valores
            F.Controls.Find(v.Key, True)(0).Text = v.Value
        Next
        CType(F.Controls.Find("btnGuardar", True)(0), Button).PerformClick()
        ' The grid's DataSource must be a DataTable for this cast to succeed.
        Return CType(CType(F.Controls.Find("dgDatos", True)(0), DataGrid).DataSource, DataTable)
    End Function

    <Fact>
    Public Sub SavedLineShowsInTheLinesGrid()
        Using F As New ND920010
            Dim renglones = Captura(F, New Dictionary(Of String, String) From {{"txtRenglon", "2"}, {"txtDescripcion", "OTROS INGRESOS"}})
            ' Single throws unless exactly one row has renglon 2, so a duplicate saved line also
            ' fails the test.
            Assert.Equal("OTROS INGRESOS", CStr(renglones.Select("renglon = 2").Single()("descripcion")))
        End Using
    End Sub

    ''' <summary>The second choice of the combo saves the concept as exento (E), with the line's and concept's names.</summary>
    <Fact>
    Public Sub SavedConceptShowsWithItsLineAndType()
        Using F As New ND930010
            Dim configuracion = Captura(F, New Dictionary(Of String, String) From {{"txtRenglon", "1"}, {"txtConcepto", "DIAS"}, {"cmbGravadoExento", "EXENTO"}})
            Dim fila = configuracion.Select("CLAVE_CONCEPTO = 'DIAS'").Single()
            ' The arrays are compared element by element, in the order description, concept,
            ' gravado_exento.
            Assert.Equal({"SUELDOS, SALARIOS Y CONCEPTOS ASIMILADOS", "DIAS TRABAJADOS", "E"}, {CStr(fila("descripcion")), CStr(fila("concepto")), CStr(fila("gravado_exento"))})
        End Using
    End Sub

    ''' <summary>Line 1 adds up concept 1 (SUELDO) as gravado: each worker's payroll total of it.</summary>
    <Fact>
    Public Sub FormAddsUpEachWorkersGravadoByLine()
        Dim texto = ReportText(New CachedFormulario2011_R().CreateReport())
        Assert.Contains("1001" & vbTab & "1" & vbTab & "SUELDOS, SALARIOS Y CONCEPTOS ASIMILADOS" & vbTab & "6000", texto)
        Assert.Contains("1002" & vbTab & "1" & vbTab & "SUELDOS, SALARIOS Y CONCEPTOS ASIMILADOS" & vbTab & "8250", texto)
    End Sub
End Class
