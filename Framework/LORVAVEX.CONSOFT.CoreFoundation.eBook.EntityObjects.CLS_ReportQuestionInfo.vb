Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects
    ''' <summary>A value a report asks for before it runs (table dbREPORTQUESTIONS).</summary>
    Public Class CLS_ReportQuestionInfo
        Public Property FilterName As String
        Public Property FilterPrompt As String
        Public Property FieldType As String
        Public Property CompareOperator As String
        Public Property Obligatorio As Boolean
        Public Property HelpId As Integer
    End Class
End Namespace
