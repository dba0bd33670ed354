Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the screen code, as the menu passes them.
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
    ''' The screen for the menu's code: 873 the payroll detail, 874 that of settlements, 86B the
    ''' receipts, 995 the UUID synchronization; the other screens open by their own number. The
    ''' menu's 05, 05A, 09, 9Z, 9W, 16, 89, 90, 97, 98 and 997 have no screen in any part.
    ''' </summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "873" : Return New NR87A013 With {.Operacion_Origen = "N"}
            Case "874" : Return New NR87A013 With {.Operacion_Origen = "F"}
            Case "86B" : Return New NR850019 With {.Operacion_Origen = "N"}
            Case "995" : Return New NR990015
            Case "71" : Return New NR710010
            Case "72" : Return New NR720010
            Case "850015" : Return New NR850015
            Case "850016" : Return New NR850016 With {.Operacion_Origen = "N"}
            Case "850018" : Return New NR850018 With {.Operacion_Origen = "N"}
            Case "73" : Return New LORVAVEX.NR730011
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
