Imports LORVAVEX
Imports Xunit

''' <summary>008 REPSUPERVISOR_INVERT: the supervisors' reports that PRO01 shows.</summary>
<Collection("SqlServer")>
Public Class Part008Tests

    <Fact>
    Public Sub ReportsListTheSupervisorAndSubordinates()
        Dim supervisores = Part001Tests.ReportText(New CachedReporteSupervisoresSub().CreateReport())
        Assert.Contains("1001" & vbTab & "PEREZ" & vbTab & "LOPEZ" & vbTab & "JUAN" & vbTab & "2", supervisores)
        Dim subordinados = Part001Tests.ReportText(New CachedReporteSubordinados().CreateReport())
        Assert.Contains("1001" & vbTab & "1002" & vbTab & "GOMEZ", subordinados)
        Assert.Contains("1001" & vbTab & "1003" & vbTab & "RUIZ", subordinados)
    End Sub
End Class
