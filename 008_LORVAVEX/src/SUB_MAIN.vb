Imports CrystalDecisions.ReportSource

Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the code, as the menu passes them. PRO01 shows the
    ''' supervisors' reports in the viewer, one after the other: the supervisors, then their
    ''' subordinates.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)

        Try
            Select Case CLS_INICIO.Start(aArrgs).ToUpper.Trim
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
End Module
