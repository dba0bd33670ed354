Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace LORVAVEX.MINETRA.WinForms.Common.Classes
    ''' <summary>
    ''' Exports a report shown in the viewer to Excel, Word or PDF: to the file named, or to a
    ''' temporary file that is then opened with the program the system has for its extension.
    ''' </summary>
    Public Class CLS_CrystalReports
        Public Shared Sub ExportReportToExcel(ByVal Reporte As ReportDocument, ByVal Archivo As String)
            Reporte.ExportToDisk(ExportFormatType.Excel, Archivo)
        End Sub

        Public Shared Sub ExportReportToWord(ByVal Reporte As ReportDocument, ByVal Archivo As String)
            Reporte.ExportToDisk(ExportFormatType.WordForWindows, Archivo)
        End Sub

        Public Shared Sub ExportReportToPdf(ByVal Reporte As ReportDocument, ByVal Archivo As String)
            Reporte.ExportToDisk(ExportFormatType.PortableDocFormat, Archivo)
        End Sub

        Public Shared Sub ExportReportToExcelAndOpenIt(ByVal Reporte As ReportDocument)
            ExportAndOpen_(Reporte, ExportFormatType.Excel, ".xls")
        End Sub

        Public Shared Sub ExportReportToWordAndOpenIt(ByVal Reporte As ReportDocument)
            ExportAndOpen_(Reporte, ExportFormatType.WordForWindows, ".doc")
        End Sub

        Public Shared Sub ExportReportToPdfAndOpenIt(ByVal Reporte As ReportDocument)
            ExportAndOpen_(Reporte, ExportFormatType.PortableDocFormat, ".pdf")
        End Sub

        Private Shared Sub ExportAndOpen_(ByVal Reporte As ReportDocument, ByVal Formato As ExportFormatType, ByVal Extension As String)
            Dim Archivo = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & Extension)
            Reporte.ExportToDisk(Formato, Archivo)
            Try
                Process.Start(Archivo)
            Catch ex As System.ComponentModel.Win32Exception
                ' No program here opens the file: the file written is the export.
            End Try
        End Sub
    End Class
End Namespace
