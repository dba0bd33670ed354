Imports System.IO

Namespace LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>The programs' error log: one text file a day.</summary>
    Public Class CLS_EventLog
        ''' <summary>
        ''' Appends a dated line to the day's log, FilePrefix followed by the date and ".log"
        ''' ("...\logs\f" writes logs/f20240131.log), making its folder where missing.
        ''' </summary>
        Public Shared Sub AppendToLogFile(ByVal Text As String, ByVal FilePrefix As String)
            Dim fileName As String = FilePrefix.Replace("\"c, Path.DirectorySeparatorChar) & Date.Now.ToString("yyyyMMdd") & ".log"
            Dim folder As String = Path.GetDirectoryName(fileName)
            If folder <> String.Empty Then Directory.CreateDirectory(folder)
            File.AppendAllText(fileName, String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", Date.Now, Text, Environment.NewLine))
        End Sub
    End Class
End Namespace
