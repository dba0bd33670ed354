Imports System.Data.SqlClient

Namespace Layers.DAL
    ''' <summary>
    ''' Each call opens and closes its own connection.
    ''' </summary>
    Public MustInherit Class CLS_BaseDataLayer
        Dim ConnectionString As String

        ''' <summary>
        ''' The connection string is read once, here. Later changes to gCONFIG do not reach an
        ''' instance that already exists.
        ''' </summary>
        Sub New()
            ConnectionString = gCONFIG.SystemConnectionString
        End Sub

        Protected Function ExecuteNonQuery(ByVal CommandText As String, ByVal ParamName() As String, ByVal ParamValues() As Object) As Integer
            Dim cn As SqlConnection = New SqlConnection(ConnectionString)
            Dim cm As SqlCommand = New SqlCommand(CommandText, cn)
            Dim resp As Integer

            cn.Open()

            resp = cm.ExecuteNonQuery

            cn.Close()

            If Not cn Is Nothing Then
                cn.Dispose()
            End If

            If Not cm Is Nothing Then
                cm.Dispose()
            End If

            Return (resp)
        End Function


        Protected Function ExecuteScalar(ByVal CommandText As String, ByVal ParamNames() As String, ByVal ParamValues() As Object) As Object
            Dim cn As SqlConnection = New SqlConnection(ConnectionString)
            Dim cm As SqlCommand = New SqlCommand(CommandText, cn)
            Dim resp As Object

            cn.Open()

            ' ExecuteScalar returns the first column of the first row, or Nothing when the query
            ' returns no rows.
            resp = cm.ExecuteScalar

            cn.Close()

            If Not cn Is Nothing Then
                cn.Dispose()
            End If
            If Not cm Is Nothing Then
                cm.Dispose()
            End If

            Return (resp)
        End Function

        Protected Function ExecuteDatatable(ByVal CommandText As String) As DataTable
            Dim xTable As DataTable = New DataTable()
            Dim cn As SqlConnection = New SqlConnection(ConnectionString)
            Dim cm As SqlCommand = New SqlCommand(CommandText, cn)
            Dim da As SqlDataAdapter = New SqlDataAdapter(cm)

            ' The table is created before the query runs, so this never returns Nothing. A query
            ' with no matches gives a table with columns and zero rows.
            cn.Open()
            da.Fill(xTable)
            cn.Close()

            If Not cn Is Nothing Then
                cn.Dispose()
            End If
            If Not cm Is Nothing Then
                cm.Dispose()
            End If

            Return xTable
        End Function

    End Class
End Namespace
