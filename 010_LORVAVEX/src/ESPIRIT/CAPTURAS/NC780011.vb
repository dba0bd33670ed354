' A Windows form for adding or editing one division in a company's division catalog. Before it is
' shown, the caller sets the user, Operacion, the company key and, for edits, the division key. On
' load the fields are cleared; when Operacion is "E", the existing row is fetched through
' CLS_GENERAL and copied into the text boxes. Leaving the key box checks whether that key already
' exists. Accept validates the required fields, saves through CLS_GENERAL.ActualizaDivisiones and
' logs an audit entry. Each audit text is built in the shared _descripcionBITA field just before
' CreaBitacora writes it.
Namespace ESPIRIT.CAPTURAS
Public Class NC780011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' dtDIVISIONES holds the row loaded for editing, while dtDIVISIONES2 holds the duplicate-check
    ''' result, so a check never replaces the loaded data.
    ''' </summary>
    Dim dtDIVISIONES As New DataTable
    Dim dtDIVISIONES2 As New DataTable

    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _cveDivision As String
    Private mDIVISIONES As CLS_GENERAL
    ''' <summary>
    ''' Rebuilt before every CreaBitacora call, which cuts it to 2000 characters before saving.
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

    Public Property cveDivision() As String
        Get
            Return _cveDivision
        End Get
        Set(ByVal Value As String)
            _cveDivision = Value
        End Set
    End Property

    Private Sub NC780011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is made visible before loading, so the later Focus call targets a control
            ' that is already shown.
            Me.Show()
            SetCatalogosGenerales()
            txtcveDivision.Focus()
        Catch ex As Exception
            MessageBox.Show("NC780011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modal form is only hidden by Close and stays undisposed, so the caller can still read
        ' DialogResult; a modeless form is disposed here.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        Me.txtcveDivision.Text = ""
        Me.txtDescripcion.Text = ""
        Me.txtCuenta.Text = ""

        ' Only "E" loads an existing row; any other value leaves blank fields and an enabled key
        ' box for typing a new key.
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()
        Dim drDIVISIONES As DataRow

        ' Disabled in edit mode, so the key cannot change and the box never gets focus, which
        ' means the LostFocus duplicate check never runs.
        txtcveDivision.Enabled = False
        dtDIVISIONES = CLS_GENERAL.GetCatDivisiones(Me._cveempresa.ToUpper.Trim, Me._cveDivision.ToUpper.Trim)
        ' Quotes are doubled for the filter, so O'NEIL becomes 'O''NEIL'; if no row matches, index
        ' 0 throws, and the Try in Load reports it.
        drDIVISIONES = dtDIVISIONES.Select("CLAVE = '" & Me._cveDivision.ToUpper.Trim().Replace("'", "''") & "'")(0)
        txtcveDivision.Text = IIf(Not IsDBNull(drDIVISIONES("CLAVE")), Trim(drDIVISIONES("CLAVE").ToString()), "")
        txtDescripcion.Text = IIf(Not IsDBNull(drDIVISIONES("DESCRIPCION")), Trim(drDIVISIONES("DESCRIPCION").ToString()), "")
        txtCuenta.Text = IIf(Not IsDBNull(drDIVISIONES("CUENTA")), Trim(drDIVISIONES("CUENTA").ToString()), "")

        ' In this path Operacion is "E", so the text reads EDITAR; ALTA appears only when
        ' Operacion is exactly "A".
        _descripcionBITA = "CATALOGO DIVISIONES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA += ", Division: " & txtcveDivision.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA += ", Cuenta : " & txtCuenta.Text.Trim
        CreaBitacora()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mDIVISIONES = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mDIVISIONES
                    .CveDivision = txtcveDivision.Text.Trim
                    .CveEmpresa = _cveempresa.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Cuenta = txtCuenta.Text.Trim
                    .Usuario = _usuario.Trim
                End With
                ' An exception here skips the audit entry and the success message, and the Catch
                ' below reports it instead.
                mDIVISIONES.ActualizaDivisiones()
                '---------------------------------------------------------
                ' ESCRIBE BITACORA EN BASE
                '-------------------------—-------------------------------
                _descripcionBITA = "CATALOGO DIVISION, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                _descripcionBITA += ", Division: " & txtcveDivision.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA += ", Cuenta : " & txtCuenta.Text.Trim
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    Private Sub ValidaExiste()
        Dim strClave As String

        strClave = txtcveDivision.Text.Trim
        ' The typed key is trimmed but not upper-cased, unlike the company key.
        dtDIVISIONES2 = CLS_GENERAL.GetCatDivisiones(Me._cveempresa.ToUpper.Trim, Me.txtcveDivision.Text.Trim)

        ' On a match the key is cleared, so a following Accept click fails validation on the empty
        ' key.
        If dtDIVISIONES2.Select("CLAVE='" & txtcveDivision.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("Clave de division ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveDivision.Text = ""
            txtcveDivision.Focus()
        End If

    End Sub

    Private Function ValidaCapturas() As Boolean
        Dim ret As Boolean = True

        ' The checks run in order, so only the first missing field is reported and focused.
        If txtcveDivision.Text.Trim = "" Then
            ret = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveDivision.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            ret = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If
        Return ret
    End Function

    ''' <summary>
    ''' This fires whenever the box loses focus, including when the user clicks Accept, so the
    ''' duplicate check runs before the save.
    ''' </summary>
    Private Sub txtcveDivision_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveDivision.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Dim objParametros As CLS_PARAMETROS
        Try
            objParametros = New CLS_PARAMETROS
            ' Keeps the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            objParametros.Bita_Fecha = Now.Date
            ' The time is stored separately from the date, in 24-hour form such as 14:05:09.
            objParametros.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            ' The audit user comes from the global gUSUARIO, not from the usuario property.
            objParametros.Bita_Usuario = gUSUARIO.Login.Trim
            objParametros.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            objParametros.Bita_Descripcion = _descripcionBITA
            objParametros.Bita_NombrePc = Environ("COMPUTERNAME")
            'GRABA REGISTRO BITACORA 
            objParametros.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' Failures are only shown, not rethrown, so btnAceptar_Click still shows its success
            ' message after a failed audit write.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
