Namespace BusinessLayer

    ''' <summary>
    ''' The profiles' permissions (dbPERFILES_DET: CLAVE_PERFIL, ID the menu option, PERMISO) on the
    ''' options of a program's menu (dbMENU).
    ''' </summary>
    Public Class CLS_PermissionBAL

        ''' <summary>Every profile gets a permission row, not granted, for each Espirit option lacking one.</summary>
        Public Sub VerifyEspiritPermissions()
            VerifyPermissions("Espirit")
        End Sub

        ''' <summary>The same for the options of Estuder.</summary>
        Public Sub VerifyEstuderPermissions()
            VerifyPermissions("Estuder")
        End Sub

        Private Sub VerifyPermissions(ByVal ProgramCode As String)
            Try
                Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                    Dim cm As New SqlClient.SqlCommand("INSERT INTO dbPERFILES_DET (CLAVE_PERFIL, ID, PERMISO) " &
                        "SELECT P.CLAVE_PERFIL, M.Id, 0 FROM dbPERFILES P, dbMENU M WHERE M.ProgramCode = @ProgramCode AND M.OptionType <> 'MENU' " &
                        "AND NOT EXISTS (SELECT 1 FROM dbPERFILES_DET D WHERE D.CLAVE_PERFIL = P.CLAVE_PERFIL AND D.ID = M.Id)", cn)
                    cm.Parameters.AddWithValue("@ProgramCode", ProgramCode)
                    cn.Open()
                    cm.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_PermissionBAL.Verify{0}Permissions: {1}", ProgramCode, ex.Message), ex)
            End Try
        End Sub

    End Class
End Namespace
