Namespace Global.LORVAVEX.CONSOFT.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>
    ''' The client's settings (table dbCLIENTCONFIG: CLAVE, VALOR) of the system database.
    ''' </summary>
    Public Class CLS_ClientConfiguration

        ''' <summary>The programs' background image is the file FileName.</summary>
        Public Sub InstallBackgroundImage(ByVal FileName As String)
            Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                cn.Open()
                Dim cm As New SqlClient.SqlCommand("DELETE FROM dbCLIENTCONFIG WHERE CLAVE = 'BACKGROUNDIMAGE'", cn)
                cm.ExecuteNonQuery()
                cm = New SqlClient.SqlCommand("INSERT INTO dbCLIENTCONFIG (CLAVE, VALOR) VALUES ('BACKGROUNDIMAGE', @VALOR)", cn)
                cm.Parameters.AddWithValue("@VALOR", FileName)
                cm.ExecuteNonQuery()
            End Using
        End Sub

    End Class
End Namespace
