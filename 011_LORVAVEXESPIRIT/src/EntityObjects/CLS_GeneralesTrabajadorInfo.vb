' General worker data in which EdadConyuge is text and nothing is derived from FechaNacimiento.
Namespace EntityObjects
    Public Class CLS_GeneralesTrabajadorInfo
        Public Property Casa As String
        Public Property EdadConyuge As String
        Public Property FechaNacimiento As Date
        Public Property Id As Integer
        Public Property NombredelConyuge As String
    End Class
End Namespace
