Namespace LORVAVEX.CONSOFT.CoreFoundation.CHK_NET.EntityObjects
    ''' <summary>
    ''' A project of the local project file (Projects.sys): its id and the server, database and
    ''' credentials of its system database.
    ''' </summary>
    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property EbookServer As String
        Public Property EbookDatabase As String
        Public Property EbookUser As String
        Public Property EbookPassword As String
        Public Property IdSerial As Integer
        Public Property LicenseObjectId As Integer
        Public Property LicenseSerial As String
    End Class
End Namespace
