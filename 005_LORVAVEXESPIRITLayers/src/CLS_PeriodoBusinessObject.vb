' Returns the current CLS_PeriodoInfo from CLS_PeriodoDataObject.GetPeriodoActual for a TipoNomina
' code. Each method stores a new data object in m_PeriodoDAO before the call, so no state carries
' between calls, and the four named wrappers only fix the code to "1" through "4".
Imports System.Data.SqlClient

Public Class CLS_PeriodoBusinessObject
    Private m_PeriodoDAO As CLS_PeriodoDataObject
    ''' <summary>
    ''' With no argument the code "2" is used, the same code GetPeriodoActualNominaQuincenal passes.
    ''' </summary>
    Public Function GetPeriodoActualByTipoNomina(Optional ByVal TipoNomina As String = "2") As CLS_PeriodoInfo
        m_PeriodoDAO = New CLS_PeriodoDataObject
        Return m_PeriodoDAO.GetPeriodoActual(TipoNomina)
    End Function

    Public Function GetPeriodoActualNominaSemanal() As CLS_PeriodoInfo
        m_PeriodoDAO = New CLS_PeriodoDataObject
        Return m_PeriodoDAO.GetPeriodoActual("1")
    End Function
    Public Function GetPeriodoActualNominaQuincenal() As CLS_PeriodoInfo
        m_PeriodoDAO = New CLS_PeriodoDataObject
        Return m_PeriodoDAO.GetPeriodoActual("2")
    End Function
    Public Function GetPeriodoActualNominaCatorcenal() As CLS_PeriodoInfo
        m_PeriodoDAO = New CLS_PeriodoDataObject
        Return m_PeriodoDAO.GetPeriodoActual("3")
    End Function
    Public Function GetPeriodoActualNominaMensual() As CLS_PeriodoInfo
        m_PeriodoDAO = New CLS_PeriodoDataObject
        Return m_PeriodoDAO.GetPeriodoActual("4")
    End Function
End Class
