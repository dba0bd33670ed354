Imports System.IO
Imports System.Reflection
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>004 RepRh_INVERT: the start opens the screen for the menu's code; the expiry report on the stand-in.</summary>
<Collection("SqlServer")>
Public Class Part004Tests
    Implements IClassFixture(Of DisplayFixture)

    <Fact>
    Public Sub TheMenusCodeOpensItsScreen()
        Using F As Form = SUB_MAIN.GetForma("70")
            Assert.IsType(Of NR700010)(F)
        End Using
    End Sub

    ''' <summary>
    ''' The expiry screen's Contratos runs sp_RH_GetDatosVenceContratos_ for the dates and shows
    ''' NR300012_R in the viewer, whose report is exported here: the contract that ends in March, by
    ''' department, and not the one that ends in January.
    ''' </summary>
    <Fact>
    Public Sub ContractsThatEndBetweenTheDatesComeInTheReport()
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbTRAHISCO (CLAVE_TRABAJADOR, fecha_inicial, fecha_final, tipo_contrato) " &
            "VALUES ('1002', '2026-09-16 00:00:00', '2027-03-15 00:00:00', 'TEMPORAL')", gCONFIG.SystemConnectionString)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim archivo As String = Path.GetTempFileName()
        Dim textos As New List(Of String)
        Using F As New NR300010, visor As New Timer With {.Interval = 200}
            AddHandler visor.Tick, Sub()
                                       For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F).ToList()
                                           If TypeOf otra Is LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR Then CType(CType(otra, LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR).crvVisor.ReportSource, ReportDocument).ExportToDisk(Nothing, archivo)
                                           textos.Add(otra.Text)
                                           otra.Close()
                                       Next
                                   End Sub
            F.Show()
            Control(Of DateTimePicker)(F, "dtpInicio").Value = #3/1/2027#
            Control(Of DateTimePicker)(F, "dtpFinal").Value = #3/31/2027#
            Control(Of ComboBox)(F, "cmbVencimiento").SelectedIndex = 2
            visor.Start()
            Control(Of Button)(F, "btnAceptar").PerformClick()
        End Using
        Dim reporte As String = File.ReadAllText(archivo)
        File.Delete(archivo)

        Assert.Equal({"CR_VISOR"}, textos.ToArray())
        Assert.Contains("@CampoAgrupacion = Departamento", reporte)
        Assert.Contains(String.Join(vbTab, "01", "1002", "MARIA GOMEZ MARTINEZ", "TEMPORAL"), reporte)
        Assert.DoesNotContain("1003", reporte)
    End Sub

    Private Shared Function Control(Of T)(ByVal F As Form, ByVal Nombre As String) As T
        Return DirectCast(F.GetType().GetProperty(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F), T)
    End Function
End Class
