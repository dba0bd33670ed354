' A Windows form adds or edits one entry of a company's "tipos de baja" catalog: a key, a
' description and an IMSS cause picked from a combo. The caller sets CveEmpresa, usuario,
' Operacion and, for edits, CveTipoBaja before showing it. On load the cause combo is filled, and
' when Operacion is "E" the stored row is read into the fields. Leaving the key box checks for
' duplicates, and Aceptar validates, saves through CLS_GENERAL and logs. Every log entry goes
' through CreaBitacora, which reads the text its callers put in _descripcionBITA.
Namespace ESPIRIT.CAPTURAS
Public Class NC680011
    Private dtTIPOSDEBAJA As New DataTable
    Private dtTIPOSDEBAJA2 As New DataTable
    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _CveTipoBaja As String
    ''' <summary>
    ''' Log text built just before each CreaBitacora call, which cuts it to 2000 characters.
    ''' </summary>
    Private _descripcionBITA As String

    Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

    ''' <summary>
    ''' "E" selects edit mode on load; the save log calls any other value ALTA.
    ''' </summary>
    Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

    Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal value As String)
            _cveempresa = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in edit mode, where TomaDatos upper-cases and trims it, so it must be set before
    ''' the form loads.
    ''' </summary>
    Property CveTipoBaja() As String
        Get
            Return _CveTipoBaja
        End Get
        Set(ByVal value As String)
            _CveTipoBaja = value
        End Set
    End Property

    Private Sub NC680011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Showing first makes the form visible, so the Focus call after loading can take
            ' effect.
            Me.Show()
            SetCatalogosGenerales()
            Me.txtcveTipo.Focus()
        Catch ex As Exception
            MessageBox.Show("NC680011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modal form is left undisposed so the caller can still read DialogResult.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private dtCAUSAIMSS As DataTable

    Private Sub SetCatalogosGenerales()
        ' With no rows the combo stays unbound, and the CausaIMSS saved later is Nothing.
        dtCAUSAIMSS = CLS_CATALOGOS.GetCausaIMSS
        If dtCAUSAIMSS IsNot Nothing AndAlso dtCAUSAIMSS.Rows.Count > 0 Then
            cmbCausaImss.DataSource = dtCAUSAIMSS
            cmbCausaImss.DisplayMember = "DESCRIPCION"
            cmbCausaImss.ValueMember = "CLAVE"
            cmbCausaImss.SelectedIndex = 0
        End If
        If Operacion = "E" Then
            Call TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()

        ' The key is locked so the save updates the same record; a disabled box gets no focus, so
        ' its LostFocus check never runs.
        txtcveTipo.Enabled = False

        dtTIPOSDEBAJA = CLS_GENERAL.GetCatTiposBaja(_cveempresa.ToUpper.Trim, _CveTipoBaja.ToUpper.Trim)
        ' Single quotes are doubled so the filter stays valid. If no row matches, indexing (0)
        ' throws, and the Load handler shows the message.
        Dim row As DataRow = dtTIPOSDEBAJA.Select("clave = '" & _CveTipoBaja.ToUpper.Trim.Replace("'", "''") & "'")(0)
        Me.txtcveTipo.Text = If(Not IsDBNull(row("clave")), Trim(CStr(row("clave"))), "")
        Me.txtDescripcion.Text = If(Not IsDBNull(row("descripcion")), Trim(CStr(row("descripcion"))), "")
        ' Matches on CLAVE, the combo's ValueMember.
        Me.cmbCausaImss.SelectedValue = row("CAUSA_IMSS")

        '****  Bitácora de inserciones.
        _descripcionBITA = "CATALOGO TIPOS DE BAJA, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA += ", Tipo de Baja: " + txtcveTipo.Text.Trim + "-" + txtDescripcion.Text.Trim
        _descripcionBITA += ", Causa IMSS: " + cmbCausaImss.Text.Trim

        ' Opening an entry for edit is logged even if nothing is saved.
        CreaBitacora()
    End Sub

    Private mTIPOSBAJA As CLS_GENERAL

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mTIPOSBAJA = New CLS_GENERAL
        If Not ValidaCapturas() Then Exit Sub

        Try

            With mTIPOSBAJA
                .CveTipoBaja = txtcveTipo.Text.Trim
                .CveEmpresa = _cveempresa.Trim
                .Descripcion = txtDescripcion.Text.Trim
                .Usuario = _usuario.Trim
                ' Stores the selected cause's CLAVE, not its displayed text.
                .CausaIMSS = cmbCausaImss.SelectedValue
            End With

            ' The same call saves both new and edited entries; only the log text tells them apart.
            mTIPOSBAJA.ActualizaTiposBaja()

            '****  Bitácora de inserciones.
            _descripcionBITA = "CATALOGO TIPOS DE BAJA, GRABAR Operacion: " & IIf(Operacion.Trim = "E", "EDITAR", "ALTA")
            _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA += ", Tipo de Baja: " + txtcveTipo.Text.Trim + "-" + txtDescripcion.Text.Trim
            _descripcionBITA += ", Causa IMSS: " + cmbCausaImss.Text.Trim

            ' Reached only if the save did not throw.
            CreaBitacora()

            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub ValidaExiste()
        Dim clave As String
        clave = txtcveTipo.Text.Trim()

        dtTIPOSDEBAJA2 = CLS_GENERAL.GetCatTiposBaja(_cveempresa.ToUpper.Trim, Me.txtcveTipo.Text.Trim)

        ' The typed key is not upper-cased here as it is in TomaDatos. For example, typing x'1
        ' gives the filter clave='x''1'.
        If dtTIPOSDEBAJA2.Select("clave='" & Me.txtcveTipo.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("Motivo de Cambio ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcveTipo.Text = ""
            Me.txtcveTipo.Focus()
        End If
    End Sub

    Private Function ValidaCapturas() As Boolean
        Dim aux As Boolean = True
        ' Fields are checked in order, and only the first empty one is reported and focused.
        If txtcveTipo.Text.Trim = "" Then
            aux = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveTipo.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            aux = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()

        End If
        Return aux
    End Function

    ''' <summary>
    ''' Fires on each exit from the key box, so a duplicate key is cleared before Aceptar is
    ''' pressed.
    ''' </summary>
    Private Sub txtcveTipo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveTipo.LostFocus
        ValidaExiste()
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS
            ' Mid keeps characters 1 to 2000; shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With mPARAMETROS
                .Bita_Fecha = Now.Date
                ' The time is stored as a 24-hour string beside the date-only value.
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ$("COMPUTERNAME")
            End With
            mPARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
