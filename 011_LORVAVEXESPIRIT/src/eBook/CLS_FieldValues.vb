Namespace Global.LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
    ''' <summary>
    ''' One field of a book row to write: the column, its value and its type.
    ''' </summary>
    Public Class CLS_FieldValues
        Public FieldName As String
        Public Value As Object
        Public FieldType As eBook.DataLayer.ModEnums.FieldType

        Public Sub New(ByVal FieldName As String, ByVal Value As Object, Optional ByVal FieldType As eBook.DataLayer.ModEnums.FieldType = eBook.DataLayer.ModEnums.FieldType.Texto)
            Me.FieldName = FieldName
            Me.Value = Value
            Me.FieldType = FieldType
        End Sub
    End Class
End Namespace
