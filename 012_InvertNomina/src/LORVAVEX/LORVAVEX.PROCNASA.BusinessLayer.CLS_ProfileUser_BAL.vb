Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>
    ''' What a user's profile lets the screens choose: the companies (book Datos de Empresas,
    ''' dbENC102) and their workers (ABC de Trabajadores, dbENC77). There is no profile table in
    ''' the database: every user sees every company.
    ''' </summary>
    Public Class CLS_ProfileUser_BAL
        ''' <summary>The companies: cve153 key, txt204 name.</summary>
        Public Function GetBusiness(ByVal Login As String) As DataTable
            Return Execute("SELECT cve153, txt204, txt205 FROM dbENC102 ORDER BY cve153")
        End Function

        ''' <summary>The company's workers: cve107 key, Nombre_C full name.</summary>
        Public Function GetTrabjadoresByBusinesAndUser(ByVal Login As String, ByVal Business As String) As DataTable
            Return Execute("SELECT cve107, txt93 + ' ' + txt91 + ' ' + txt92 AS Nombre_C FROM dbENC77 WHERE cve340 = @p0 ORDER BY cve107", Business)
        End Function

        Private Shared Function Execute(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As New SqlConnection([GLOBAL].CONFIG.SystemConnectionString)
                Dim cm As New SqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cm.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function
    End Class
End Namespace
