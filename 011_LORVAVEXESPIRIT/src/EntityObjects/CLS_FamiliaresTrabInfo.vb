' A header (Descripcion0, Id) with a Detalle list of family members, each holding name,
' relationship and sex as text plus a birth Date; the list starts empty for every new instance.
Namespace EntityObjects
    Public Class CLS_FamiliaresTrabInfo
        Public Property Descripcion0 As String
        Public Property Id As Integer
        Public Property Detalle As New List(Of CLS_FamiliaresTrabDETInfo)
    End Class

    Public Class CLS_FamiliaresTrabDETInfo
        Public Property FechaNacimiento As Date
        Public Property Nombre As String
        Public Property Parentesco As String
        Public Property Sexo As String
    End Class
End Namespace
