Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects
    ''' <summary>
    ''' A book as the books register (table dbBOOKS) holds it: its id, names and the tables that
    ''' hold its header and detail rows.
    ''' </summary>
    Public Class CLS_BookInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property ModuleName As String
        Public Property HeaderTableName As String
        Public Property DetailTableName As String
    End Class
End Namespace
