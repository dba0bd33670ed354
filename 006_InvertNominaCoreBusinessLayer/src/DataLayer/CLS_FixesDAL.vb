Imports System.Data.SqlClient

Namespace DataLayer
    ''' <summary>Corrections to what earlier installs left in the database.</summary>
    Public Class CLS_FixesDAL
        ''' <summary>
        ''' Renames the menu options called OldName (of that Code, where one is given) to NewName
        ''' with NewDescription.
        ''' </summary>
        Public Sub UpdateMenuOptionName(ByVal Code As String, ByVal OldName As String, ByVal NewName As String, ByVal NewDescription As String)
            Using cn As New SqlConnection(CONFIG.SystemConnectionString)
                Dim cm As New SqlCommand("UPDATE dbMENU SET Name = @NewName, Description = @NewDescription WHERE Name = @OldName AND (@Code = '' OR Code = @Code)", cn)
                cm.Parameters.AddWithValue("@NewName", NewName)
                cm.Parameters.AddWithValue("@NewDescription", NewDescription)
                cm.Parameters.AddWithValue("@OldName", OldName)
                cm.Parameters.AddWithValue("@Code", If(Code, String.Empty))
                cn.Open()
                cm.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
