' Builds the main window: a multi-column list of option keys, a parameters box and an Ejecutar
' button. Running a key either opens the xINC310020 report as a modal dialog or passes the key and
' the typed parameters to CLS_MenuOption.PerformOption. AskLogin is a separate shared dialog that
' Main calls before the menu exists.
Imports InvertNomina.Classes

Namespace InvertNomina.Forms
''' <summary>
''' The program's menu: the keys that CLS_MenuOption.PerformOption runs, and the report screen
''' xINC310020 that no key opens. Choosing a key (with the parameters typed beside it, e.g. AAB
''' with "1 2000") runs it.
''' </summary>
Public Class xMenu
    Inherits Form

    ''' <summary>
    ''' The constructor splits this string on single spaces, so a key can't contain a space, and the
    ''' order here is the list's order.
    ''' </summary>
    Private Const Keys As String = "CHK_INVERT CHK CHKAUTO AAA AAB AABAV AABTEST AAC AAD AAE AAE2 AAE3 AAF AAG AAH AAI AAJ AAK AAL AAM AAN AAO AAP AAQ AAR AAS AAT AAU AEA AEB AEC AEC2 AED AEE ABC PRO01 P20 P21 00 01 02 03 04 05 05A 09 9F 9Z 9W 10 13 16 17A 20 20B 30 30R 40 50 51 52 53 54 55 56 57 58 59 60 60HI 61 62 63 64 65 66 67 68 69 70 70IM 72 76 78 83 84 86B 88 87 89 89AC 90 92 93 97 98 873 874 995 997 NR16 AAV AAW AAX xINC310020"

    Private ReadOnly ListOptions As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False, .MultiColumn = True, .ColumnWidth = 90}
    Private ReadOnly TextParameters As New TextBox With {.Dock = DockStyle.Fill}
    Private WithEvents ButtonRun As New Button With {.Text = "Ejecutar", .Dock = DockStyle.Right}

    Public Sub New()
        Text = String.Format("InvertNomina - {0}", gUSUARIO.Login)
        Size = New Size(640, 420)
        StartPosition = FormStartPosition.CenterScreen
        ListOptions.Items.AddRange(Keys.Split(" "c))
        Dim bottom As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        bottom.Controls.Add(TextParameters)
        bottom.Controls.Add(New Label With {.Text = "Parámetros:", .Dock = DockStyle.Left, .Width = 80, .TextAlign = ContentAlignment.MiddleLeft})
        bottom.Controls.Add(ButtonRun)
        ' The Fill list is added before the bottom panel, so the panel docks first and the list
        ' gets only the space that is left. The panel's own children follow the same rule.
        Controls.Add(ListOptions)
        Controls.Add(bottom)
        ' A double click runs the key through the same handler as the button, and AcceptButton
        ' makes Enter do the same.
        AddHandler ListOptions.DoubleClick, AddressOf ButtonRun_Click
        AcceptButton = ButtonRun
    End Sub

    ''' <summary>Runs the chosen key.</summary>
    Private Sub ButtonRun_Click(sender As Object, e As EventArgs) Handles ButtonRun.Click
        If ListOptions.SelectedItem Is Nothing Then Return
        Dim key As String = ListOptions.SelectedItem.ToString()
        ' xINC310020 bypasses CLS_MenuOption. It is shown modally, and Using disposes it when it
        ' closes.
        If key = "xINC310020" Then
            Using f As New VeltaRix.Forms.xINC310020
                f.ShowDialog()
            End Using
        Else
            ' The key and the box's text are joined with one space, the same "KEY parameters" form
            ' Main builds from its arguments.
            Call New CLS_MenuOption(key & " " & TextParameters.Text).PerformOption()
        End If
    End Sub

    ''' <summary>Asks for the login and password; False when the user cancels.</summary>
    Public Shared Function AskLogin(ByRef Login As String, ByRef Password As String) As Boolean
        Using f As New Form With {.Text = "InvertNomina", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                  .ClientSize = New Size(280, 110), .MaximizeBox = False, .MinimizeBox = False}
            Dim textLogin As New TextBox With {.Location = New Point(100, 12), .Width = 165}
            Dim textPassword As New TextBox With {.Location = New Point(100, 42), .Width = 165, .UseSystemPasswordChar = True}
            Dim ok As New Button With {.Text = "Entrar", .Location = New Point(110, 75), .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Cancelar", .Location = New Point(190, 75), .DialogResult = DialogResult.Cancel}
            f.Controls.AddRange(New Control() {New Label With {.Text = "Usuario:", .Location = New Point(12, 15)}, textLogin,
                                               New Label With {.Text = "Contraseña:", .Location = New Point(12, 45)}, textPassword, ok, cancel})
            f.AcceptButton = ok
            f.CancelButton = cancel
            ' Cancel, Esc or closing the window returns False and leaves Login and Password
            ' unchanged.
            If f.ShowDialog() <> DialogResult.OK Then Return False
            Login = textLogin.Text
            Password = textPassword.Text
            Return True
        End Using
    End Function
End Class
End Namespace
