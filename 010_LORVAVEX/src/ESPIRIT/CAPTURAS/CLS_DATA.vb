Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' A table read and written back through one adapter: the connection and the SELECT are set,
''' then DataAdapter fills the table and updates it (its commands built from the SELECT).
''' </summary>
Public Class CLS_DATA

    Private _conexion As SqlConnection

    Public Property DataAdapter As SqlDataAdapter

    Public Sub SetConnection_(ByVal ConnectionString As String)
        _conexion = New SqlConnection(ConnectionString)
    End Sub

    Public Sub SetDataAdapter_(ByVal Query As String)
        DataAdapter = New SqlDataAdapter(Query, _conexion)
        Dim builder As New SqlCommandBuilder(DataAdapter)
    End Sub
End Class
End Namespace
