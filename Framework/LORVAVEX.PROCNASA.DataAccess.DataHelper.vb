Namespace LORVAVEX.PROCNASA.DataAccess
    ''' <summary>
    ''' The data helper that the report and capture screens hold in a field; none of them calls a member of it.
    ''' </summary>
    Public Class DataHelper
    End Class
End Namespace
