Imports System.Data.SqlClient

Namespace Global.LORVAVEX.CONSOFT.Satelites.Facturak.Business
    ''' <summary>
    ''' The groups of stamped receipts (tables dbGRUPOSCOMPROBANTES: ID, IDGUARDATAPROJECT, NOMBRE,
    ''' DESCRIPCION, UUIDGRUPO; dbGRUPOSCOMPROBANTESDET: UUIDGRUPO, UUID) in the system database.
    ''' </summary>
    Public Class CLS_GruposComprobantesBAL

        ''' <summary>
        ''' The UUID of group IdGrupo of the project; a group not yet saved is saved with a new UUID
        ''' and the receipts' UUIDs.
        ''' </summary>
        Public Function ObtenerGrupoUUIDByUUID(ByVal IdGrupo As Integer, ByVal NombreGrupo As String, ByVal DescripcionGrupo As String, ByVal cadenaFacturas As List(Of String), ByVal IdGuardataProject As Integer) As String
            Using cn As New SqlConnection(CONFIG.SystemConnectionString)
                cn.Open()
                Dim cm As New SqlCommand("SELECT UUIDGRUPO FROM dbGRUPOSCOMPROBANTES WHERE ID = @ID AND IDGUARDATAPROJECT = @PROJECT", cn)
                cm.Parameters.AddWithValue("@ID", IdGrupo)
                cm.Parameters.AddWithValue("@PROJECT", IdGuardataProject)
                Dim uuid As Object = cm.ExecuteScalar()
                If uuid IsNot Nothing AndAlso Not IsDBNull(uuid) Then Return CStr(uuid)

                Dim grupo As String = Guid.NewGuid.ToString.ToUpper
                cm = New SqlCommand("INSERT INTO dbGRUPOSCOMPROBANTES (ID, IDGUARDATAPROJECT, NOMBRE, DESCRIPCION, UUIDGRUPO) VALUES (@ID, @PROJECT, @NOMBRE, @DESCRIPCION, @UUIDGRUPO)", cn)
                cm.Parameters.AddWithValue("@ID", IdGrupo)
                cm.Parameters.AddWithValue("@PROJECT", IdGuardataProject)
                cm.Parameters.AddWithValue("@NOMBRE", If(NombreGrupo, String.Empty))
                cm.Parameters.AddWithValue("@DESCRIPCION", If(DescripcionGrupo, String.Empty))
                cm.Parameters.AddWithValue("@UUIDGRUPO", grupo)
                cm.ExecuteNonQuery()
                For Each factura As String In If(cadenaFacturas, New List(Of String))
                    cm = New SqlCommand("INSERT INTO dbGRUPOSCOMPROBANTESDET (UUIDGRUPO, UUID) VALUES (@UUIDGRUPO, @UUID)", cn)
                    cm.Parameters.AddWithValue("@UUIDGRUPO", grupo)
                    cm.Parameters.AddWithValue("@UUID", factura)
                    cm.ExecuteNonQuery()
                Next
                Return grupo
            End Using
        End Function

    End Class
End Namespace
