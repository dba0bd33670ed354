Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>The subsets of the books (groups of a book's rows that a screen offers).</summary>
    Public Class CLS_SubSet
    End Class
End Namespace
