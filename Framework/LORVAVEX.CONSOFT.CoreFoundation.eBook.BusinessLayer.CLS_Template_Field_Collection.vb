Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
    ''' <summary>The fields of a book's template, in the order they are shown.</summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)
    End Class
End Namespace
