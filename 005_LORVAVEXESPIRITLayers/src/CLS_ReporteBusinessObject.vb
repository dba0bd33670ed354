' Builds a CLS_ReporteInfo request, sets its Filtro string, hands the request to a newly created
' CLS_ReporteDataObject and stores what that object returns in Datos. Each call replaces the data
' object held in the shared field. Any failure is rethrown as a plain Exception whose message
' starts with the method name and keeps only the inner message.
Imports LORVAVEX.EF.Core
Imports LORVAVEX.ESPIRIT.DTO

Public Class CLS_ReporteBusinessObject
    Dim m_ReporteDAO As CLS_ReporteDataObject

    Public Function GetAcumuladosMensual(Anio As Integer) As CLS_ReporteInfo
        Try
            m_ReporteDAO = New CLS_ReporteDataObject()
            Dim Out As New CLS_ReporteInfo()
            Out.Filtro = Anio.ToString()
            ' The whole request is passed, so the data object receives the year as text in Filtro;
            ' for example, 2024 becomes "2024".
            Out.Datos = m_ReporteDAO.GetAcumuladosMensuales(Out)
            Return Out
        Catch ex As Exception
            Throw New Exception(String.Format("GetAcumuladosMensual: {0}", ex.Message))
        End Try
    End Function

    Public Function GetAcumuladosBimestral(Anio As Integer) As CLS_ReporteInfo
        Try
            m_ReporteDAO = New CLS_ReporteDataObject()
            Dim Out As New CLS_ReporteInfo()
            Out.Filtro = Anio.ToString()
            Out.Datos = m_ReporteDAO.GetAcumuladosBimestrales(Out)
            Return Out
        Catch ex As Exception
            Throw New Exception(String.Format("GetAcumuladosBimestral: {0}", ex.Message))
        End Try
    End Function

    Public Function ReporteNominaActual() As CLS_ReporteInfo
        Try
            m_ReporteDAO = New CLS_ReporteDataObject()
            Dim Out As New CLS_ReporteInfo()
            ' This filter is a fixed literal and does not come from any argument.
            Out.Filtro = "2907"
            Out.Datos = m_ReporteDAO.GetNominaActual(Out)
            Return Out
        Catch ex As Exception
            Throw New Exception(String.Format("ReporteNominaActual: {0}", ex.Message))
        End Try
    End Function

End Class
