Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace Data
Public Class HandPunchDataObject

    ''' <summary>
    ''' The companies with a configured clock: the clock's company and database (dbRECONFIG), the
    ''' digits of the key typed at the reader, and the company's prefix (dbENC102).
    ''' </summary>
    Public Function GetHandCompanyList() As List(Of HandCompanyEntityObject)
        Dim Sql As String = "select distinct rtrim(c.clave_empresa) as CLAVE_EMPRESA, rtrim(c.BASE_DATOS) as BASE_DATOS, rtrim(e.PREFIJO) as PREFIJO, c.DIGITOS_CLAVE " &
                            "from dbRECONFIG c inner join dbENC102 e on e.cve153 = c.clave_empresa"
        Dim Lista As New List(Of HandCompanyEntityObject)
        For Each Row As DataRow In SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString).Rows
            Lista.Add(New HandCompanyEntityObject With {.ClaveEmpresa = Row("CLAVE_EMPRESA").ToString, .Database = Row("BASE_DATOS").ToString,
                                                        .Prefijo = Row("PREFIJO").ToString, .Longitud = If(IsDBNull(Row("DIGITOS_CLAVE")), 0, CInt(Row("DIGITOS_CLAVE")))})
        Next
        Return Lista
    End Function

End Class
End Namespace
