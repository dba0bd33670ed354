' Sets the report parameter and applies ReporteLogon before the report is handed to the inherited
' viewer crvVisor, which then shows that settlement's receipts.
Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>The settlement's receipts (reciboESTOriginalFiniquitos) in the report viewer.</summary>
Public Class RecibosFiniquitos
    Inherits CR_VISOR

    Public Sub New(ByVal IdFiniquito As Object)
        MyBase.New()
        Dim oRpt As New reciboESTOriginalFiniquitos
        oRpt.SetParameterValue("@ID_FINIQUITO", IdFiniquito)
        ReporteLogon(oRpt)
        crvVisor.ReportSource = oRpt
    End Sub
End Class
End Namespace
