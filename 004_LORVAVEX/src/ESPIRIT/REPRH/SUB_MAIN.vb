Namespace ESPIRIT.REPRH
Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the screen code, as the menu passes them: 30 the expiry
    ''' report, 70 the catalog import, 71 the incidence import, 72 the catalog transfer.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)

        Dim F As Form
        Dim Forma As String = String.Empty

        Try

            If Not GetConfiguracionGeneral() Then End

            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            If aArrgs.Length > 1 Then
                Dim Login As String = aArrgs(0)
                Dim Pass As String = aArrgs(1)
                If aArrgs.Length > 2 Then
                    Forma = aArrgs(2)
                End If

                If CLS_USUARIO.ExistUsuario_(Login, Pass) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(Login)
                    CONFIG.CONN_STRING_SIST = CONFIG.SystemConnectionString
                    gCONFIG = CONFIG
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            F = GetForma(Forma)
            F.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If Not F Is Nothing Then F.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The screen for the menu's code: the menu's 70 (key 70IM) imports the catalogs; the other screens
    ''' open by their own number. The menu's other codes for this program (9F, 10, 17A, 40, 50, 60,
    ''' NR16) have no screen in any part; 20 is 010's NR200010.
    ''' </summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "30" : Return New NR300010
            Case "70" : Return New NR700010
            Case "71" : Return New NR710010
            Case "72" : Return New NR720010
            ' TODO #13: "20" (010's NR200010) once 010 builds it.
        End Select
    End Function

    ''' <summary>
    ''' Loads the "Lorvavex" configuration and falls back to "Espirit" when no server is set, as
    ''' the settlement program's start does. Returns False when no server is set.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        gCONFIG = New CLS_Config99("Lorvavex")
        gCONFIG.Read()
        If gCONFIG.Server = String.Empty Then
            gCONFIG = New CLS_Config99("Espirit")
            gCONFIG.Read()
        End If
        gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
        gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
        gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
        CONFIG = gCONFIG
        Return gCONFIG.Server <> String.Empty
    End Function
End Module
End Namespace
