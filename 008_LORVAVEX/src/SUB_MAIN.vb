Imports CrystalDecisions.ReportSource

Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the code, as the menu passes them. PRO01 shows the
    ''' supervisors' reports in the viewer, one after the other: the supervisors, then their
    ''' subordinates.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)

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

            Select Case Forma.ToUpper.Trim
                Case "PRO01"
                    For Each Reporte As ICachedReport In {New CachedReporteSupervisoresSub, New CachedReporteSubordinados}
                        Using frm As New CR_VISOR
                            frm.crvVisor.ReportSource = frm.ReporteLogon(Reporte.CreateReport())
                            frm.ShowDialog()
                        End Using
                    Next
            End Select

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        End Try
    End Sub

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
