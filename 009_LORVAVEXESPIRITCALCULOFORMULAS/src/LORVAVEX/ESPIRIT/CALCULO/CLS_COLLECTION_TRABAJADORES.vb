Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' The workers of one calculation run, in the order they were added.
''' </summary>
Public Class CLS_COLLECTION_TRABAJADORES : Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal index As Integer) As CLS_TRABAJADORc
        Get
            Return CType(List.Item(index), CLS_TRABAJADORc)
        End Get
    End Property

    Public Function Add(ByVal Trabajador As CLS_TRABAJADORc) As Integer
        Return List.Add(Trabajador)
    End Function

End Class
End Namespace
