''' <summary>The data layer over the connection settings file it is given.</summary>
Public Class CLS_CapaDeDatos

    Public ReadOnly ConfigXML As String

    Public Sub New(ByVal ConfigXML As String)
        Me.ConfigXML = ConfigXML
    End Sub
End Class
