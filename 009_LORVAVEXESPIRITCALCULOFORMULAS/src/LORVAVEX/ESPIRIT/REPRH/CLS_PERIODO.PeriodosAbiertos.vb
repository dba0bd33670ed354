Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.REPRH
''' <summary>The current and open periods that the capture screens offer (NC380010, NC850010).</summary>
Partial Public Class CLS_PERIODO

  ''' <summary>The current period of the company's payroll type.</summary>
  Public Shared Function GetPeriodoActualEmpresa(TipoNomina As String, CveEmpresa As String) As CLS_PERIODO
    Return GetPeriodoByTipoNominaByCveEmpresa(TipoNomina, CveEmpresa)
  End Function

  ''' <summary>The open periods of the company's payroll type (CLAVE_PERIODO), each with the type's current one (PERIODO_ACTUAL).</summary>
  Public Shared Function GetFrecuenciasPeriodosAbiertos(CveEmpresa As String, TipoNomina As String) As DataTable
    Dim dt As New DataTable
    Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
      Dim cmd As New SqlCommand("sp_CLS_PERIODO_GetFrecuenciasPeriodosAbiertos_", cn) With {.CommandType = CommandType.StoredProcedure}
      cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", CveEmpresa)
      cmd.Parameters.AddWithValue("@TIPO_NOMINA", TipoNomina)
      Using da As New SqlDataAdapter(cmd)
        da.Fill(dt)
      End Using
    End Using
    Return dt
  End Function
End Class
End Namespace
