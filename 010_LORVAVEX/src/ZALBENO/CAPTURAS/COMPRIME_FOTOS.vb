' Windows Forms tool that moves worker photos between the database table dbENC77 and a chosen
' folder of .jpg files, and normalizes them on disk. At load it caches each key that has a
' non-null photo, with its bytes, in dt, and choosing a folder enables the four action buttons.
' One button writes the cached blobs out as key.jpg files, another shrinks large files in place to
' a 328 px width or a 352 px height at JPEG quality 85, another left-pads short file names with
' zeros, and the last reads key.jpg files back and sends them to a stored procedure. Each action
' runs on the UI thread and calls Application.DoEvents to update a progress bar and a label.
Imports System.Globalization.CultureInfo
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient

Namespace ZALBENO.CAPTURAS

Public Class COMPRIME_FOTOS
    Inherits System.Windows.Forms.Form
    Dim picFoto As PictureBox
    ''' <summary>
    ''' Redrawn copy of the current large photo. CopiaImagen sets it before each ComprimirImagen
    ''' call, which reads its size and pixels, and the previous instance is disposed before it is
    ''' replaced.
    ''' </summary>
    Dim SourceToImage As System.Drawing.Bitmap
    ''' <summary>
    ''' Snapshot of keys and photo bytes, taken once at form load. LoadPicturesFromBD_ writes files
    ''' from it and ActualizaImagenes_ sizes its progress bar from its row count, so photos added to
    ''' the database later are not seen until the form is opened again.
    ''' </summary>
    Dim dt As DataTable
    Dim fso


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Buttons start disabled because every action reads txtDirectorio, which stays empty until a
    ''' folder is chosen. The photo query runs here so that dt is filled before any button can use
    ''' it.
    ''' </summary>
    Private Sub COMPRIME_FOTOS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.btnCopiar.Enabled = False
        Me.btnComprimir.Enabled = False
        Me.btnCorregirNombre.Enabled = False
        Me.btnActualizar.Enabled = False
        setTableTrabajadoresFotos()
        Me.btnComprimir.Enabled = False
        Me.btnCorregirNombre.Enabled = False
        Me.btnActualizar.Enabled = False
        Me.lblMensaje.Text = ""
    End Sub

    ''' <summary>
    ''' The confirmation appears only when every row was written; on failure LoadPicturesFromBD_ has
    ''' already shown the error.
    ''' </summary>
    Private Sub btnCopiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopiar.Click
        If LoadPicturesFromBD_() Then MessageBox.Show("Las fotos se han guardado en el disco duro local", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.lblMensaje.Text = ""
        Me.pbProgreso.Value = 0
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        Dim cantfot As Integer = 0
        fbd1.Description = "Seleccione la ruta donde se encuentran las Fotos"
        fbd1.ShowNewFolderButton = False

        If fbd1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDirectorio.Text = fbd1.SelectedPath
            Dim dira As New DirectoryInfo(txtDirectorio.Text)
            Me.btnCopiar.Enabled = True
            Me.btnComprimir.Enabled = True
            Me.btnCorregirNombre.Enabled = True
            Me.btnActualizar.Enabled = True

            ' Creates the folder when the dialog returned a path that does not exist yet, so that
            ' the GetFiles call below has a directory to read.
            If Directory.Exists(txtDirectorio.Text) = False Then
                Directory.CreateDirectory(txtDirectorio.Text)
            End If

            Dim iFoto As FileInfo
            Dim filesa() As FileInfo
            filesa = dira.GetFiles("*.jpg")
            For Each iFoto In filesa
                cantfot = cantfot + 1
            Next

            Me.btnComprimir.Enabled = True
            Me.btnCorregirNombre.Enabled = True
            Me.btnActualizar.Enabled = True
        Else
            Me.txtDirectorio.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Each action button first checks that the folder holds at least one .jpg; otherwise
    ''' ExistenFotos shows a warning and nothing runs.
    ''' </summary>
    Private Sub btnComprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComprimir.Click
        If ExistenFotos() Then
            CopiaImagen()
            Me.lblMensaje.Text = ""
            Me.pbProgreso.Value = 0
        End If
    End Sub

    Private Sub btnCorregirNombre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCorregirNombre.Click
        If ExistenFotos() Then
            CorrigeArchivos()
            Me.pbProgreso.Value = 0
        End If
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        If ExistenFotos() Then
            ActualizaImagenes_()
            Me.lblMensaje.Text = ""
            Me.pbProgreso.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Loads the key and photo bytes of every row whose photo is not null into dt, aliasing the key
    ''' so that later code reads it as CLAVE_TRABAJADOR.
    ''' </summary>
    Public Function setTableTrabajadoresFotos()
        Dim str As String
        str = "SELECT cve107 AS CLAVE_TRABAJADOR, foto FROM dbENC77 WHERE (foto IS NOT NULL)"
        dt = SqlHelper.ExecuteDatatable(str, gCONFIG.CONN_STRING_SIST)
    End Function
    ''' <summary>
    ''' Writes each cached blob to folder\key.jpg. FileMode.CreateNew throws when that file already
    ''' exists, so a second run into the same folder stops at the first existing file: the exception
    ''' is shown, the remaining rows are skipped and False is returned.
    ''' </summary>
    Private Function LoadPicturesFromBD_() As Boolean
        Dim drFoto As DataRow
        Dim nombre As String
        Dim foto As Byte()

        Try
            Me.pbProgreso.Maximum = dt.Rows.Count

            For Each drFoto In dt.Rows
                Me.lblMensaje.Text = "Copiando foto : " & drFoto("CLAVE_TRABAJADOR").trim & " de la BD a disco duro"
                nombre = Me.txtDirectorio.Text & "\" & drFoto("CLAVE_TRABAJADOR").trim & ".jpg"
                foto = CType(drFoto("foto"), Byte())

                Dim flStream As New FileStream(nombre, FileMode.CreateNew, FileAccess.Write)
                flStream.Write(foto, 0, foto.Length)
                flStream.Flush()
                flStream.Close()
                Me.pbProgreso.Increment(1)
                ' Lets the label and progress bar repaint while the loop runs on the UI thread.
                Application.DoEvents()
            Next
            Return True
        Catch exp As Exception
            MessageBox.Show("LoadPicture_ : " & exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Processes every .jpg in the folder. Files over 15000 bytes are resized and saved again over
    ''' themselves through ComprimirImagen. Smaller ones are copied with FileCopy to a path built
    ''' from the folder text, a space and the file name. Any exception stops the loop and shows a
    ''' message, and Finally restores the cursor.
    ''' </summary>
    Public Function CopiaImagen()

        Dim dira As New DirectoryInfo(txtDirectorio.Text)
        Dim filea As FileInfo
        Dim filesa() As FileInfo
        Dim filename As String
        Dim filenameonly As String
        Dim contador As Integer = 0

        Try
            Cursor.Current = Cursors.WaitCursor

            filesa = dira.GetFiles("*.jpg")

            ' contador ends equal to filesa.Length and becomes the progress maximum.
            Dim idc As Integer
            For idc = 1 To filesa.Length
                contador = contador + 1
            Next

            Me.pbProgreso.Maximum = contador
            filesa = dira.GetFiles("*.jpg")
            Dim Tamanho As Long

            For Each filea In filesa
                filename = filea.FullName.Trim
                filenameonly = filea.Name.Trim

                Dim fa As New FileInfo(filename)
                Tamanho = fa.Length
                Me.lblMensaje.Text = "Comprimiendo foto : " & filenameonly
                If Tamanho > 15000 Then
                    ' Bitmap(filename) keeps the file locked, so its pixels are copied into
                    ' SourceToImage and bm is disposed before ComprimirImagen overwrites the same
                    ' path.
                    Dim bm As New Bitmap(filename)
                    If SourceToImage IsNot Nothing Then SourceToImage.Dispose()
                    SourceToImage = New System.Drawing.Bitmap(bm.Width, bm.Height)
                    Dim gr As Graphics = Graphics.FromImage(SourceToImage)
                    gr.DrawImage(bm, 0, 0, SourceToImage.Width, SourceToImage.Height)
                    gr.Dispose()
                    bm.Dispose()
                    ComprimirImagen(filenameonly)

                Else : FileCopy(filename, Me.txtDirectorio.Text & " " & filenameonly)
                End If

                Me.pbProgreso.Increment(1)
                Application.DoEvents()
            Next
            MessageBox.Show("Se ha terminado de comprimir las Fotos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch exp As Exception
            MessageBox.Show("CopiaImagen : " & exp.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Picks one scale factor from SourceToImage and keeps the aspect ratio. Landscape or square
    ''' images at least 328 wide scale to width 328: 1000x600 gives 0.328 and 328x197. Portrait
    ''' images scale to height 352: 656x800 gives 0.44 and 289x352, and 250x300 gives about 1.17 and
    ''' 293x352, so small portraits grow. Images narrower than 328 that are not portrait keep their
    ''' size, as 300x200 does.
    ''' </summary>
    Public Function ComprimirImagen(ByVal FileName As String)
        Try
            Dim flagWidth As Boolean, flagHeight As Boolean
            flagWidth = True
            flagHeight = False
            If SourceToImage.Height > SourceToImage.Width Then
                flagWidth = False
                flagHeight = True
            End If
            If SourceToImage.Width < 328 Then
                flagWidth = False
                If SourceToImage.Height > 352 Then
                    flagHeight = True
                End If
            End If
            Dim Porcentaje As Single = 1
            ' The greater-than-zero guards leave the factor at 1 instead of dividing by zero.
            If SourceToImage.Width > 0 Then
                If flagWidth Then
                    Porcentaje = (328 / SourceToImage.Width)
                End If
            End If
            If SourceToImage.Height > 0 Then
                If flagHeight Then
                    Porcentaje = (352 / SourceToImage.Height)
                End If
            End If
            ' CInt rounds each scaled size to the nearest integer, with ties going to the even
            ' value.
            Dim NuevoTamano As New Bitmap(CInt(SourceToImage.Width * Porcentaje), CInt(SourceToImage.Height * Porcentaje))
            Dim g As Graphics = Graphics.FromImage(NuevoTamano)

            g.DrawImage(SourceToImage, 0, 0, NuevoTamano.Width, NuevoTamano.Height)
            ' The resized image is written as a quality 85 JPEG over the original file name in the
            ' folder.
            SaveJPGComprimida(NuevoTamano, Me.txtDirectorio.Text & Path.DirectorySeparatorChar & FileName, 85)

            Dim ImagenFromfile As New Bitmap(Me.txtDirectorio.Text & Path.DirectorySeparatorChar & FileName)
            Dim NuevoTamanoFromFile As New Bitmap(ImagenFromfile.Width, ImagenFromfile.Height)
            Dim gFromFile As Graphics = Graphics.FromImage(NuevoTamanoFromFile)
            gFromFile.DrawImage(ImagenFromfile, 0, 0, NuevoTamanoFromFile.Width, NuevoTamanoFromFile.Height)
            gFromFile.Dispose()
            ImagenFromfile.Dispose()
            g.Dispose()
            NuevoTamanoFromFile.Dispose()
            NuevoTamano.Dispose()

        Catch exp As Exception
            MessageBox.Show("ComprimirImagen : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pushes photos from the folder back to the database. Every key in dbENC77 is read, including
    ''' rows with no photo. When key.jpg exists in the folder, its bytes are read whole and passed
    ''' to the stored procedure with the key. Keys with no file only advance the progress bar.
    ''' </summary>
    Private Sub ActualizaImagenes_()

        Dim cnWord As SqlConnection
        Dim sqlcommandWord As SqlCommand
        Dim oParam As SqlParameter
        Dim oParamFoto As SqlParameter
        Dim clave As String
        Dim ruta As String
        Dim ruta_foto As String
        Dim bitFoto As Byte()
        Dim dtEmp As DataTable

        ' This query runs before the Try, so a failure here is not handled by the Catch below.
        dtEmp = SqlHelper.ExecuteDatatable("SELECT cve107 AS CLAVE_TRABAJADOR FROM dbENC77", gCONFIG.CONN_STRING_SIST)

        Try
            ruta = Me.txtDirectorio.Text.Trim & "\"
            cnWord = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnWord.Open()

            sqlcommandWord = New SqlCommand()
            sqlcommandWord.Connection = cnWord
            sqlcommandWord.CommandTimeout = 30000
            sqlcommandWord.CommandType = CommandType.StoredProcedure
            sqlcommandWord.CommandText = "sp_ACT_ActualizaFotografiaTrabajador_"
            ' This later assignment is the timeout in effect, 300 seconds per call.
            sqlcommandWord.CommandTimeout = 300
            Me.pbProgreso.Minimum = 0
            Me.pbProgreso.Maximum = dt.Rows.Count + 1
            Me.pbProgreso.Step = 1

            For Each dataRow As DataRow In dtEmp.Rows
                clave = Trim(CType(dataRow("CLAVE_TRABAJADOR"), String))

                ruta_foto = ruta & clave & ".jpg"

                Me.lblMensaje.Text = "Actualizando foto : " & clave & " en la BD"
                If File.Exists(ruta_foto) Then
                    Dim fs As FileStream = New FileStream(ruta_foto, FileMode.Open, FileAccess.Read)
                    ' The upper bound is the length minus one, so the array holds exactly the
                    ' file's bytes.
                    ReDim bitFoto(CType(fs.Length, Integer) - 1)
                    fs.Read(bitFoto, 0, bitFoto.Length)
                    fs.Close()

                    oParam = New SqlParameter("@CLAVE_TRABAJADOR", SqlDbType.NVarChar, 10)
                    oParam.Value = clave
                    sqlcommandWord.Parameters.Add(oParam)

                    oParamFoto = New SqlParameter("@foto", SqlDbType.Image)
                    oParamFoto.Value = bitFoto
                    sqlcommandWord.Parameters.Add(oParamFoto)

                    sqlcommandWord.ExecuteNonQuery()
                    ' Clearing after each call lets the same command be reused for the next key
                    ' without duplicate parameter names.
                    sqlcommandWord.Parameters.Clear()
                End If
                Me.pbProgreso.PerformStep()
                Application.DoEvents()
            Next

            MessageBox.Show("Se han terminado de actualizar las fotos en la BD", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch exp As Exception
            MessageBox.Show("ActualizaImagenes_ : " & exp.Message)
        Finally
            ' Closes and disposes the connection and the command even when a call failed partway
            ' through.
            If cnWord IsNot Nothing Then cnWord.Close()
            If sqlcommandWord IsNot Nothing Then sqlcommandWord.Dispose()
            If cnWord IsNot Nothing Then cnWord.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Left-pads short file names with zeros so that the whole name, extension included, has eight
    ''' characters: 1.jpg becomes 0001.jpg and 123.jpg becomes 0123.jpg. The padded copy is written
    ''' and the original deleted, and names of eight or more characters are left alone.
    ''' </summary>
    Public Function CorrigeArchivos()

        Dim dira As New DirectoryInfo(txtDirectorio.Text)
        Dim filea As FileInfo
        Dim filesa() As FileInfo
        Dim filename As String
        Dim filenameonly As String

        Try
            Cursor.Current = Cursors.WaitCursor

            ' The file list is taken once before any renaming, so the padded copies created in
            ' this loop are not visited again.
            filesa = dira.GetFiles("*.jpg")

            For Each filea In filesa
                filename = filea.FullName.Trim
                filenameonly = filea.Name.Trim

                Dim fa As New FileInfo(filename)
                Me.lblMensaje.Text = "Actualizando archivo : " & filenameonly
                If filenameonly.Length < 8 Then
                    Select Case filenameonly.Length
                        Case 5
                            FileCopy(filename, Me.txtDirectorio.Text & "\000" & filenameonly)
                            Kill(filename)
                        Case 6
                            FileCopy(filename, Me.txtDirectorio.Text & "\00" & filenameonly)
                            Kill(filename)
                        Case 7
                            FileCopy(filename, Me.txtDirectorio.Text & "\0" & filenameonly)
                            Kill(filename)
                    End Select
                End If

                ' The progress maximum is not set here, so it keeps the value from the last
                ' action; Increment stops at that maximum.
                Me.pbProgreso.Increment(1)
                Application.DoEvents()
            Next
            MessageBox.Show("Se ha terminado de Actualizar las fotos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch exp As Exception
            MessageBox.Show("CorrigeArchivos : " & exp.Message)

        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Saves imagen as a JPEG at the given Encoder.Quality level, passed as a Long to the
    ''' EncoderParameter constructor. Save errors are shown and not rethrown, so the caller carries
    ''' on.
    ''' </summary>
    Public Function SaveJPGComprimida(ByVal imagen As Image, ByVal archivo As String, ByVal compresion As Long)
        Dim Param As New EncoderParameters(1)
        Param.Param(0) = New EncoderParameter(Encoder.Quality, compresion)
        Dim ICI As ImageCodecInfo = GetInfoCodificador("image/jpeg")

        Try
            imagen.Save(archivo, ICI, Param)
        Catch exp As Exception
            MessageBox.Show("SaveJPGComprimida : " & exp.Message)
        End Try

    End Function

    ''' <summary>
    ''' Scans the installed GDI+ encoders in order and returns the first one whose MIME type equals
    ''' mimeType.
    ''' </summary>
    Public Function GetInfoCodificador(ByVal mimeType As String) As ImageCodecInfo

        Dim j As Integer
        Dim codificadores() As ImageCodecInfo

        codificadores = ImageCodecInfo.GetImageEncoders()

        For j = 0 To codificadores.Length
            If codificadores(j).MimeType = mimeType Then
                Return codificadores(j)
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Counts the .jpg files in the folder and returns True when there is at least one. With none
    ''' it shows a warning, and the function ends returning the Boolean default, False.
    ''' </summary>
    Public Function ExistenFotos() As Boolean
        Dim dira As New DirectoryInfo(txtDirectorio.Text)
        Dim filea As FileInfo
        Dim filesa() As FileInfo

        Dim contador As Integer = 0
        Dim flag As Boolean

        Cursor.Current = Cursors.WaitCursor

        filesa = dira.GetFiles("*.jpg")
        For Each filea In filesa
            contador = contador + 1
        Next

        If contador = 0 Then
            MessageBox.Show("No existen imagenes en la ruta especificada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            flag = False
        Else
            flag = True
            Return flag
        End If

    End Function

End Class
End Namespace
