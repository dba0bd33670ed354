Imports System.IO
Imports InvertNomina.Classes
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>012 InvertNomina: the menu's options.</summary>
Public Class Part012Tests
    ''' <summary>
    ''' Key 60 starts the capture program from the working folder with the user, the password and
    ''' the code (here a script of that name that writes down its arguments).
    ''' </summary>
    <Fact>
    Public Sub AKeyStartsItsProgramWithUserPasswordAndCode()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "Part012-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim program As String = Path.Combine(folder, "CAPTURAS_INVERT.exe")
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$@"" > args.tmp && mv args.tmp args.txt" & vbLf)
        Process.Start("chmod", "+x " & program).WaitForExit()
        Dim previous As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = folder
            LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = New CLS_USUARIO With {.Login = "user", .Password = "password"}
            Call New CLS_MenuOption("60").PerformOption()
            Dim args As String = Path.Combine(folder, "args.txt")
            Dim until As Date = Date.Now.AddSeconds(20)
            Do Until File.Exists(args) OrElse Date.Now > until
                Threading.Thread.Sleep(100)
            Loop
            Assert.Equal("user password 60", File.ReadAllText(args).Trim())
        Finally
            Environment.CurrentDirectory = previous
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
