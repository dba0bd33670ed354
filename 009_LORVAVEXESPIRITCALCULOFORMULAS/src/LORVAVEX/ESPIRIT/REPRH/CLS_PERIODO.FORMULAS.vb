Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.REPRH
Partial Public Class CLS_PERIODO

  ''' <summary>The period that follows the current one of a payroll type in a company, or Nothing when none is open yet.</summary>
  Public Shared Function GetPeriodoActualSiguienteEmpresa(TipoNomina As String, CveEmpresa As String) As CLS_PERIODO
    Return GetPeriodo("sp_CLS_PERIODO_GetPeriodoActualSiguienteEmpresa_", New SqlParameter("@TIPONOMINA", TipoNomina.Trim), New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim))
  End Function

End Class
End Namespace
