Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
    ''' <summary>
    ''' One field of a book's template: its column (FieldName, FieldType TEXTO, NUMERO or FECHA,
    ''' Length), the section it belongs to ("E"c header, "D"c detail) and where the capture
    ''' screen shows it.
    ''' </summary>
    Public Class CLS_Template_Fields
        Public Property FieldName As String
        Public Property Description As String
        Public Property FieldType As String
        Public Property Length As Integer
        Public Property Read_Only As Boolean
        Public Property SectionType As Char = "E"c
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property TabIndex As Integer
        Public Property Width As Integer

        ''' <summary>The SQL type of the field's column.</summary>
        Public Function SqlType() As String
            Select Case If(FieldType, String.Empty).ToUpper
                Case "NUMERO" : Return "DECIMAL(18,6)"
                Case "FECHA" : Return "DATETIME"
                Case Else : Return String.Format("NVARCHAR({0})", If(Length > 0 AndAlso Length <= 4000, Length.ToString, "MAX"))
            End Select
        End Function
    End Class
End Namespace
