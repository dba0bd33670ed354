' Encodes an image into a byte array in the chosen format by saving it to an in-memory stream and
' copying out the stream's contents.
Imports System.IO

Namespace LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_Image
        ''' <summary>The image's bytes in Format.</summary>
        Public Shared Function ConvertImageToByteArray(ByVal Image As Image, ByVal Format As Imaging.ImageFormat) As Byte()
            Using ms As New MemoryStream
                Image.Save(ms, Format)
                Return ms.ToArray
            End Using
        End Function
    End Class
End Namespace
