Imports InvertNomina.Classes

Namespace InvertNomina
Module SUB_MAIN

    ''' <summary>
    ''' Arguments, as the menu entries of the table check give them (&amp;USR &amp;PASS KEY
    ''' parameters): login, password and, optionally, the option to run with its parameters.
    ''' Without arguments the user logs in through the login window; without an option the
    ''' program's menu opens. The process ends if the user is not registered.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)
        AddHandler Application.ThreadException, Sub(sender, e) If New ThreadExceptionDialog(e.Exception).ShowDialog() = DialogResult.Abort Then Application.Exit()
        Try
            CLS_INICIO.GetConfiguracionGeneral()
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            ' es-MX, as CLS_INICIO.Start sets it for the other programs: pesos, and the day/month order of dates.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            Application.EnableVisualStyles()
            Dim Login As String = String.Empty
            Dim Pass As String = String.Empty
            If aArrgs.Length > 1 Then
                Login = aArrgs(0)
                Pass = aArrgs(1)
            ElseIf Not Forms.xMenu.AskLogin(Login, Pass) Then
                End
            End If

            If Not CLS_USUARIO.ExistUsuario_(Login, Pass) Then
                MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(Login)

            If aArrgs.Length > 2 Then
                Call New CLS_MenuOption(String.Join(" ", aArrgs.Skip(2))).PerformOption()
            Else
                Application.Run(New Forms.xMenu)
            End If
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        End Try
    End Sub
End Module
End Namespace
