Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
    ''' <summary>The layout of a book: its fields and the version of that layout.</summary>
    Public Class CLS_Template
        Public Property Description As String
        Public Property Fields As CLS_Template_Field_Collection
        Public Property Version As String
    End Class
End Namespace
