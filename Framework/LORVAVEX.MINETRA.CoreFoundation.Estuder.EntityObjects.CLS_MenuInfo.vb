Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>An entry of a program's menu (table dbMENU): a section or an option.</summary>
    Public Class CLS_MenuInfo
        Public Property Id As Integer
        Public Property Code As String
        Public Property ParentId As Integer
        Public Property Name As String
        Public Property Description As String
        ''' <summary>"MENU" for a section, "EXE" or "BOOK" for an option.</summary>
        Public Property OptionType As String
        Public Property Command As String
        Public Property Arguments As String
        Public Property BookId As Integer
        Public Property Image As Byte()
        Public Property Url As String
        Public Property ProgramCode As String
    End Class
End Namespace
