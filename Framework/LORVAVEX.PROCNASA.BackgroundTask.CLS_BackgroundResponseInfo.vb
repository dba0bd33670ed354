Namespace LORVAVEX.PROCNASA.BackgroundTask
    ''' <summary>
    ''' One step of a background task, as a worker reports it to its screen: the step's name and
    ''' the values that step carries.
    ''' </summary>
    Public Class CLS_BackgroundResponseInfo
        Public Property StepCustom As String
        Public Property MssgGral As String
        Public Property MssgDet As String
        Public Property MssgError As String
        Public Property IntValue As Integer
        Public Property StrValue As String
        Public Property BoolValue As Boolean
        Public Property TableValue As DataTable
        Public Property DictionaryList As List(Of DictionaryEntry)
        Public Property Obj As Object
    End Class
End Namespace
