Namespace Global.LORVAVEX.PROCNASA.BusinessLayer
    ''' <summary>Files of the program's folders.</summary>
    Public Class CLS_FileAccess
        ''' <summary>Writes the bytes to the file, replacing it.</summary>
        Public Shared Sub WriteFile(ByVal FileName As String, ByVal Data As Byte())
            IO.File.WriteAllBytes(FileName, Data)
        End Sub
    End Class
End Namespace
