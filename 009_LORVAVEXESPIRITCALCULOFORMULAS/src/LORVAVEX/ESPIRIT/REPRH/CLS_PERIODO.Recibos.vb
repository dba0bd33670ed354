Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.REPRH
''' <summary>The receipt layouts of a payroll type (NC520012).</summary>
Partial Public Class CLS_PERIODO

  ''' <summary>The receipt layouts of the company's payroll type (RECIBO_ORIGINAL, RECIBO_COPIA, RECIBOPEN_ORIGINAL, RECIBOPEN_COPIA, PREFERENCIA).</summary>
  Public Shared Function GetRecibosByTipoNomina(CveEmpresa As String, TipoNomina As String) As DataTable
    Return Recibos("sp_CLS_PERIODO_GetRecibosByTipoNomina_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina))
  End Function

  ''' <summary>Keeps the receipt layouts of the company's payroll type; Preferencia "SI" when they go before the general ones.</summary>
  Public Shared Sub ActualizaRecibosByTipoNomina(CveEmpresa As String, TipoNomina As String, Original As String, Copia As String, PenOriginal As String, PenCopia As String, Preferencia As String)
    Recibos("sp_CLS_PERIODO_ActualizaRecibosByTipoNomina_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
            New SqlParameter("@RECIBO_ORIGINAL", Original), New SqlParameter("@RECIBO_COPIA", Copia), New SqlParameter("@RECIBOPEN_ORIGINAL", PenOriginal),
            New SqlParameter("@RECIBOPEN_COPIA", PenCopia), New SqlParameter("@PREFERENCIA", Preferencia))
  End Sub

  Private Shared Function Recibos(Procedimiento As String, ParamArray Parametros() As SqlParameter) As DataTable
    Dim dt As New DataTable
    Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
      Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
      cmd.Parameters.AddRange(Parametros)
      Using da As New SqlDataAdapter(cmd)
        da.Fill(dt)
      End Using
    End Using
    Return dt
  End Function
End Class
End Namespace
