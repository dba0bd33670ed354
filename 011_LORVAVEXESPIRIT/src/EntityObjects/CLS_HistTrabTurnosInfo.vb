' Holds a worker's shift history: the header holds the worker key, and each Detalle row holds a
' shift key with start and end Dates.
Namespace EntityObjects
    Public Class CLS_HistTrabTurnosInfo
        Public Property ClaveTrabajador As String
        Public Property Id As Integer
        Public Property Detalle As New List(Of CLS_HistTrabTurnosDETInfo)
    End Class

    Public Class CLS_HistTrabTurnosDETInfo
        Public Property ClaveTurno As String
        Public Property FechaFin As Date
        Public Property FechaInicio As Date
    End Class
End Namespace
