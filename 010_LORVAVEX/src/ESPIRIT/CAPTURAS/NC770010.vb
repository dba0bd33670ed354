' Attaches one image document to a worker's requirement entry and stores or removes it through
' CLS_TRABAJADOR. Callers set NumCampo, Descripcion, Cvetrab and Cveempresa before showing the
' form, and on Load the caption is built and CargaDocumento shows the stored image and path. The
' user picks a JPG or BMP, which is previewed and its path kept in the picture box Tag. Guardar
' sends that path for insertion, while Button1 clears the preview and path and then deletes the
' stored record.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports procnasa
Imports System.Data.SqlClient
Imports System
Imports System.IO

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC770010
    Inherits System.Windows.Forms.Form

#Region " Variables "

    Dim _Numcampo As Integer
    Dim _descripcion As String
    Dim _cvetrab As String
    Dim _cveempresa As String
    ''' <summary>
    ''' Replaced by a new instance at the start of each database action, so no state carries over
    ''' between calls.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

#Region " Propiedades "

    Public Property NumCampo() As Integer
        Get
            NumCampo = _Numcampo
        End Get
        Set(ByVal Value As Integer)
            _Numcampo = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Descripcion = _descripcion
        End Get

        Set(ByVal Value As String)
            _descripcion = Value
        End Set

    End Property

    Public Property Cvetrab() As String
        Get
            Cvetrab = _cvetrab
        End Get

        Set(ByVal Value As String)
            _cvetrab = Value
        End Set

    End Property

    Public Property Cveempresa() As String
        Get
            Cveempresa = _cveempresa
        End Get

        Set(ByVal Value As String)
            _cveempresa = Value
        End Set

    End Property

#End Region

#Region " Eventos "

    Private Sub NC770010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Label1.Text = "Documento anexar : " + _descripcion

        ' CargaDocumento calls Trim on _cvetrab and _cveempresa, so both must be set before the
        ' form loads or a NullReferenceException is raised here.
        Me.CargaDocumento()

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        Me.Close()

    End Sub

    Private Sub btnArchivo_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArchivo.Click

        Dim sNombre As String

        sNombre = txtArchivo.Text.Trim

        ' The old image is kept so it can be disposed once replaced, which releases the file that
        ' Image.FromFile holds open.
        Dim anterior As Image = picDocumento.Image

        Try

            odAbrirArchivo.FileName = sNombre
            odAbrirArchivo.Filter = "Documento de Imagen (*.jpg,*.bmp)|*.jpg;*.bmp"
            odAbrirArchivo.FilterIndex = 1
            odAbrirArchivo.RestoreDirectory = True

            If odAbrirArchivo.ShowDialog(Me) = DialogResult.OK Then

                txtArchivo.Text = odAbrirArchivo.FileName
                picDocumento.Tag = odAbrirArchivo.FileName
                picDocumento.Image = Image.FromFile(odAbrirArchivo.FileName)
            Else

                txtArchivo.Text = sNombre
                ' On cancel the previous path is reloaded and kept as Tag. With an empty path
                ' nothing is reloaded.
                If sNombre <> "" Then
                    picDocumento.Image = Image.FromFile(txtArchivo.Text)
                    picDocumento.Tag = txtArchivo.Text
                End If

            End If

            ' A cancelled dialog with a non-empty path loads a new Image object, so the old one is
            ' disposed too. With an empty path the picture is unchanged, anterior is the current
            ' image, and it is kept.
            If anterior IsNot Nothing AndAlso anterior IsNot picDocumento.Image Then anterior.Dispose()

        Catch ex As Exception

            ' An unreadable file lands here after txtArchivo may already show the new path.
            MessageBox.Show("btnArchivo_Click_1 : " & ex.Message)

        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        txtArchivo.Text = ""
        picDocumento.Image = Nothing
        picDocumento.Tag = Nothing

        ' With Tag Nothing and an empty path box, ActualizaRegistro takes its delete branch.
        Me.ActualizaRegistro()

    End Sub

    Private Sub Guardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Guardar.Click

        Me.ActualizaRegistro()

    End Sub

    ''' <summary>
    ''' Chooses insert, delete or nothing. For example, right after loading a stored document Tag is
    ''' Nothing and txtArchivo holds RUTA, so neither call runs, yet the success message is still
    ''' shown.
    ''' </summary>
    Private Sub ActualizaRegistro()

        mTRABAJADOR = New CLS_TRABAJADOR()

        Try

            ' Tag is set only when a file is chosen in btnArchivo. After load it stays Nothing, so
            ' the stored document is deleted only when the path box is empty.
            If Not (picDocumento.Tag = Nothing) Then

                'Si el documento esta asignado

                mTRABAJADOR.InsertDocumentoRequisitos(_Numcampo, _cvetrab, _cveempresa, CStr(Me.picDocumento.Tag))

            ElseIf txtArchivo.Text.Trim = "" Then

                'Si el documento esta vacio

                mTRABAJADOR.BorraDocumentoRequisitos(_Numcampo, _cvetrab, _cveempresa)

            End If

            MessageBox.Show("Registro Actualizado Correctamente")

        Catch ex As Exception

            MessageBox.Show("ActualizaRegistro : " & ex.Message)

        End Try

    End Sub

    Private Sub CargaDocumento()

        mTRABAJADOR = New CLS_TRABAJADOR()

        Dim dt As DataTable

        dt = mTRABAJADOR.GetTrabajadorDocumentoRequisitosContratacion(_cvetrab.Trim, _cveempresa.Trim, _Numcampo)

        ' With no row, or a null IMAGEN, the path box and picture are cleared. Bytes that fail to
        ' decode still show RUTA, but with no picture.
        If (dt.Rows.Count > 0) Then

            If Not IsDBNull(dt.Rows(0).Item("IMAGEN")) Then

                Dim imageData As Byte() = CType(dt.Rows(0).Item("IMAGEN"), Byte())
                Dim newImage As Image

                If imageData IsNot Nothing Then

                    Try

                        ' The stream is left open because an image created by Image.FromStream
                        ' needs its stream for as long as it lives.
                        Dim ms As New MemoryStream(imageData)

                        newImage = Image.FromStream(ms)

                    Catch ex As Exception

                        newImage = Nothing

                    End Try

                Else

                    newImage = Nothing

                End If

                txtArchivo.Text = CType(dt.Rows(0).Item("RUTA"), String)
                picDocumento.Image = newImage

            Else

                Dim newImage As Image = Nothing

                txtArchivo.Text = ""
                picDocumento.Image = newImage


            End If

        Else

            Dim newImage As Image = Nothing

            txtArchivo.Text = ""
            picDocumento.Image = newImage

        End If

    End Sub

#End Region

End Class
End Namespace
