' Copies a picture into a temporary folder under the application's startup path, shrinking it and
' re-encoding it as JPEG when the file is larger than 15000 bytes. FormatPicture and
' FormatPicture2 choose a branch by file size. For a large file they decode the image into the
' module-level SourceToImage bitmap and call ComprimirFoto or ComprimirFoto2, which read that
' shared bitmap, scale it and write it through SaveJPGComprimida at quality 85. The Comprimir
' functions therefore need a preceding call that filled SourceToImage. The first pair writes to
' "tmp" under the original name; the second writes to "tmpDocs" with a "tmp_" prefix.
Imports System.Drawing.Imaging

Namespace ESPIRIT.CAPTURAS
Module MOD_FOTOS

    ''' <summary>
    ''' Holds the image decoded by the latest large-file FormatPicture or FormatPicture2 call and is
    ''' read by ComprimirFoto or ComprimirFoto2. If it is still Nothing, those functions fail inside
    ''' their Try and return Nothing.
    ''' </summary>
    Dim SourceToImage As System.Drawing.Bitmap

    ''' <summary>
    ''' Returns the full path of the file written under "tmp", or Nothing when an error was shown.
    ''' </summary>
    Public Function FormatPicture(ByVal FullFileName As String) As String

        Try
            Dim FileInfo As System.IO.FileInfo = New System.IO.FileInfo(FullFileName)

            ' FileInfo.Length is the size in bytes. A missing file throws here and ends in the
            ' Catch below.
            If FileInfo.Length > 15000 Then 'SI EL TAMAŃO DEL ARCHIVO ES MAYOR A 15 Kb
                ' If the path has no separator ("\", or the host's), LastIndexOfAny returns -1 and the whole
                ' string is kept as the name.
                Dim NewFileName As String = FullFileName.Substring(FullFileName.LastIndexOfAny({"\"c, System.IO.Path.DirectorySeparatorChar}) + 1)

                ' CreateDirectory does nothing when the folder already exists, so no existence
                ' check is needed.
                System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmp")   'CREAR CARPETA tmp

                Dim vImagenGrande As New System.Drawing.Bitmap(FullFileName)

                ' Drawing into a new bitmap and disposing the loaded one releases the lock GDI+
                ' keeps on the source file while a Bitmap created from it is alive.
                SourceToImage = New System.Drawing.Bitmap(vImagenGrande.Width, vImagenGrande.Height)

                Dim grafico_dos As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(SourceToImage)

                grafico_dos.DrawImage(vImagenGrande, 0, 0, SourceToImage.Width, SourceToImage.Height)

                grafico_dos.Dispose()
                vImagenGrande.Dispose()

                ' ComprimirFoto reads the SourceToImage just filled above, so this call must stay
                ' after that assignment.
                Dim NewFullName As String = ComprimirFoto(NewFileName)

                Return NewFullName
            Else
                Dim NewFileName As String = FullFileName.Substring(FullFileName.LastIndexOfAny({"\"c, System.IO.Path.DirectorySeparatorChar}) + 1)

                System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmp")   'CREAR CARPETA tmp

                Dim NewFullName As String = Application.StartupPath & "\tmp\" & NewFileName

                ' Small files are copied byte for byte, keeping their original format, with no
                ' scaling or re-encoding.
                FileCopy(FullFileName, NewFullName)

                Return NewFullName
            End If
        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show("FormatPicture : " & ex.Message)
        End Try
    End Function

    Public Function FormatPicture2(ByVal FullFileName As String) As String

        Try
            Dim FileInfo As System.IO.FileInfo = New System.IO.FileInfo(FullFileName)

            If FileInfo.Length > 15000 Then 'SI EL TAMAŃO DEL ARCHIVO ES MAYOR A 15 Kb
                ' Only "\" is searched here. With no "\", LastIndexOf gives -1, and -1 + 1 keeps
                ' the whole string.
                Dim NewFileName As String = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)
                NewFileName = "tmp_" & NewFileName

                If Not System.IO.Directory.Exists(Application.StartupPath & "\tmpDocs") Then
                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmpDocs")   'CREAR CARPETA tmpDocs
                End If

                Dim vImagenGrande As New System.Drawing.Bitmap(FullFileName)

                SourceToImage = New System.Drawing.Bitmap(vImagenGrande.Width, vImagenGrande.Height)

                Dim grafico_dos As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(SourceToImage)

                grafico_dos.DrawImage(vImagenGrande, 0, 0, SourceToImage.Width, SourceToImage.Height)

                grafico_dos.Dispose()
                vImagenGrande.Dispose()

                Dim NewFullName As String = ComprimirFoto2(NewFileName)

                Return NewFullName
            Else
                Dim NewFileName As String = FullFileName.Substring(FullFileName.LastIndexOf("\") + 1)
                NewFileName = "tmp_" & NewFileName

                If Not System.IO.Directory.Exists(Application.StartupPath & "\tmpDocs") Then
                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\tmpDocs")   'CREAR CARPETA tmpDocs
                End If
                Dim NewFullName As String = Application.StartupPath & "\tmpDocs\" & NewFileName

                ' The True argument overwrites an earlier copy with the same name.
                System.IO.File.Copy(FullFileName, NewFullName, True)

                Return NewFullName
            End If
        Catch ex As Exception
            ' As in FormatPicture, the caller receives Nothing after this message.
            MessageBox.Show("FormatPicture2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fits SourceToImage to a 328-pixel width or a 352-pixel height and saves it as JPEG in "tmp"
    ''' under FileName, returning that path.
    ''' </summary>
    Public Function ComprimirFoto(ByVal FileName As String) As String

        Try
            Dim vValorCambio As Boolean = True
            Dim vValorInvertir As Boolean = False

            ' Example: 800x600 keeps width scaling, 328/800 = 0.41, giving 328x246. For 300x400
            ' the image is taller than wide, 352/400 = 0.88, giving 264x352. For 200x150 neither
            ' flag is set, so the factor stays 1.
            If SourceToImage.Height > SourceToImage.Width Then
                vValorCambio = False
                vValorInvertir = True
            End If
            If SourceToImage.Width < 328 Then
                vValorCambio = False
                If SourceToImage.Height > 352 Then
                    vValorInvertir = True
                End If
            End If

            Dim scale_factor As Single = 1

            ' The zero checks keep a division by zero from happening. The height rule is applied
            ' second, so it replaces any width factor when both flags are set.
            If SourceToImage.Width > 0 Then
                If vValorCambio = True Then
                    scale_factor = (328 / SourceToImage.Width)
                End If
            End If
            If SourceToImage.Height > 0 Then
                If vValorInvertir = True Then
                    scale_factor = (352 / SourceToImage.Height)
                End If
            End If

            ' CInt rounds each scaled dimension to the nearest integer.
            Dim vImagenPeque = New System.Drawing.Bitmap(CInt(SourceToImage.Width * scale_factor), CInt(SourceToImage.Height * scale_factor))

            Dim grafico_uno As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(vImagenPeque)

            ' The downscaled bitmap is then written by SaveJPGComprimida. Any save error comes
            ' back through its rethrow and reaches this function's Catch.
            grafico_uno.DrawImage(SourceToImage, 0, 0, vImagenPeque.Width, vImagenPeque.Height)

            'UNA VEZ SE HAYA ACHICADO LA IMAGEN PROCEDEMOS A COMPRIMIRLA
            SaveJPGComprimida(vImagenPeque, System.IO.Path.Combine(Application.StartupPath, "tmp", FileName), 85)

            Dim vImagenPequeComprimida As New System.Drawing.Bitmap(System.IO.Path.Combine(Application.StartupPath, "tmp", FileName))

            Dim vImagenComprimidaChico As New System.Drawing.Bitmap(vImagenPequeComprimida.Width, vImagenPequeComprimida.Height)

            Dim grafico_dos As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(vImagenComprimidaChico)

            grafico_dos.DrawImage(vImagenPequeComprimida, 0, 0, vImagenComprimidaChico.Width, vImagenComprimidaChico.Height)
            grafico_dos.Dispose()

            vImagenPequeComprimida.Dispose()

            grafico_uno.Dispose()
            vImagenPeque.Dispose()
            vImagenComprimidaChico.Dispose()

            ' On Windows this string is the same path that Path.Combine built for the save.
            Return Application.StartupPath & "\tmp\" & FileName

        Catch ex As Exception
            MessageBox.Show("ComprimirImagen : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same sizing rules as ComprimirFoto, but the file is written to "tmpDocs" under FileName,
    ''' which already carries the "tmp_" prefix from FormatPicture2.
    ''' </summary>
    Public Function ComprimirFoto2(ByVal FileName As String) As String

        Try
            Dim vValorCambio As Boolean = True
            Dim vValorInvertir As Boolean = False

            If SourceToImage.Height > SourceToImage.Width Then
                vValorCambio = False
                vValorInvertir = True
            End If
            If SourceToImage.Width < 328 Then
                vValorCambio = False
                If SourceToImage.Height > 352 Then
                    vValorInvertir = True
                End If
            End If

            Dim scale_factor As Single = 1

            If SourceToImage.Width > 0 Then
                If vValorCambio = True Then
                    scale_factor = (328 / SourceToImage.Width)
                End If
            End If
            If SourceToImage.Height > 0 Then
                If vValorInvertir = True Then
                    scale_factor = (352 / SourceToImage.Height)
                End If
            End If

            Dim vImagenPeque = New System.Drawing.Bitmap(CInt(SourceToImage.Width * scale_factor), CInt(SourceToImage.Height * scale_factor))

            Dim grafico_uno As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(vImagenPeque)

            grafico_uno.DrawImage(SourceToImage, 0, 0, vImagenPeque.Width, vImagenPeque.Height)

            'UNA VEZ SE HAYA ACHICADO LA IMAGEN PROCEDEMOS A COMPRIMIRLA
            SaveJPGComprimida(vImagenPeque, Application.StartupPath & "\tmpDocs\" & FileName, 85)

            Dim vImagenPequeComprimida As New System.Drawing.Bitmap(Application.StartupPath & "\tmpDocs\" & FileName)

            Dim vImagenComprimidaChico As New System.Drawing.Bitmap(vImagenPequeComprimida.Width, vImagenPequeComprimida.Height)

            Dim grafico_dos As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(vImagenComprimidaChico)

            grafico_dos.DrawImage(vImagenPequeComprimida, 0, 0, vImagenComprimidaChico.Width, vImagenComprimidaChico.Height)
            grafico_dos.Dispose()

            vImagenPequeComprimida.Dispose()

            grafico_uno.Dispose()
            vImagenPeque.Dispose()
            vImagenComprimidaChico.Dispose()

            Return Application.StartupPath & "\tmpDocs\" & FileName

        Catch ex As Exception
            MessageBox.Show("ComprimirImagen2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Nothing. compresion is the JPEG quality level
    ''' passed to the encoder; both callers use 85.
    ''' </summary>
    Public Function SaveJPGComprimida(ByVal imagen As Image, ByVal archivo As String, ByVal compresion As Long)

        Dim parametrosCompresion As System.Drawing.Imaging.EncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        ' Gives Nothing when no installed encoder reports the "image/jpeg" MIME type.
        Dim infoCodificador As ImageCodecInfo = GetInfoCodificador("image/jpeg")

        parametrosCompresion.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, compresion)

        Try
            imagen.Save(archivo, infoCodificador, parametrosCompresion)
        Catch ex As Exception
            ' Save errors are shown here and then passed on to the caller.
            MessageBox.Show("SaveJPGComprimida : " & ex.Message)
            ' Because of the rethrow, a failed save shows this message and then the caller's own
            ' Catch message, two boxes in all.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Scans the installed GDI+ encoders and returns the first one whose MimeType equals mimeType,
    ''' or Nothing when none does.
    ''' </summary>
    Public Function GetInfoCodificador(ByVal mimeType As String) As ImageCodecInfo

        Dim j As Integer
        Dim encoders As ImageCodecInfo()

        encoders = ImageCodecInfo.GetImageEncoders()

        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next
        Return Nothing
    End Function

End Module
End Namespace
