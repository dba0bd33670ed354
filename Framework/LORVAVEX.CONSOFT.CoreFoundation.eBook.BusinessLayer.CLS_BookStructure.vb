Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
    ''' <summary>
    ''' What a module declares of one of its books: the book, its template and the module that owns
    ''' it. CLS_AssemblyStructure installs it: registers the book and creates or widens its tables.
    ''' </summary>
    Public Class CLS_BookStructure
        Public Property AssemblyName As String
        Public Property BookInfo As CLS_BookInfo
        Public Property Description As String
        Public Property Template As CLS_Template

        Public Sub New(ByVal AssemblyName As String, ByVal BookInfo As CLS_BookInfo, ByVal Description As String, ByVal Template As CLS_Template)
            Me.AssemblyName = AssemblyName
            Me.BookInfo = BookInfo
            Me.Description = Description
            Me.Template = Template
        End Sub
    End Class
End Namespace
