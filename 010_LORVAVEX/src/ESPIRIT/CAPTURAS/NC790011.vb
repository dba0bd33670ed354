' A Windows form for creating or editing one fideicomiso entry (clave plus descripción) in a
' company's catalog, with each step logged. The caller sets CveEmpresa, cveFideicomiso, Operacion
' and usuario before showing it. On load the fields are cleared, and in edit mode ("E") the row is
' fetched through CLS_GENERAL.GetCatFideicomisos and the key box is locked. Leaving the key box
' checks the key against existing rows. Aceptar validates the input, saves it through a
' CLS_GENERAL instance and writes a log row through CLS_PARAMETROS.
Namespace ESPIRIT.CAPTURAS
Public Class NC790011

    ''' <summary>
    ''' dtFIDEICOMISOS holds the row loaded for editing; dtFIDEICOMISOS2 is kept separate so the
    ''' duplicate check never overwrites it.
    ''' </summary>
    Private dtFIDEICOMISOS As New DataTable
    Private dtFIDEICOMISOS2 As New DataTable
    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _cveFideicomiso As String
    Private mFIDEICOMISOS As CLS_GENERAL
    ''' <summary>
    ''' Text of the next log entry; it is rebuilt before each CreaBitacora call, which cuts it to
    ''' 2000 characters.
    ''' </summary>
    Private _descripcionBITA As String

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property
    Public Property cveFideicomiso() As String
        Get
            Return _cveFideicomiso
        End Get
        Set(ByVal value As String)
            _cveFideicomiso = value
        End Set
    End Property

    ''' <summary>
    ''' The form is shown before setup so the final Focus call acts on a visible control; any setup
    ''' error is caught and reported here.
    ''' </summary>
    Private Sub NC790011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            MyBase.Show()

            Call SetCatalogosGenerales()

            txtcveFideicomiso.Focus()

        Catch ex As Exception
            MessageBox.Show("NC790011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A form closed from ShowDialog is not disposed automatically, so only a modeless instance
        ' is disposed here.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        txtcveFideicomiso.Text = ""
        txtDescripcion.Text = ""


        ' Only "E" loads an existing row; "A", or any other value, leaves an empty form for a new
        ' entry.
        If Operacion = "E" Then
            Call TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()

        txtcveFideicomiso.Enabled = False
        ' Throws if cveFideicomiso or CveEmpresa was never set (Nothing.ToUpper); Load's handler
        ' reports it.
        dtFIDEICOMISOS = CLS_GENERAL.GetCatFideicomisos(_cveempresa.ToUpper.Trim, _cveFideicomiso.ToUpper.Trim, "C")
        Dim foundRow As DataRow
        ' Single quotes are doubled so the key is a valid Select filter literal; (0) throws if no
        ' row matches, again caught in Load.
        foundRow = dtFIDEICOMISOS.Select("CLAVE = '" & _cveFideicomiso.ToUpper.Trim.Replace("'", "''") & "'")(0)
        txtcveFideicomiso.Text = If(Not IsDBNull(foundRow("CLAVE")), Trim(foundRow("CLAVE")), "")
        txtDescripcion.Text = If(Not IsDBNull(foundRow("DESCRIPCION")), Trim(foundRow("DESCRIPCION")), "")
        ' On this path Operacion is "E", so the entry reads EDITAR and records that the row was
        ' opened.
        _descripcionBITA = "CATALOGO FIDEICOMISOS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA &= ", Division: " & txtcveFideicomiso.Text.Trim & "-" & txtDescripcion.Text.Trim
        Call CreaBitacora()
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAceptar.Click

        mFIDEICOMISOS = New CLS_GENERAL

        ' A failed validation saves and logs nothing.
        If ValidaCapturas() Then
            Try
                With mFIDEICOMISOS
                    .CveFideicomiso = txtcveFideicomiso.Text.Trim
                    .CveEmpresa = _cveempresa.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Usuario = _usuario.Trim
                End With
                ' The log row and success message follow only if the save did not throw.
                mFIDEICOMISOS.ActualizaFideicomisos()
                _descripcionBITA = "CATALOGO FIDEICOMISOS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA &= ", Fideicomiso: " & txtcveFideicomiso.Text.Trim & "-" & txtDescripcion.Text.Trim
                Call CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs when the key box loses focus; edit mode disables that box, so in practice this check
    ''' applies to new entries. A match clears the key, so ValidaCapturas then blocks the save.
    ''' </summary>
    Private Sub ValidaExiste()

        dtFIDEICOMISOS2 = CLS_GENERAL.GetCatFideicomisos(_cveempresa.ToUpper.Trim, txtcveFideicomiso.Text.Trim, "C")

        If dtFIDEICOMISOS2.Select("CLAVE='" & txtcveFideicomiso.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("Clave de Fideicomiso ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveFideicomiso.Text = ""
            txtcveFideicomiso.Focus()
        End If


    End Sub
    ''' <summary>
    ''' Checks the key before the description and reports only the first empty field.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim valida As Boolean = True
        If txtcveFideicomiso.Text.Trim = "" Then

            valida = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveFideicomiso.Focus()

        ElseIf txtDescripcion.Text.Trim = "" Then
            valida = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If

        Return valida
    End Function

    Private Sub txtcveFideicomiso_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcveFideicomiso.LostFocus

        Call ValidaExiste()

    End Sub

    Private Sub CreaBitacora()
        Dim xParametros As CLS_PARAMETROS
        Try
            xParametros = New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            xParametros.Bita_Fecha = Now.Date
            xParametros.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            ' The logged user is the global gUSUARIO login, not the usuario property.
            xParametros.Bita_Usuario = gUSUARIO.Login.Trim
            xParametros.Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath + "   forma : " + Me.Name
            xParametros.Bita_Descripcion = _descripcionBITA
            xParametros.Bita_NombrePc = Environ("COMPUTERNAME")
            xParametros.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' A logging failure is only shown; a save that already ran stays in place.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub
End Class
End Namespace
