' Creates a new CLS_NominaDataObject on each call and returns its GetNominaActualTable DataTable
' unchanged.
Imports System.Data.SqlClient
Imports System.Data

Public Class CLS_NominaBusinessObject
    Private m_NominaDAO As CLS_NominaDataObject

    Public Function GetNominaActualAsTable() As DataTable
        m_NominaDAO = New CLS_NominaDataObject
        Return m_NominaDAO.GetNominaActualTable
    End Function

End Class
