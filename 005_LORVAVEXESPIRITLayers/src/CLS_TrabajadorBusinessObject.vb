' A thin business layer over CLS_TrabajadorDataObject for looking up workers. Each method creates
' a new data object in the shared field and then delegates to it.
Imports System.Data
Imports System.Data.SqlClient

Imports LORVAVEX.EF.Core
Imports LORVAVEX.ESPIRIT.DTO

Public Class CLS_TrabajadorBusinessObject
    Dim m_TrabajadorDAO As CLS_TrabajadorDataObject
    ''' <summary>
    ''' There is no Try block here, so exceptions from the data layer reach the caller unchanged.
    ''' </summary>
    Public Function GetTrabajadoresActivosTable() As DataTable
        m_TrabajadorDAO = New CLS_TrabajadorDataObject()
        Return m_TrabajadorDAO.GetTrabajadoresActivosTable()
    End Function

    Public Function GetTrabajador(ClaveTrabajador As Integer) As CLS_TrabajadorInfo
        Try
            m_TrabajadorDAO = New CLS_TrabajadorDataObject()
            Return m_TrabajadorDAO.GetTrabajador(ClaveTrabajador)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetTrabajadorActivo(ClaveTrabajador As Integer) As CLS_TrabajadorInfo
        Try
            m_TrabajadorDAO = New CLS_TrabajadorDataObject()
            Dim oRet = m_TrabajadorDAO.GetTrabajador(ClaveTrabajador)
            ' Nothing is returned both when no worker is found and when the worker is inactive, so
            ' callers cannot tell these two cases apart.
            If oRet IsNot Nothing AndAlso oRet.Activo = True Then
                Return oRet
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
