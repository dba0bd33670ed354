Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer
    ''' <summary>The lookup books that a report's month and year questions offer.</summary>
    Public Class CLS_MesesBAL
        ''' <summary>The id of the months book (Meses).</summary>
        Public Function GetHelpIdMeses() As Integer
            Return New CLS_Book().GetId("Meses")
        End Function

        ''' <summary>The id of the years book (Anios).</summary>
        Public Function GetHelpIdAnio() As Integer
            Return New CLS_Book().GetId("Anios")
        End Function
    End Class
End Namespace
