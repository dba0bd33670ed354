Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>The registered books, looked up by name.</summary>
    Public Class CLS_Book
        ''' <summary>The id of the book of that name; 0 when none is registered.</summary>
        Public Function GetId(ByVal BookName As String) As Integer
            Dim book = New CLS_MAESTRA().GetBook(BookName)
            Return If(book Is Nothing, 0, book.Id)
        End Function
    End Class
End Namespace
