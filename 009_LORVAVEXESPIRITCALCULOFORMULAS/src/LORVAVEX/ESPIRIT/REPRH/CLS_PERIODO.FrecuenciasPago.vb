Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.REPRH
''' <summary>The payroll types (frecuencias de pago) of a company and their periods, as NC520010, NC520011 and NC470010 keep them.</summary>
Partial Public Class CLS_PERIODO

  ''' <summary>The income tax tables a payroll type may take (CLAVE, DESCRIPCION).</summary>
  Public Shared Function GetTablasISPT() As DataTable
    Return Recibos("sp_CLS_PERIODO_GetTablasISPT_")
  End Function

  ''' <summary>The company's payroll type and its settings (frecuencia, DESCRIPCION, PeriodoActual, tabla_ispt, CATEGORIA, the locks and the APLICA_* flags).</summary>
  Public Shared Function GetFrecuenciasPago(ByVal CveEmpresa As String, ByVal TipoNomina As String) As DataTable
    Return Recibos("sp_CLS_PERIODO_GetFrecuenciasPago_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina))
  End Function

  ''' <summary>The payroll type's periods (Periodo).</summary>
  Public Shared Function GetFrecuenciasPeriodos(ByVal CveEmpresa As String, ByVal TipoNomina As String) As DataTable
    Return Recibos("sp_CLS_PERIODO_GetFrecuenciasPeriodos_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina))
  End Function

  ''' <summary>The company's payroll types with their current period, its kind, dates and cuts, as the user sees them.</summary>
  Public Shared Function GetFrecuenciasPagoPfl(ByVal CveEmpresa As String, ByVal Login As String) As DataTable
    Return Recibos("sp_CLS_PERIODO_GetFrecuenciasPagoPfl_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@LOGIN", Login))
  End Function

  ''' <summary>The closed periods of the year that a period may refer to, after none (PERIODO).</summary>
  Public Shared Function GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Ejercicio As String) As DataTable
    Return Recibos("sp_CLS_PERIODO_GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                   New SqlParameter("@EJERCICIO", Val(Ejercicio)))
  End Function

  ''' <summary>The INVERT periods of the year that a period may refer to, after none (PERIODO).</summary>
  Public Shared Function GetFrecuenciasPeriodosInvert(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Ejercicio As String) As DataTable
    Return Recibos("sp_CLS_PERIODO_GetFrecuenciasPeriodosInvert_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                   New SqlParameter("@EJERCICIO", Val(Ejercicio)))
  End Function

  ''' <summary>Adds the company's payroll type or changes it: description, current period (kept when empty), category, ISR table, calendar locks, absence notice and the APLICA_* flags ("SI"/"NO").</summary>
  Public Shared Sub ActualizaFrecuenciasPago(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Descripcion As String, ByVal PeriodoActual As String, ByVal Categoria As String,
                                             ByVal Usuario As String, ByVal TablaISPT As String, ByVal Bloquea As String, ByVal TipoBloquea As String, ByVal BloqueaAnteriores As String,
                                             ByVal AplicaAvisoAuse As String, ByVal TopeAuse As Integer, ByVal AplicaSepD As String, ByVal AplicaSubs As String, ByVal AplicaMesNat As String,
                                             ByVal AplicaSDAnio As String)
    Recibos("sp_CLS_PERIODO_ActualizaFrecuenciasPago_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
            New SqlParameter("@DESCRIPCION", Descripcion), New SqlParameter("@PERIODO_ACTUAL", PeriodoActual), New SqlParameter("@CATEGORIA", Categoria),
            New SqlParameter("@USUARIO", Usuario), New SqlParameter("@TABLA_ISPT", TablaISPT), New SqlParameter("@BLOQUEACAL", Bloquea), New SqlParameter("@BLOQUEATIPO", TipoBloquea),
            New SqlParameter("@BLOQUEAAANT", BloqueaAnteriores), New SqlParameter("@APLICA_AVISO_AUSE", AplicaAvisoAuse), New SqlParameter("@TOPE_AVISO_AUSE", TopeAuse),
            New SqlParameter("@APLICA_SEPD", AplicaSepD), New SqlParameter("@APLICA_SUBS", AplicaSubs), New SqlParameter("@APLICA_MES_NAT", AplicaMesNat),
            New SqlParameter("@APLICA_SD_AIA", AplicaSDAnio))
  End Sub
End Class
End Namespace
