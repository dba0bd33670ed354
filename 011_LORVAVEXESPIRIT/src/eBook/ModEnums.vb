Namespace Global.LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer
    Public Module ModEnums
        ''' <summary>The type of a book field, which tells how its value is stored.</summary>
        Public Enum FieldType
            Texto
            [String]
            Text
            Clave
            Key
            Lookup
            Referencia
            Numero
            _Numero
            Numeric
            Decimales
            Currency
            Fecha
            _Fecha
            [Date]
        End Enum
    End Module
End Namespace
