Imports System.IO
Imports InvertNomina.Classes
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.ESPIRIT.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>012 InvertNomina: the menu's options and what its screens show, on the SQL Server stand-in.</summary>
<Collection("SqlServer")>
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

    ''' <summary>The accumulations screen (AAH): the worker typed in, then its monthly totals per concept.</summary>
    <Fact>
    Public Sub AWorkersMonthlyTotalsComeWithItsData()
        Dim trabajador As DataRow = New CLS_ABCTrabajadoresBAL().GetTrabDataBasic("1001").Rows.Cast(Of DataRow).Single()
        Assert.Equal("EMPRESA DEMO SA DE CV", CStr(trabajador("txt204")))
        Assert.Equal("ADMINISTRACION", CStr(trabajador("txt2")))

        Dim meses As DataTable = New CLS_AcumuladosMensualBAL().GetAcum("1001", CStr(trabajador("cve340")), "2024", "INVERT")
        Dim isr As DataRow = meses.Select("CLAVE_CONCEPTO = '51'").Single()
        Assert.Equal("ISR", CStr(isr("txt79")))
        Assert.Equal(512.4D, CDec(isr("Enero")))
        Assert.Empty(New CLS_AcumuladosMensualBAL().GetAcum("1001", "01", "2023", "INVERT").Rows)
    End Sub
End Class
