Imports System.Windows.Forms

Namespace LORVAVEX.PROCNASA.Classes
    ''' <summary>
    ''' The start the programs share, as the settlement program's SUB_MAIN does it: the configuration,
    ''' the user of the arguments (login, password and the code the menu passes), then the screen for
    ''' the code.
    ''' </summary>
    Public Class CLS_INICIO

        ''' <summary>
        ''' Shows the screen that Screen gives for the code of the arguments (none: nothing), once the
        ''' start has checked the configuration and the user.
        ''' </summary>
        Public Shared Sub Run(ByVal aArrgs() As String, ByVal Screen As Func(Of String, Form))
            Dim F As Form
            Try
                F = Screen(Start(aArrgs))
                If F IsNot Nothing Then F.ShowDialog()
            Catch ex As Exception
                MessageBox.Show("Main : " & ex.Message)
            Finally
                If F IsNot Nothing Then F.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the code of the arguments (empty when none). The process ends if the configuration
        ''' fails, fewer than two arguments are given or the user is not registered.
        ''' </summary>
        Public Shared Function Start(ByVal aArrgs() As String) As String
            AddHandler Application.ThreadException, Sub(sender, e) If New ThreadExceptionDialog(e.Exception).ShowDialog() = DialogResult.Abort Then Application.Exit()
            If Not GetConfiguracionGeneral() Then Environment.Exit(0)

            ' es-MX sets the day/month order used when date strings are parsed.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            If aArrgs.Length < 2 Then
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Environment.Exit(0)
            End If
            If Not CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Environment.Exit(0)
            End If
            [GLOBAL].gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
            [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString
            [GLOBAL].gCONFIG = [GLOBAL].CONFIG
            Return If(aArrgs.Length > 2, aArrgs(2), String.Empty)
        End Function

        ''' <summary>
        ''' Loads the "Lorvavex" configuration and falls back to "Espirit" when no server is set.
        ''' Returns False when no server is set.
        ''' </summary>
        Public Shared Function GetConfiguracionGeneral() As Boolean
            [GLOBAL].gCONFIG = New CLS_Config99("Lorvavex")
            [GLOBAL].gCONFIG.Read()
            If [GLOBAL].gCONFIG.Server = String.Empty Then
                [GLOBAL].gCONFIG = New CLS_Config99("Espirit")
                [GLOBAL].gCONFIG.Read()
            End If
            [GLOBAL].gCONFIG.CONN_STRING_SIST = [GLOBAL].gCONFIG.EstuderConnectionString
            [GLOBAL].gCONFIG.CONN_STRING_PASS = [GLOBAL].gCONFIG.PassConnectionString
            [GLOBAL].gCONFIG.CONN_STRING_BOOK = [GLOBAL].gCONFIG.SystemConnectionString
            [GLOBAL].CONFIG = [GLOBAL].gCONFIG
            Return [GLOBAL].gCONFIG.Server <> String.Empty
        End Function
    End Class
End Namespace
