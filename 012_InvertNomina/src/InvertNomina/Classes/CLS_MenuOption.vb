' Routes a menu key to the matching action in the payroll module, trimmed and upper-cased first.
' The action is one of three kinds: opening a modal form, running a check or maintenance routine
' from InvertNominaCore, or starting a separate executable with the logged-in user's login,
' password and a report or capture code. The CHKAUTO key is different: it runs the structure check
' headless and reports progress and errors over a named pipe to a waiting server. After that it
' ends the process. For every other key, PerformOption's catch block shows any uncaught exception
' and then terminates the whole application with End.
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports InvertNomina
Imports InvertNominaCore
Imports System.IO
Imports System.IO.Pipes
Imports System.Text
Namespace InvertNomina.Classes


    ''' <summary>
    ''' Menu option whose behaviour depends only on the key string handed to the constructor;
    ''' PerformOption is the single entry point, and every other member is a helper it calls.
    ''' </summary>
    Public Class CLS_MenuOption
        Inherits LORVAVEX.MINETRA.WinForms.Common.BaseMenuOptions
        ''' <summary>
        ''' Bare executable names, not full paths, so Process.Start resolves them at launch time;
        ''' nothing checks beforehand that the file exists, and a missing file surfaces as an
        ''' exception in PerformOption's catch.
        ''' </summary>
        Private Const CAPTURAS_INVERT As String = "CAPTURAS_INVERT.exe"
        Private Const FINIQUITOS_INVERT As String = "FINIQUITOS_INVERT.exe"
        Private Const REPNOM_INVERT As String = "RepNom_INVERT.exe"
        Private Const REPRH_INVERT As String = "RepRh_INVERT.exe"
        Private Const REPSUPERVISOR_INVERT As String = "REPSUPERVISOR_INVERT.exe"
        Private Const RESPALDO_INVERT As String = "RESPALDO_INVERT.exe"
        ''' <summary>
        ''' Assigned only in ExecuteCHKAUTO; SendMessage writes to it, so SendMessage can only be
        ''' used after that assignment and after Connect succeeds.
        ''' </summary>
        Private ClientStream As NamedPipeClientStream
        ''' <summary>
        ''' Pipe name used with the single-argument NamedPipeClientStream constructor, so the client
        ''' looks for this pipe on the local machine.
        ''' </summary>
        Public Const Server As String = "ConnectionServer"
        Public Sub New(ByVal MenuOptionKeys As String)
            ' The base class keeps the key; PerformOption reads it back through OptionKeys.
            MyBase.New(MenuOptionKeys)
        End Sub

        Public Overrides Sub PerformOption()
            Try
                ' Read once before the Select so every launcher case below forwards the same
                ' credentials, even for keys that never use them.
                Dim Usr As String = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login
                Dim Pwd As String = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password
                ' Trimming and upper-casing make matching tolerant: " 05a " selects the "05A"
                ' case.
                Select Case Me.OptionKeys.Trim().ToUpper
                    ' CreateFileMenu still runs when the user answers No, because
                    ' ExecuteInvertNominaCHK then returns without throwing; it is skipped only if
                    ' the check throws, since the rethrow jumps to the catch below.
                    Case "CHK_INVERT" : ExecuteInvertNominaCHK(0) : CreateFileMenu()
                    Case "CHK" : PruebaMenu() : CreateFileMenu()
                    ' Does not return here: ExecuteCHKAUTO always ends the process in its Finally
                    ' block.
                    Case "CHKAUTO" : ExecuteCHKAUTO()
                    Case "AAA" : Config()
                    ' m_ParameterList is passed as-is and may be Nothing; each helper decides what
                    ' a missing list means.
                    Case "AAB" : Import(m_ParameterList)
                    Case "AABAV" : Import_AV(m_ParameterList)
                    Case "AABTEST"
                        Dim xTest As New InvertNomina.Forms.xINC120010back()
                        xTest.ShowDialog()
                    Case "AAC" : ClearTables()
                    Case "AAD" : ActiveCargaInit()
                    Case "AAE" : ImportCatAcum(m_ParameterList)
                    Case "AAE2" : ImportCatAcumTXT(m_ParameterList)
                    Case "AAE3" : ImportCatAcumTXT2(m_ParameterList)
                    ' Same helper as "AAA" but with a non-zero type, which opens the alternate
                    ' configuration form.
                    Case "AAF" : Config(1)
                    Case "AAG" : Confronta()
                    Case "AAH" : Acumulados()
                    Case "AAI" : RecibosImportados(m_ParameterList)
                    Case "AAJ" : ComplementoVisor()
                    Case "AAK" : CalculaVNomina()
                    Case "AAL" : ConfrontaVisor()
                    Case "AAM" : ConsultaAnual()
                    Case "AAN" : ConsultaMensual()
                    Case "AAO" : ConsultaXML()
                    Case "AAP" : ConsultaTotalesCatalogSat()
                    Case "AAQ" : ConsultaSubsidioEmpleado()
                    Case "AAR" : MigracionEspirit()
                    Case "AAS" : Impuestos()
                    Case "AAT" : ImportaAutomatic()
                    Case "AAU" : ReporteCatalogoNominaORSat()
                    Case "AEA" : ConceptosVisor()
                    Case "AEB" : Duplicados()
                    Case "AEC" : UpdateFileReglas(m_ParameterList)
                    Case "AEC2" : UploadFileReglas()
                    Case "AED" : GetOnlyImpuestos()
                    Case "AEE" : ImportMax()
                    ' Launcher cases pass one space-separated argument string, so the target
                    ' program receives login, password and (usually) the menu code as separate
                    ' tokens in that order; "ABC" sends only the two credentials.
                    Case "ABC" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd}")
                    Case "PRO01" : System.Diagnostics.Process.Start(REPSUPERVISOR_INVERT, $"{Usr} {Pwd} PRO01")
                    Case "P20" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} P20")
                    Case "P21" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} P21")
                    Case "00" : System.Diagnostics.Process.Start(FINIQUITOS_INVERT, $"{Usr} {Pwd} 00")
                    Case "01" : System.Diagnostics.Process.Start(FINIQUITOS_INVERT, $"{Usr} {Pwd} 01")
                    Case "02" : System.Diagnostics.Process.Start(FINIQUITOS_INVERT, $"{Usr} {Pwd} 02")
                    Case "03" : System.Diagnostics.Process.Start(FINIQUITOS_INVERT, $"{Usr} {Pwd} 03")
                    Case "04" : System.Diagnostics.Process.Start(FINIQUITOS_INVERT, $"{Usr} {Pwd} 04")
                    Case "05" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 05")
                    Case "05A" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 05A")
                    Case "09" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 09")
                    Case "9F" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 9F")
                    Case "9Z" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 9Z")
                    Case "9W" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 9W")
                    Case "10" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 10")
                    Case "13" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 13")
                    Case "16" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 16")
                    Case "17A" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 17A")
                    Case "20" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 20")
                    ' Some keys forward a different code than their own: "20B" and "30R" send "20"
                    ' and "30" to RESPALDO_INVERT, "60HI" and "70IM" send "60" and "70" to
                    ' REPRH_INVERT, and "89AC" sends "89" to REPNOM_INVERT. The executable, not
                    ' the code, tells them apart from "20", "30", "60", "70" and "89".
                    Case "20B" : System.Diagnostics.Process.Start(RESPALDO_INVERT, $"{Usr} {Pwd} 20")
                    Case "30" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 30")
                    Case "30R" : System.Diagnostics.Process.Start(RESPALDO_INVERT, $"{Usr} {Pwd} 30")
                    Case "40" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 40")
                    Case "50" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 50")
                    Case "51" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 51")
                    Case "52" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 52")
                    Case "53" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 53")
                    Case "54" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 54")
                    Case "55" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 55")
                    Case "56" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 56")
                    Case "57" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 57")
                    Case "58" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 58")
                    Case "59" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 59")
                    Case "60" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 60")
                    Case "60HI" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 60")
                    Case "61" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 61")
                    Case "62" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 62")
                    Case "63" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 63")
                    Case "64" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 64")
                    Case "65" : System.Diagnostics.Process.Start(FINIQUITOS_INVERT, $"{Usr} {Pwd} 65")
                    Case "66" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 66")
                    Case "67" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 67")
                    Case "68" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 68")
                    Case "69" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 69")
                    Case "70" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 70")
                    Case "70IM" : System.Diagnostics.Process.Start(REPRH_INVERT, $"{Usr} {Pwd} 70")
                    Case "72" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 72")
                    Case "76" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 76")
                    Case "78" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 78")
                    Case "83" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 83")
                    Case "84" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 84")
                    Case "86B" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 86B")
                    Case "88" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 88")
                    Case "87" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 87")
                    Case "89" : System.Diagnostics.Process.Start(CAPTURAS_INVERT, $"{Usr} {Pwd} 89")
                    Case "89AC" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 89")
                    Case "90" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 90")
                    ' The executable name is written inline here rather than through one of the
                    ' constants above.
                    Case "92" : System.Diagnostics.Process.Start("DEM_INVERT.exe", $"{Usr} {Pwd} 92")
                    Case "93" : System.Diagnostics.Process.Start("DEM_INVERT.exe", $"{Usr} {Pwd} 93")
                    Case "97" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 97")
                    Case "98" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 98")
                    Case "873" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 873")
                    Case "874" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 874")
                    Case "995" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 995")
                    Case "997" : System.Diagnostics.Process.Start(REPNOM_INVERT, $"{Usr} {Pwd} 997")

                    ' Same effect as the other launchers: the file name and argument string are
                    ' only set through an explicit ProcessStartInfo instead of the two-string
                    ' overload.
                    Case "NR16" : System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo With {.FileName = REPRH_INVERT, .Arguments = $"{Usr} {Pwd} NR16"})

                    ' These three cases open their forms inline; the local variable names do not
                    ' follow the key letters.
                    Case "AAV"
                        Dim xAAV As New xINC370010()
                        xAAV.ShowDialog()
                    Case "AAW"
                        Dim xAAX As New xINC380011()
                        xAAX.ShowDialog()
                    Case "AAX"
                        Dim xAAY As New InvertNomina.Forms.NC610010()
                        xAAY.ShowDialog()

                    ' An unrecognised key only informs the user; it is not an exception and does
                    ' not end the application.
                    Case Else
                        MessageBox.Show("PerformOption: Opción seleccionada no existe.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Select
            Catch ex As Exception
                ' Shows the message together with the normalised key, then End stops the whole
                ' application immediately. This covers every failure that reaches this point, such
                ' as a missing executable or a check that throws.
                MessageBox.Show($"PerformOption: {ex.Message}: {Me.OptionKeys.Trim.ToUpper}")
                End
            End Try

        End Sub
        ''' <summary>
        ''' Declared as a Function with no return type or Return statement, so it yields the default
        ''' Nothing; the "CHK" case ignores the result and only relies on MenuInvert having run.
        ''' </summary>
        Function PruebaMenu()
            Dim bal As InvertNominaCore.BusinessLayer.CLS_CHKInvertNominaBAL
            bal = New InvertNominaCore.BusinessLayer.CLS_CHKInvertNominaBAL
            bal.MenuInvert()
        End Function

        ''' <summary>
        ''' Este método realiza las verificaciones que se cargan en la clase
        ''' CLS_CHKInvertNominaBAL basandose en las definiciones de Ensamble
        ''' de libro. Debido a ello las verificaciones pueden irse ampliando segun
        ''' las necesidades del módulo.
        ''' </summary>
        Private Sub ExecuteCHKAUTO()
            ' Order matters: Connect must complete before MenuInvert's progress events start
            ' calling SendMessage, and the handler is attached before the check begins so that no
            ' progress update is lost.
            Try
                ClientStream = New NamedPipeClientStream(Server)
                Dim bal As New InvertNominaCore.BusinessLayer.CLS_CHKInvertNominaBAL
                ' Connect with no timeout blocks until a server has created the pipe, so this
                ' process waits indefinitely if none exists.
                ClientStream.Connect()
                ' The BAL gets the executable's folder because no form is shown in this headless
                ' mode.
                bal.ApplicationPath = Application.StartupPath
                AddHandler bal.ProgressPercent, AddressOf ProgressPercent
                bal.ExecuteAssemblyBookStructure()
            Catch ex As Exception
                ' Errors are reported to the server as a tagged text message rather than a dialog,
                ' since this mode has no user watching.
                SendMessage($"[ERROR]:{ex.Message}")
            Finally
                ' Exits with code 0 on success and on failure alike; the server can only detect a
                ' failure from the "[ERROR]:" message.
                System.Environment.Exit(0)
            End Try
        End Sub

        ''' <summary>
        ''' Event handler for the BAL's progress event; for example, 42 becomes the text
        ''' "[PROGRESS]42" on the pipe.
        ''' </summary>
        Private Sub ProgressPercent(ByVal percent As Short)
            SendMessage("[PROGRESS]" + percent.ToString())
        End Sub

        ''' <summary>
        ''' Each message is written as raw bytes with no terminator, and only its prefix tells the
        ''' reader whether it is progress or an error. Encoding.ASCII turns any non-ASCII character,
        ''' such as an accented letter in an exception message, into "?".
        ''' </summary>
        Private Sub SendMessage(ByVal Message As String)
            Dim buffer As Byte() = Encoding.ASCII.GetBytes(Message)
            ClientStream.Write(buffer, 0, buffer.Length)
        End Sub

        ''' <summary>
        ''' Asks for confirmation, runs the structure check with the given TypeCHK and shows a
        ''' progress window while it runs. There is no Return statement, so the Boolean result is
        ''' always the default False, and the caller ignores it.
        ''' </summary>
        Private Function ExecuteInvertNominaCHK(Optional ByVal type As Integer = 0) As Boolean
            Dim xProgress As xFrmProgress = Nothing
            Try
                If MessageBox.Show(
                                    "Con este proceso verificará la estructura de las tablas que usa el Módulo de InvertNomina. El proceso puede tardar un par de minutos. ¿Confirma que desea ejecutar el proceso de verificación de tablas?",
                                    "Pregunta",
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question
                                  ) = Windows.Forms.DialogResult.Yes Then

                    Dim invertCHKBAL As New InvertNominaCore.BusinessLayer.CLS_CHKInvertNominaBAL
                    invertCHKBAL.TypeCHK = type
                    ' The progress window is built from the BAL's ProgressTable before the check
                    ' starts. It is shown modelessly, so the check keeps running on this thread
                    ' while the window is visible.
                    xProgress = New xFrmProgress(invertCHKBAL.ProgressTable)
                    xProgress.Show()
                    ' The completion message appears only for a positive result; zero or a
                    ' negative result ends the method without any message.
                    If invertCHKBAL.ExecuteAssemblyBookStructure() > 0 Then
                        MessageBox.Show(
                                    "Proceso terminado.",
                                    "Informacion",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information
                                 )
                    End If
                End If
            Catch ex As System.Exception
                ' Only the message survives the rethrow; the original exception type and stack
                ' trace are lost before PerformOption shows it and ends the application.
                Throw New Exception(ex.Message)
            Finally
                ' Closes the progress window on success and on failure; when the user declined,
                ' the window was never created and this step is skipped.
                If Not xProgress Is Nothing Then xProgress.Dispose()
            End Try
        End Function
        ''' <summary>
        ''' Type 0, the default used by "AAA", opens one configuration form; any other value, as
        ''' from "AAF", opens the other.
        ''' </summary>
        Private Sub Config(Optional Type As Integer = 0)
            If Type = 0 Then
                Dim xAAA As New InvertNomina.Forms.xINC100010()
                xAAA.ShowDialog()
            Else
                Dim xAAF As New InvertNomina.Forms.xINC100011()
                xAAF.ShowDialog()
            End If
        End Sub
        ''' <summary>
        ''' The three Ifs are independent checks on the list. Nothing opens xINC120010 at 1500 rows
        ''' per page. A first item of "1" opens xINC300010, and "2" opens xINC120010, each with rows
        ''' per page parsed from the second item. For example, {"2","500"} gives 500 rows. Any other
        ''' first value opens nothing.
        ''' </summary>
        Private Sub Import(m_ParameterList As System.Collections.Generic.List(Of String))
            Try
                If m_ParameterList Is Nothing Then
                    Dim xABB As New InvertNomina.Forms.xINC120010
                    xABB.RowsPerPage = 1500
                    xABB.ShowDialog()
                End If
                ' An empty list, a missing second item or a non-numeric row count throws here, and
                ' the catch below shows it as a warning instead of ending the application.
                If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = "1" Then
                    Dim xAAB As New InvertNomina.Forms.xINC300010
                    xAAB.RowsPerPage = Integer.Parse(m_ParameterList.Item(1))
                    xAAB.ShowDialog()
                End If
                If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = "2" Then
                    Dim xABB As New InvertNomina.Forms.xINC120010
                    xABB.RowsPerPage = Integer.Parse(m_ParameterList.Item(1))
                    xABB.ShowDialog()
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Only checks whether a list exists: any non-Nothing list, even an empty one, opens
        ''' xINC300011, and its contents are never read.
        ''' </summary>
        Private Sub Import_AV(m_ParameterList As System.Collections.Generic.List(Of String))
            If Not m_ParameterList Is Nothing Then
                Dim xAAO As New InvertNomina.Forms.xINC300011
                xAAO.ShowDialog()
            Else
                Dim xABB As New InvertNomina.Forms.xINC120010
                xABB.ShowDialog()
            End If
        End Sub
        Private Sub ImportCatAcum(m_ParameterList As System.Collections.Generic.List(Of String))
            Dim xAAE2 As New InvertNomina.Forms.xINC140010
            ' The String item is compared with the Integer 0, so VB converts it to a number first.
            ' "0" or " 0" turns ByRFC off, another number leaves the form's default, and
            ' non-numeric text or an empty list throws into PerformOption's handler.
            If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
                xAAE2.ByRFC = False
            End If
            xAAE2.ShowDialog()
        End Sub
        Private Sub ImportCatAcumTXT(m_ParameterList As System.Collections.Generic.List(Of String))
            Dim xAAE2 As New InvertNomina.Forms.xINC140011
            ' Same zero test and ByRFC rule as ImportCatAcum, applied to the TXT import form.
            If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
                xAAE2.ByRFC = False
            End If
            xAAE2.ShowDialog()
        End Sub
        Private Sub ImportCatAcumTXT2(m_ParameterList As System.Collections.Generic.List(Of String))
            Dim xAAE2 As New InvertNomina.Forms.xINC140012()
            ' Same zero test and ByRFC rule as ImportCatAcum, applied to the second TXT import
            ' form.
            If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
                xAAE2.ByRFC = False
            End If
            xAAE2.ShowDialog()
        End Sub
        ''' <summary>
        ''' The success message appears only after LimpiaTablas returns; if it throws, the exception
        ''' goes to PerformOption's handler instead.
        ''' </summary>
        Private Sub ClearTables()
            If MessageBox.Show(
                "Este proceso eliminara todo la información de InvertNomina. ¿Desea continuar?",
                "Información",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Information
                ) = Windows.Forms.DialogResult.Yes Then
                Dim bal As New InvertNominaCore.BusinessLayer.CLS_ImportNomiva_BAL()
                bal.LimpiaTablas()
                MessageBox.Show("Se Borro registro Correctamente",
                                "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
            End If

        End Sub
        ''' <summary>
        ''' Same confirm-then-run pattern as ClearTables; answering No changes nothing.
        ''' </summary>
        Private Sub ActiveCargaInit()
            If MessageBox.Show(
                "Este proceso activa cargar inicial, si tu tienes informacion anterior puede correr el riesgo de perderlo. ¿Desea continuar?",
                "Información",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Information
                ) = Windows.Forms.DialogResult.Yes Then
                Dim bal As New InvertNominaCore.BusinessLayer.CLS_BitacoraImportacion_BAL()
                bal.ActiveCargaInit()
                MessageBox.Show("Carga Inicial Activa",
                                "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
            End If
        End Sub
        Private Sub Confronta()
            Dim AAG As New InvertNomina.Forms.xINC150010()
            AAG.ShowDialog()
        End Sub
        Private Sub Acumulados()
            Dim AAH As New InvertNomina.Forms.xINC160010()
            AAH.ShowDialog()

        End Sub
        ''' <summary>
        ''' Writes the embedded ParametrosInvertNomina resource to disk as
        ''' ParametrosInvertNomina.xml. Both "CHK_INVERT" and "CHK" call it after their check.
        ''' </summary>
        Private Sub CreateFileMenu()
            Dim fileContent As String = My.Resources.ParametrosInvertNomina
            ' Only the literal "@>" followed by whitespace and "<" is collapsed, and the "@" is
            ' dropped too: "x@>\r\n  <y" becomes "x><y". Whitespace between ordinary tags is left
            ' untouched.
            fileContent = System.Text.RegularExpressions.Regex.Replace(fileContent, "@>\s+<", "><", System.Text.RegularExpressions.RegexOptions.None)
            ' The file goes to the current working directory, which is not necessarily
            ' Application.StartupPath as used by ExecuteCHKAUTO. The StreamWriter replaces any
            ' existing file of that name.
            Dim sw As New StreamWriter(System.IO.Path.Combine(Environment.CurrentDirectory, $"ParametrosInvertNomina.xml"))
            sw.Write(fileContent)
            sw.Close()
        End Sub
        Private Sub RecibosImportados(m_ParameterList As System.Collections.Generic.List(Of String))
            Dim xACC1 As New InvertNomina.Forms.xINC170010()
            ' Origen is set only when the first item compares numerically equal to 0, so the value
            ' assigned is always a zero such as "0"; otherwise the form keeps its own default.
            ' Non-numeric text throws.
            If Not m_ParameterList Is Nothing AndAlso m_ParameterList(0) = 0 Then
                xACC1.Origen = m_ParameterList(0)
            End If
            xACC1.ShowDialog()

        End Sub
        ''' <summary>
        ''' Like most helpers below, this opens one form with ShowDialog, which blocks the menu
        ''' until the user closes it.
        ''' </summary>
        Private Sub ComplementoVisor()

            Dim xACC1 As New InvertNomina.Forms.xINC180010()
            xACC1.ShowDialog()
        End Sub
        Private Sub CalculaVNomina()

            Dim xACC1 As New InvertNomina.Forms.xINC190010()
            xACC1.ShowDialog()
        End Sub
        Private Sub ConfrontaVisor()
            Dim xACC As New InvertNomina.Forms.xINC200010()
            xACC.ShowDialog()
        End Sub
        Private Sub ConsultaAnual()
            Dim xACC As New InvertNomina.Forms.xINC210010()
            xACC.ShowDialog()
        End Sub
        Private Sub ConsultaMensual()
            Dim xACC As New InvertNomina.Forms.xINC220010()
            xACC.ShowDialog()
        End Sub
        Private Sub ConsultaXML()
            Dim xACC As New InvertNomina.Forms.xINC230010()
            xACC.ShowDialog()
        End Sub
        Private Sub ConsultaTotalesCatalogSat()
            Dim xACC As New InvertNomina.Forms.xINC250010()
            xACC.ShowDialog()
        End Sub
        Private Sub MigracionEspirit()
            Dim xACC As New InvertNomina.Forms.xINC260010()
            xACC.ShowDialog()
        End Sub
        Private Sub ConsultaSubsidioEmpleado()
            Dim xACC As New InvertNomina.Forms.xINC270010()
            xACC.ShowDialog()
        End Sub
        Private Sub Impuestos()
            Dim xACC As New InvertNomina.Forms.xINC290010()
            xACC.ShowDialog()
        End Sub
        ''' <summary>
        ''' Opens the same form as Import's "1" branch, but without setting RowsPerPage, so the
        ''' form's default applies.
        ''' </summary>
        Private Sub ImportaAutomatic()
            Dim xACC As New InvertNomina.Forms.xINC300010()
            xACC.ShowDialog()
        End Sub
        Private Sub ReporteCatalogoNominaORSat()
            Dim xACC As New InvertNomina.Forms.xINC310010()
            xACC.ShowDialog()

        End Sub
        Private Sub ConceptosVisor()
            Dim xACC As New InvertNomina.Forms.xINC320010()
            xACC.ShowDialog()
        End Sub
        Private Sub Duplicados()
            Dim xACC As New InvertNomina.Forms.xINC340010()
            xACC.ShowDialog()
        End Sub
        Private Sub GetOnlyImpuestos()
            Dim xACC As New InvertNomina.Forms.xINC350010()
            xACC.ShowDialog()
        End Sub
        Private Sub ImportMax()
            Dim xAEE As New InvertNomina.Forms.xINC360010()
            xAEE.ShowDialog()
        End Sub
        ''' <summary>
        ''' The first list item is passed to the BAL as the file to process, and the confirmation is
        ''' shown after the update returns. A Nothing list or an empty first item does nothing and
        ''' shows no message.
        ''' </summary>
        Private Sub UpdateFileReglas(m_ParameterList As System.Collections.Generic.List(Of String))

            If Not m_ParameterList Is Nothing Then

                ' An empty list throws here and ends up in PerformOption's handler, which ends the
                ' application.
                If m_ParameterList.Item(0).Length > 0 Then
                    Dim processFile = m_ParameterList.Item(0)
                    Dim bal As New InvertNominaCore.BusinessLayer.ReglasConceptosVisor_BAL
                    bal.UpDateCatConceptVisorSAt(processFile)
                    MessageBox.Show("Importación actualizada", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Unlike UpdateFileReglas, this takes no parameters and leaves the choice of file to the
        ''' form it opens.
        ''' </summary>
        Private Sub UploadFileReglas()
            Dim A As New InvertNomina.Forms.xINC500010()
            A.ShowDialog()
        End Sub

    End Class
End Namespace
