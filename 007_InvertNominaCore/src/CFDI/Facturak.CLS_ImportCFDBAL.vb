Imports System.IO
Imports System.Text

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.Business
    Public Class CLS_ImportCFDBAL
        ''' <summary>The text of a CFDI file, read in Encoding, or as its byte order mark says (UTF-8 without one) where Nothing.</summary>
        Public Shared Function ReadTextFile(ByVal FileName As String, ByVal Encoding As Encoding) As String
            Return If(Encoding Is Nothing, File.ReadAllText(FileName), File.ReadAllText(FileName, Encoding))
        End Function
    End Class
End Namespace
