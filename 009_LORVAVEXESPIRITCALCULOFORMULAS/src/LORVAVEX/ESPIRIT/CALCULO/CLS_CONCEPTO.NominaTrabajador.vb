Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>The payroll of a worker that the payroll review by worker shows (NC420010).</summary>
Partial Public Class CLS_CONCEPTO

    ''' <summary>
    ''' The worker's concepts in the current period of the company's payroll type: ID, CLAVE_CONCEPTO,
    ''' descripcion, Capturado (SI when a capture holds a value), Cap1 to Cap3, Total, Exento, Gravado.
    ''' </summary>
    Public Shared Function GetNominaByTrabajador3(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal ClaveTrabajador As String) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand("sp_CLS_CONCEPTO_GetNominaByTrabajador3_", cn) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", CveEmpresa)
            cmd.Parameters.AddWithValue("@TIPO_NOMINA", TipoNomina)
            cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", ClaveTrabajador)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
End Class
End Namespace
