Imports System.Data

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>What the worker's history and inventory screens (NC360011, NC480010) read.</summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The company's workers that the user's profile may see, as GetTrabajadoresTodosEmpresaPfl; with a worker's key, that worker only.</summary>
        Public Shared Function GetTrabajadoresTodosEmpresaPflByTrabajador(ByVal Empresa As String, ByVal ClaveTrabajador As String) As DataTable
            Dim dt As DataTable = GetTrabajadoresTodosEmpresaPfl(Empresa)
            If ClaveTrabajador <> "" Then
                For Each r As DataRow In dt.Select("CLAVE_TRABAJADOR <> '" & ClaveTrabajador.Replace("'", "''") & "'")
                    dt.Rows.Remove(r)
                Next
            End If
            Return dt
        End Function

        ''' <summary>The worker's branch changes in his company (ClaveCompania), as GetHistorialSucursalesEmpByEmpresa.</summary>
        Public Function GetHistorialSucursalesEmp() As DataTable
            Return GetHistorialSucursalesEmpByEmpresa(ClaveCompania)
        End Function

        ''' <summary>The worker's department changes in his company (ClaveCompania), as GetHistorialDepartamentosEmpByEmpresa.</summary>
        Public Function GetHistorialDepartamentosEmp() As DataTable
            Return GetHistorialDepartamentosEmpByEmpresa(ClaveCompania)
        End Function
    End Class
End Namespace
