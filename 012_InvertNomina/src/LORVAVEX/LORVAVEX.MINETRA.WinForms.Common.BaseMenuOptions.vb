Namespace LORVAVEX.MINETRA.WinForms.Common
    ''' <summary>
    ''' An option of a program's menu. The menu hands it the entry's keys as the entry's arguments
    ''' give them, e.g. "AAB 1 2000": the first word is the option's key, the words after it its
    ''' parameters (m_ParameterList stays Nothing when there are none).
    ''' </summary>
    Public MustInherit Class BaseMenuOptions
        Protected m_ParameterList As List(Of String)

        Public Property OptionKeys As String

        Public Sub New(ByVal MenuOptionKeys As String)
            Dim words As String() = If(MenuOptionKeys, String.Empty).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            OptionKeys = If(words.Length > 0, words(0), String.Empty)
            If words.Length > 1 Then m_ParameterList = words.Skip(1).ToList()
        End Sub

        ''' <summary>Runs the option of OptionKeys.</summary>
        Public MustOverride Sub PerformOption()
    End Class
End Namespace
