Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>
''' The integration factors of a company (NC530010 to NC530014): the factor types, their table by
''' years of service, the integrated salaries they give; and the teachers of a payroll (NC850010).
''' </summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The years of service of the factor type (anio), in any company.</summary>
    Public Shared Function GetFactoresIntegracionDetalle(ByVal Clave As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetFactoresIntegracionDetalle_", New SqlParameter("@CLAVE", Clave))
    End Function

    ''' <summary>The company's factor type with the key (clave, descripcion, categoria, INTEGRA SI/NO).</summary>
    Public Shared Function GetFactoresIntegracion(ByVal Empresa As String, ByVal Clave As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetFactoresIntegracion_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE", Clave))
    End Function

    ''' <summary>Adds or changes the company's factor type; Integra "SI" when the benefits integrate the salary.</summary>
    Public Shared Sub ActualizaFactoresIntegracion(ByVal Empresa As String, ByVal Clave As String, ByVal Descripcion As String, ByVal Categoria As String,
                                                   ByVal Usuario As String, ByVal Integra As String)
        Catalogo("sp_CLS_CATALOGOS_ActualizaFactoresIntegracion_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE", Clave),
                 New SqlParameter("@DESCRIPCION", Descripcion), New SqlParameter("@CATEGORIA", Categoria), New SqlParameter("@USUARIO", Usuario),
                 New SqlParameter("@INTEGRA", Integra))
    End Sub

    ''' <summary>The factor type's table by years of service (anio, aguinaldo, vacaciones, prima, p_extra, p_extradias, variable, importe_anual, factor).</summary>
    Public Shared Function GetFactoresIntegracionDetallePorEmpresa(ByVal Clave As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetFactoresIntegracionDetallePorEmpresa_", New SqlParameter("@CLAVE", Clave), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>Adds or changes the year of service of the company's factor type.</summary>
    Public Shared Sub ActualizaFactoresIntegracionDetallePorEmpresa(ByVal Clave As String, ByVal Anio As Integer, ByVal Aguinaldo As Integer, ByVal Vacaciones As Integer,
                                                                    ByVal Prima As Double, ByVal PExtra As Double, ByVal PExtraDia As Double, ByVal Factor As Double,
                                                                    ByVal Usuario As String, ByVal Empresa As String, ByVal Variable As Double, ByVal Importe As Double)
        Catalogo("sp_CLS_CATALOGOS_ActualizaFactoresIntegracionDetallePorEmpresa_", New SqlParameter("@CLAVE", Clave), New SqlParameter("@ANIO", Anio),
                 New SqlParameter("@AGUINALDO", Aguinaldo), New SqlParameter("@VACACIONES", Vacaciones), New SqlParameter("@PRIMA", Prima),
                 New SqlParameter("@P_EXTRA", PExtra), New SqlParameter("@P_EXTRADIAS", PExtraDia), New SqlParameter("@FACTOR", Factor),
                 New SqlParameter("@USUARIO", Usuario), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@VARIABLE", Variable),
                 New SqlParameter("@IMPORTE_ANUAL", Importe))
    End Sub

    ''' <summary>
    ''' Works out again the factor of each year of the type, as NC530013 does: with Integra "SI",
    ''' 1 + (vacation days x premium % + bonus days) / 365, else 1; plus the extra percentages.
    ''' DIFERENCIA is "S" when a factor changed, else "N".
    ''' </summary>
    Public Shared Function ReCalculaFactoresIntegracion(ByVal Empresa As String, ByVal Clave As String, ByVal Integra As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_ReCalculaFactoresIntegracion_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE", Clave),
                        New SqlParameter("@INTEGRA", Integra))
    End Function

    ''' <summary>Creates the table of a factor type with none, the legal bonus, vacation days and premium of each year of service, and gives it.</summary>
    Public Shared Function CreaFactoresIntegracion(ByVal Empresa As String, ByVal Clave As String, ByVal Usuario As String, ByVal Integra As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_CreaFactoresIntegracion_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE", Clave),
                        New SqlParameter("@USUARIO", Usuario), New SqlParameter("@INTEGRA", Integra))
    End Function

    ''' <summary>
    ''' The new integrated salaries of the company's active workers of the factor type, by their years
    ''' of service on the date, where they change; kept for the user until AfectaIntegrados (clave_trabajador,
    ''' nombre, ingreso, antiguedad, factor, sdiario, svariable, sintegrado, sintegrado_n).
    ''' </summary>
    Public Shared Function CalculaIntegrados(ByVal Clave As String, ByVal Fecha As Date, ByVal Usuario As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_CalculaIntegrados_", New SqlParameter("@CLAVE", Clave), New SqlParameter("@FECHA", Fecha.Date),
                        New SqlParameter("@USUARIO", Usuario), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>Applies the integrated salaries the user calculated: the workers' factor and integrated salary, and a salary change (M) on the date.</summary>
    Public Shared Sub AfectaIntegrados(ByVal Usuario As String, ByVal Empresa As String)
        Catalogo("sp_CLS_CATALOGOS_AfectaIntegrados_", New SqlParameter("@USUARIO", Usuario), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Sub

    ''' <summary>The teachers of the company's payroll type, the workers with classes (Clave_Maestro, nombre_completo).</summary>
    Public Shared Function GetCatalogoMaestros(ByVal Empresa As String, ByVal TipoNomina As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoMaestros_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina))
    End Function
End Class
End Namespace
