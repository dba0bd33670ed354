Imports System.IO

Namespace BusinessLayer
    ''' <summary>
    ''' Splits the XML files of the configured input folder into lots: folders of at most LotSize
    ''' files under OutputPath\Key, which the import then reads one by one.
    ''' </summary>
    Public Class ImportacionM
        Public Const LotSize As Integer = 2000
        Public Property CallBack As CLS_BackgroundCallBack

        Public Sub Segmentar(ByVal OutputPath As String, ByVal Key As String)
            Dim config = New CLS_InvertConfig_BAL().GetConfig()
            Dim files As String() = Directory.GetFiles(config.InputPath, "*.xml", SearchOption.AllDirectories)
            CallBack?.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Separando archivos.", .MssgDet = String.Format("{0} archivos", files.Length)})
            For i As Integer = 0 To files.Length - 1
                Dim lot As String = Path.Combine(OutputPath, Key, String.Format("{0:000}", i \ LotSize + 1))
                Directory.CreateDirectory(lot)
                File.Copy(files(i), Path.Combine(lot, Path.GetFileName(files(i))), True)
            Next
        End Sub
    End Class
End Namespace
