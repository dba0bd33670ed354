' Startup for the settlement program: loads the configuration and checks both databases, sets
' es-MX culture, authenticates the login given on the command line, then opens one form chosen by
' an optional code. GetConfiguracionGeneral fills gCONFIG and CONFIG and first sets
' CONN_STRING_SIST to the Estuder connection string. After a successful login, Main switches it to
' the system connection string, so later catalog calls use that database. A failed configuration
' check, a rejected login or too few arguments ends the program before any form opens.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.CALCULO.FINIQUITOS
Module SUB_MAIN

    Public Sub Main(ByVal aArrgs() As String)
        ' Unhandled exceptions on the UI thread show the standard exception dialog. Choosing Abort
        ' quits the application; any other choice keeps it running.
        AddHandler Application.ThreadException, Sub(sender, e) If New ThreadExceptionDialog(e.Exception).ShowDialog() = DialogResult.Abort Then Application.Exit()

        Dim F As Form
        Dim Forma As String = String.Empty

        Try

            If Not GetConfiguracionGeneral() Then End

            ' Set before any form opens, because date strings built as day/month/year elsewhere
            ' are parsed with this culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            ' The first argument is the login, the second the password, and an optional third
            ' selects the form.
            If aArrgs.Length > 1 Then
                Dim Login As String = aArrgs(0)
                Dim Pass As String = aArrgs(1)
                If aArrgs.Length > 2 Then
                    Forma = aArrgs(2)
                End If

                If CLS_USUARIO.ExistUsuario_(Login, Pass) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(Login)
                    ' The system connection string replaces the SIST value only after the login is
                    ' accepted.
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

            ' The code is upper-cased and trimmed. "00" to "04" open the same forms as "60" to
            ' "64", and a missing or unknown code opens NC620010. Example: the arguments login,
            ' pass, "desafiniquitos" open DESACUMULA_FINIQUITO.
            Select Case Forma.ToUpper.Trim
                Case "00" : F = New NC600010
                Case "01" : F = New NC610010
                Case "02" : F = New NC620010
                Case "03" : F = New NC630010
                Case "04" : F = New NC640010
                Case "51" : F = New NC510012
                Case "60" : F = New NC600010
                Case "61" : F = New NC610010
                Case "62" : F = New NC620010
                Case "63" : F = New NC630010
                Case "64" : F = New NC640010
                Case "65" : F = New NC650010
                Case "DESAFINIQUITOS" : F = New DESACUMULA_FINIQUITO
                Case "66" : F = New NC660010
                Case Else
                    F = New NC620010
            End Select

            ' The form is modal, so Main reaches Finally and exits only after it is closed.
            F.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If Not F Is Nothing Then F.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the "Lorvavex" configuration and falls back to "Espirit" when no server is set. Then
    ''' it checks that the system and user databases open. Returns False when either fails.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim cnn As SqlClient.SqlConnection

        Try
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()

            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Espirit")
                gCONFIG.Read()
            End If

            ' BOOK, used by the folio routines, gets the system connection string, while SIST
            ' starts with the Estuder one.
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            ' CONFIG receives this configuration, and Main assigns it back to gCONFIG after login.
            CONFIG = gCONFIG

            Try
                cnn = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
                cnn.Open()
                cnn.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                If cnn IsNot Nothing Then cnn.Dispose()
            End Try

            Try
                cnn = New SqlClient.SqlConnection(gCONFIG.PassConnectionString)
                cnn.Open()
                cnn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                cnn.Close()
            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try

    End Function
End Module
End Namespace
