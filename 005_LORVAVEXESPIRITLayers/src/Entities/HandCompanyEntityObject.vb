Namespace Entities
''' <summary>
''' A company whose workers punch at the hand punch readers: its key, the database that holds its
''' punches, and the prefix digit and length that tell its worker keys apart on the reader.
''' </summary>
Public Class HandCompanyEntityObject
    Public Property ClaveEmpresa As String = String.Empty
    Public Property Database As String = String.Empty
    Public Property Prefijo As String = String.Empty
    Public Property Longitud As Integer
End Class
End Namespace
