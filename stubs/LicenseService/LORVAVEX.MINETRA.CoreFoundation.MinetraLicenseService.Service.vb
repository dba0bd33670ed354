' Stand-in for the maker's licence web service client (a SOAP proxy). The service can't be reached
' from here, so it knows no project: GetProject answers Nothing, as the service does for a project
' it doesn't hold, and the caller's licence check stays in force.
Namespace LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService
    Public Class AuthSoapHd
        Public Property UserName As String
        Public Property Password As String
    End Class

    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property EbookServer As String
        Public Property EbookUser As String
        Public Property EbookDatabase As String
        Public Property EbookPassword As String
        Public Property LicenseObjectId As Integer
        Public Property SerialKey As String
    End Class

    Public Class Service
        Implements IDisposable

        Public Property AuthSoapHdValue As AuthSoapHd

        ''' <summary>The licensed project with that id; Nothing, since no licence service is reachable.</summary>
        Public Function GetProject(ByVal Id As Integer) As CLS_ProjectInfo
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
