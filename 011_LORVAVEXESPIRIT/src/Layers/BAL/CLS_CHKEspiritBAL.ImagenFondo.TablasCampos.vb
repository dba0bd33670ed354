' Writes an embedded JPEG resource to a file in the process working directory if no file is there
' yet, then hands that path to a client configuration object to install it as the background
' image. A second routine passes a table and field update to a data-layer object. Both wrap any
' failure in a new Exception whose message names the routine and includes the original message.
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.ESPIRIT.Layers.DAL

Imports LORVAVEX.CONSOFT.CoreFoundation.Estuder.BusinessLayer

Namespace Layers.BAL

    Partial Public Class CLS_CHKEspiritBAL
        Inherits CLS_AssemblyStructure


        Private Function InstallBackgroundImage() As Boolean
            Dim ret As Boolean = False
            Dim fileName As String = "Fondo_EspiritJPG.jpg"

            ' The path depends on Environment.CurrentDirectory, so a different working directory
            ' gives a different file location.
            Dim fullFile As String = IO.Path.Combine(Environment.CurrentDirectory, fileName)

            Try
                ' An existing file is kept as it is, so a changed resource does not replace a file
                ' written earlier.
                If Not IO.File.Exists(fullFile) Then

                    Dim fileBytes() As Byte = LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Fondo_EspiritJPG, System.Drawing.Imaging.ImageFormat.Jpeg)
                    LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fullFile, fileBytes)
                End If

                Dim cfg As New LORVAVEX.CONSOFT.CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration
                cfg.InstallBackgroundImage(fullFile)

                ' The function can only return True, because every failure leaves through the
                ' Throw in the Catch.
                ret = True

            Catch ex As Exception
                Throw New Exception(String.Format("InstallBackgroundImage : Error al intentar instalar [{0}]: {1}", fullFile, ex.Message))
            End Try

            Return ret
        End Function


        Public Sub ActualizaTablasCamposEspirit()
            Try
                Dim xDAL As New LORVAVEX.ESPIRIT.DataLayer.CLS_CHKEspiritDAL
                xDAL.ActualizaTablasCamposEspirit()
            Catch ex As System.Exception
                Dim msg As String = String.Format("CLS_CHKEspiritBAL.ActualizaTablasCamposEspirit: {0}", ex.Message)
                ' The message is printed to the console before it is thrown again.
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub


    End Class

End Namespace
