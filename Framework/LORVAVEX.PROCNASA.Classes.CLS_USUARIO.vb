Imports System.Data.SqlClient

Namespace LORVAVEX.PROCNASA.Classes
    ''' <summary>
    ''' A user of the Pass database (table USUARIOS), looked up by login.
    ''' </summary>
    Public Class CLS_USUARIO
        Public Property Login As String
        Public Password As String
        Public Iniciales As String
        Public Nombre As String
        ''' <summary>The PERMISO column: ADMIN, or one letter an action (S grants it), the first for action 1.</summary>
        Public Permisos As String

        ''' <summary>True when the user may carry out the action (its number, as the screens give it).</summary>
        Public ReadOnly Property Permiso(ByVal Accion As Integer) As Boolean
            Get
                Return Permisos = "ADMIN" OrElse (Accion >= 1 AndAlso Accion <= Len(Permisos) AndAlso Mid(Permisos, Accion, 1) = "S")
            End Get
        End Property

        ''' <summary>True when the login and password stand in USUARIOS.</summary>
        Public Shared Function ExistUsuario_(ByVal Login As String, ByVal Password As String) As Boolean
            Using cn As New SqlConnection([GLOBAL].gCONFIG.PassConnectionString)
                Dim cm As New SqlCommand("SELECT COUNT(*) FROM USUARIOS WHERE LOGIN = @LOGIN AND PASSWORD = @PASSWORD", cn)
                cm.Parameters.AddWithValue("@LOGIN", Login)
                cm.Parameters.AddWithValue("@PASSWORD", Password)
                cn.Open()
                Return CInt(cm.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>The user with this login, or Nothing.</summary>
        Public Shared Function GetUsuaurioByLogin_(ByVal Login As String) As CLS_USUARIO
            Using cn As New SqlConnection([GLOBAL].gCONFIG.PassConnectionString)
                Dim cm As New SqlCommand("SELECT LOGIN, PASSWORD, INICIALES, NOMBRE, PERMISO FROM USUARIOS WHERE LOGIN = @LOGIN", cn)
                cm.Parameters.AddWithValue("@LOGIN", Login)
                cn.Open()
                Using dr As SqlDataReader = cm.ExecuteReader()
                    If Not dr.Read() Then Return Nothing
                    Return New CLS_USUARIO With {.Login = CStr(dr(0)), .Password = CStr(dr(1)), .Iniciales = Convert.ToString(dr(2)),
                                                 .Nombre = Convert.ToString(dr(3)), .Permisos = Convert.ToString(dr(4))}
                End Using
            End Using
        End Function
    End Class
End Namespace
