Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>What the payroll report screens (RepNom_INVERT) read of a worker.</summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker's name and mail accounts (NOMBRE, CORREO_ELECTRONICO), to send the receipts to.</summary>
        Public Shared Function GetCuentasCorreoByTrabajador_(ByVal ClaveTrabajador As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetCuentasCorreoByTrabajador_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
        End Function
    End Class
End Namespace
