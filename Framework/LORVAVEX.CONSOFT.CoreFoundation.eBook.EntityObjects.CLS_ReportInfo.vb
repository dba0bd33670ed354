Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects
    ''' <summary>A saved report (table dbREPORTS): its SQL text and whether the CHK may rewrite it.</summary>
    Public Class CLS_ReportInfo
        Public Enum eReportType
            SQLSTATEMENT = 0
            STOREDPROCEDURE = 1
            TEXTO = 2
        End Enum

        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property ReportType As eReportType
        Public Property SQLStatement As String
        Public Property ActualizarPorChk As Boolean
    End Class
End Namespace
