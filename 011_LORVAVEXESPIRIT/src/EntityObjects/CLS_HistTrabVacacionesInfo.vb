' Keeps one vacation record entirely as text, including FechaInicial, Duracion and Prima, so any
' parsing or arithmetic is left to the caller.
Namespace EntityObjects
    Public Class CLS_HistTrabVacacionesInfo
        Public Property ClavedeTrabajador As String
        Public Property D1 As String
        Public Property D2 As String
        Public Property Duracion As String
        Public Property FechaInicial As String
        Public Property Id As Integer
        Public Property Prima As String
        Public Property VacAlantadas As String
    End Class
End Namespace
