Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>
    ''' A company of the default book of companies.
    ''' </summary>
    Public Class CLS_CompaniaInfo
        Public Property RazonSocial As String
        Public Property Rfc As String
    End Class
End Namespace
