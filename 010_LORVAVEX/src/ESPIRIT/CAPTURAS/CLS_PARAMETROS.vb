Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' The system's parameters and the user log (bitácora): each screen fills the Bita_ fields and
''' calls InsertBitacoraUsuarios to record what the user did.
''' </summary>
Public Class CLS_PARAMETROS

    Public Property Bita_Fecha As Date
    Public Property Bita_Hora As String
    Public Property Bita_Usuario As String
    Public Property Bita_Ejecuta As String
    Public Property Bita_Descripcion As String
    Public Property Bita_NombrePc As String

    ''' <summary>Writes one row of the user log from the Bita_ fields.</summary>
    Public Sub InsertBitacoraUsuarios()
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cm As New SqlCommand("sp_InsertBitacoraUsuarios_", cn) With {.CommandType = CommandType.StoredProcedure}
            cm.Parameters.AddWithValue("@FECHA", Bita_Fecha)
            cm.Parameters.AddWithValue("@HORA", Bita_Hora)
            cm.Parameters.AddWithValue("@USUARIO", Bita_Usuario)
            cm.Parameters.AddWithValue("@EJECUTA", Bita_Ejecuta)
            cm.Parameters.AddWithValue("@DESCRIPCION", Bita_Descripcion)
            cm.Parameters.AddWithValue("@NOMBRE_PC", If(Bita_NombrePc, ""))
            cn.Open()
            cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>True when the installation lets the user choose the operation (the INVERT flag of the system).</summary>
    Public Shared Function GetEsInvert() As Boolean
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cm As New SqlCommand("sp_GetEsInvert_", cn) With {.CommandType = CommandType.StoredProcedure}
            cn.Open()
            Return CBool(cm.ExecuteScalar())
        End Using
    End Function

    ''' <summary>The key of the user's profile, "" when the user has none.</summary>
    Public Shared Function GetClavePerfilUsuario(ByVal Login As String) As String
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cm As New SqlCommand("sp_CLS_PARAMETROS_GetClavePerfilUsuario_", cn) With {.CommandType = CommandType.StoredProcedure}
            cm.Parameters.AddWithValue("@LOGIN", Login)
            cn.Open()
            Return Convert.ToString(cm.ExecuteScalar())
        End Using
    End Function
End Class
End Namespace
