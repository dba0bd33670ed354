Imports System.Text.RegularExpressions

Namespace Global.LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_RegEx
        ''' <summary>
        ''' True for an RFC as the SAT writes it: 3 letters (a company) or 4 (a person), the date
        ''' yyMMdd and a 3-character check code.
        ''' </summary>
        Public Shared Function IsRFCValid(ByVal RFC As String) As Boolean
            Return RFC IsNot Nothing AndAlso Regex.IsMatch(RFC.Trim.ToUpper, "^[A-ZÑ&]{3,4}[0-9]{2}(0[1-9]|1[0-2])(0[1-9]|[12][0-9]|3[01])[A-Z0-9]{3}$")
        End Function
    End Class
End Namespace
