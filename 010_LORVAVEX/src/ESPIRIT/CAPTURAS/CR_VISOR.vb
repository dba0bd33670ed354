Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.CorpAccess
Imports System.Windows.Forms

Namespace ESPIRIT.CAPTURAS
Public Class CR_VISOR

    ''' <summary>
    ''' Any error during load is shown in a message box and the form still opens.
    ''' </summary>
    Private Sub CR_VISOR_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            HideCrStatusBar_()
            SetCrToolBar_()
            ' Exports open the document directly unless the user clears this box.
            chkAbrirExportacion.Checked = True
            Dim rptCompraSimple As CrystalDecisions.CrystalReports.Engine.ReportDocument = crvVisor.ReportSource
        Catch ex As Exception
            MessageBox.Show("CR_VISOR_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        ' The viewer's own print button is hidden in the designer, so this button is the only way
        ' to print.
        Me.crvVisor.PrintReport()
    End Sub

    Private Sub btnCerrar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Mono closes no form while another one shown modally is the active form, as the screen behind is once typing
        ' gave it the X keyboard: the result ends the viewer's loop all the same, as Close does on .NET.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Shown by ShowDialog, the viewer is closed and its loop ends; disposed within that loop, Mono
        ' would wait on for the quit that the destroyed window posts to itself, which it drops once X
        ' has told the window gone, and the screen behind would stay disabled.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub HideCrStatusBar_()
        '*******************************************************************
        '               Sentencia para ocultar la barra
        '                   de estado de CrystalReportVisor
        ' NOTA: El control del StatusBar del entorno de CrystalReportsVisor se llama
        '       'staCrStatusBar' casualidad y NO todos se llaman de la misma manera,
        '       además no se encuentra en los las propiedades del mismo control
        '       y por eso debe ocultarse en tiempo de ejecución ....
        '*******************************************************************
        Dim staCrStatusBar As New StatusBar

        For Each staCrStatusBar_ As Object In crvVisor.Controls
            ' The temporary StatusBar exists only to supply the type for this test. The match is
            ' on exact type, so a control derived from StatusBar is not hidden, and only the first
            ' match in the viewer's controls is hidden.
            If staCrStatusBar_.GetType Is staCrStatusBar.GetType Then
                ' The viewer's own status bar is kept in the field, so disposing the temporary one
                ' below does not touch it.
                Me.staCrStatusBar = CType(staCrStatusBar_, StatusBar)
                Me.staCrStatusBar.Visible = False
                Exit For
            End If
        Next

        staCrStatusBar.Dispose()
        staCrStatusBar = Nothing
    End Sub

    Private Sub SetCrToolBar_()
    End Sub

    Public Function ReporteLogon(ByVal reporte As CrystalDecisions.CrystalReports.Engine.ReportDocument) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim Tablas As CrystalDecisions.CrystalReports.Engine.Tables
        Dim Tabla As CrystalDecisions.CrystalReports.Engine.Table
        Dim LogOnInfo As CrystalDecisions.Shared.TableLogOnInfo
        Dim ConnInfo As CrystalDecisions.Shared.ConnectionInfo

        Try
            Cursor.Current = Cursors.WaitCursor

            ' Para cambiar el Server a donde se conectara los reportes (Produccion, Desarrollo, ...)
            '   Debe alterar el archivo de configuracion (CorpAccess.config)
            ' Para que no pida los datos cada vez que se llama a un reporte (Si pide los datos,
            ' impide que se abra el reporte sin interaccion del usuario, es decir MODO DESATENDIDO)
            '   Debe alterar el archivo de configuracion (CorpAccess.config)
            ConnInfo = New CrystalDecisions.Shared.ConnectionInfo
            ConnInfo.ServerName = gCONFIG.Server       'Server (Produccion, Desarrollo, ...)
            ConnInfo.DatabaseName = gCONFIG.DbSystem 'Database (Comercial, ...)
            ConnInfo.UserID = gCONFIG.Username
            ConnInfo.Password = gCONFIG.Password

            Tablas = reporte.Database.Tables
            For Each Tabla In Tablas
                LogOnInfo = Tabla.LogOnInfo
                ' One ConnectionInfo is shared by every table, so all tables get the same server,
                ' database and credentials from gCONFIG.
                LogOnInfo.ConnectionInfo = ConnInfo
                Tabla.ApplyLogOnInfo(LogOnInfo)
            Next
            Cursor.Current = Cursors.Default
            Return reporte
        Catch ex As CrystalDecisions.CrystalReports.Engine.DataSourceException
            MessageBox.Show("ReporteLogon :" & ex.Message)
        End Try
        ' Reached only after a DataSourceException, so callers must expect Nothing. Any other
        ' exception is not caught here and reaches the caller.
        Return Nothing
    End Function

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Dim Reporte As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim exportFile As New SaveFileDialog
        Dim rutaArchivo As String

        Try
            ' ReportSource must be a ReportDocument; anything else makes the cast throw, and the
            ' message box below shows the error.
            Reporte = CType(Me.crvVisor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)

            ' When checked, no file dialog is shown and the helper chooses where the file goes.
            If chkAbrirExportacion.Checked = True Then
                CLS_CrystalReports.ExportReportToExcelAndOpenIt(Reporte)
                MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' With AddExtension and DefaultExt, a name typed without an extension gets one, so
                ' "informe" is saved as "informe.xls".
                exportFile.AddExtension = True
                exportFile.DefaultExt = "xls"
                exportFile.Filter = "Archivo Excel (*.xls)|*.xls"

                ' If the dialog is cancelled, nothing is exported.
                If exportFile.ShowDialog = DialogResult.OK Then
                    rutaArchivo = exportFile.FileName
                    CLS_CrystalReports.ExportReportToExcel(Reporte, rutaArchivo)
                    MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Exportar Excel : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportarWord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportarWord.Click
        Dim Reporte As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim exportFile As New SaveFileDialog
        Dim rutaArchivo As String

        Try
            Reporte = CType(Me.crvVisor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)

            If chkAbrirExportacion.Checked = True Then
                Call CLS_CrystalReports.ExportReportToWordAndOpenIt(Reporte)
                MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Same flow as the Excel export, with the Word extension.
                exportFile.AddExtension = True
                exportFile.DefaultExt = "doc"
                exportFile.Filter = "Archivo Word (*.doc)|*.doc"

                If exportFile.ShowDialog = DialogResult.OK Then
                    rutaArchivo = exportFile.FileName
                    CLS_CrystalReports.ExportReportToWord(Reporte, rutaArchivo)
                    MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Exportar Word : " & ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Reporte As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim exportFile As New SaveFileDialog
        Dim rutaArchivo As String

        Try
            Reporte = CType(Me.crvVisor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)

            If chkAbrirExportacion.Checked = True Then
                Call CLS_CrystalReports.ExportReportToPdfAndOpenIt(Reporte)
                MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Same flow as the Excel export, with the PDF extension.
                exportFile.AddExtension = True
                exportFile.DefaultExt = "pdf"
                exportFile.Filter = "Archivo Pdf (*.pdf)|*.pdf"

                If exportFile.ShowDialog = DialogResult.OK Then
                    rutaArchivo = exportFile.FileName
                    CLS_CrystalReports.ExportReportToPdf(Reporte, rutaArchivo)
                    MessageBox.Show("Exportacion Realizada Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Exportar Pdf : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
