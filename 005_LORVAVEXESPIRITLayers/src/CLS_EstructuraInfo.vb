''' <summary>
''' The description of one table: its name and its fields, in the order they are created.
''' </summary>
Public Class CLS_EstructuraInfo
    Public Property TableName As String
    Public Property Fields As New List(Of CLS_FieldInfo)

    ''' <summary>
    ''' One column: name, SQL type text, default value as SQL text ("" for none), nullability and
    ''' identity. IsNuevo stays True until the column is found in the existing table, so that only
    ''' the missing columns are added.
    ''' </summary>
    Public Class CLS_FieldInfo
        Public Property FieldName As String = String.Empty
        Public Property FieldType As String = String.Empty
        Public Property DefaultValue As String = String.Empty
        Public Property IsNull As Boolean
        Public Property IsIdentity As Boolean
        Public Property IsNuevo As Boolean = True
    End Class
End Class
