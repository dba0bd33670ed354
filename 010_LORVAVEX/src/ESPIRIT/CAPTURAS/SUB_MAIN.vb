Namespace ESPIRIT.CAPTURAS
Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and an optional screen code, as the menu passes them. Code NN
    ''' opens NCNN0010, P2x the NP2x0010 screens; a screen that no code and no other screen opens is
    ''' opened by its own number. With no code, the employee capture NC100010 opens.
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

    ''' <summary>The screen for the menu's code; an empty or unknown code gives NC100010.</summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "63" : Return New NC630010
            Case "64" : Return New NC640010
            Case "84" : Return New NC840010
            Case "86" : Return New NC860010
            ' TODO #10: "30" (NC300010) and the other screens, and NC100010 with no code, once they compile.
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
