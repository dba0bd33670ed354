Imports System.IO

Namespace My.Resources
    ''' <summary>
    ''' The program's resources: the parameter file (My/Resources/ParametrosInvertNomina.xml) and the
    ''' grids' check and cross icons, each a blank placeholder image (My/Resources/Blank.png).
    ''' </summary>
    <HideModuleName>
    Friend Module Resources
        Private Function Stream(ByVal Name As String) As Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream("InvertNomina." & Name)
        End Function

        Friend ReadOnly Property ParametrosInvertNomina As String
            Get
                Using reader As New StreamReader(Stream("ParametrosInvertNomina.xml"))
                    Return reader.ReadToEnd()
                End Using
            End Get
        End Property

        Friend ReadOnly Property Symbol_Check As Bitmap
            Get
                Return New Bitmap(Stream("Blank.png"))
            End Get
        End Property

        Friend ReadOnly Property Symbol_Delete_12x12 As Bitmap
            Get
                Return New Bitmap(Stream("Blank.png"))
            End Get
        End Property
    End Module
End Namespace
