' A form assigns a profile and two SI/NO flags to a user login. Load fills both combo boxes from
' CLS_GENERAL catalogs; when Operacion is "E" it also preselects the stored profile and flags for
' cveLogin and writes an audit entry. Aceptar copies the selections into a CLS_GENERAL instance,
' saves them with ActualizaPerfilesUsuario, and writes a second audit entry. cveLogin and
' Operacion must be set before the form loads, because TomaDatos reads them. _descripcionBITA is
' shared state: each path builds it just before CreaBitacora reads it.
Namespace ZALBENO.CAPTURAS
Public Class NC640011
    Private dtPERFILES As New DataTable
    Private dtUSUARIOS As New DataTable
    Dim _operacion As String
    Dim _usuario As String
    Dim _cveLogin As String
    Dim _descripcionBITA As String
    Dim mPERFILES As CLS_GENERAL
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

    Public Property cveLogin() As String
        Get
            Return _cveLogin
        End Get
        Set(ByVal value As String)
            _cveLogin = value
        End Set
    End Property

    Private Sub NC640011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Show()
            SetCatalogosGenerales()
        Catch ex As Exception
            ' Load errors are reported with the method name as a prefix, and the form stays open
            ' with whatever was bound so far.
            MessageBox.Show("NC640011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Disposal happens here only for modeless display; a modal dialog that is closed is only
        ' hidden, so its DialogResult can still be read.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        Call TomaDatos()

    End Sub

    Private Sub TomaDatos()
        'cmbUsuario
        dtUSUARIOS = CLS_GENERAL.GetCatPerfilesUsuario(_cveLogin.Trim(), Operacion, gCONFIG.DbPass)
        cmbUsuario.DataSource = dtUSUARIOS
        cmbUsuario.DisplayMember = "nombre"
        cmbUsuario.ValueMember = "clave_usuario"
        ' If the catalog returns no rows, this assignment throws, and the Catch in Load reports
        ' it.
        cmbUsuario.SelectedIndex = 0
        'cmbPerfil
        dtPERFILES = CLS_GENERAL.GetCatPerfiles("")
        cmbPerfil.DataSource = dtPERFILES
        cmbPerfil.DisplayMember = "descripcion"
        cmbPerfil.ValueMember = "clave"
        cmbPerfil.SelectedIndex = 0
        If Operacion = "E" Then
            ' Single quotes are doubled for the filter expression, so O'Neil becomes 'O''Neil'.
            ' The (0) index throws if no row matches.
            Dim DR As DataRow = dtUSUARIOS.Select("clave_usuario = '" & _cveLogin.Trim().Replace("'", "''") & "'")(0)

            ' A null key becomes "", which leaves the combo box without a matching item.
            cmbUsuario.SelectedValue = IIf(IsDBNull(DR("clave_usuario")) = False, Trim(DR("clave_usuario")), "")
            cmbPerfil.SelectedValue = IIf(IsDBNull(DR("clave_perfil")) = False, Trim(DR("clave_perfil")), "")

            ' A missing flag defaults to "NO", and only the exact text "SI" after trimming checks
            ' the box.
            Dim _REQACCESO As String = IIf(IsDBNull(DR("REQ_ACCESO")) = False, Trim(DR("REQ_ACCESO")), "NO")
            Me.chkReqAcceso.Checked = IIf(_REQACCESO.Trim() = "SI", True, False)
            Dim _REQMODIFICAR As String = IIf(IsDBNull(DR("REQ_MODIFICAR")) = False, Trim(DR("REQ_MODIFICAR")), "NO")
            Me.chkReqModificar.Checked = IIf(_REQMODIFICAR.Trim() = "SI", True, False)

            ' Inside this branch Operacion is "E", so the label is always EDITAR here.
            _descripcionBITA = "ASIGNAR PERFIL, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Usuario: " & cmbUsuario.SelectedValue.Trim & "-" & cmbUsuario.Text.Trim
            _descripcionBITA &= ", Perfil: " & cmbPerfil.SelectedValue.Trim & "-" & cmbPerfil.Text.Trim
            _descripcionBITA &= ", Req. Acceso: " & _REQACCESO.Trim
            _descripcionBITA &= ", Req. Modificar: " & _REQMODIFICAR.Trim

            Call CreaBitacora()
        End If

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        mPERFILES = New CLS_GENERAL()
        If ValidaCapturas() Then
            Try
                With mPERFILES
                    .CveLogin = cmbUsuario.SelectedValue
                    .CvePerfil = cmbPerfil.SelectedValue
                    .Usuario = _usuario.Trim()
                    .ReqAcceso = IIf(Me.chkReqAcceso.Checked = True, "SI", "NO")
                    .ReqModificar = IIf(Me.chkReqModificar.Checked = True, "SI", "NO")
                End With
                ' The audit entry and the confirmation are reached only if the update returns
                ' without throwing.
                mPERFILES.ActualizaPerfilesUsuario()

                _descripcionBITA = "ASIGNAR PERFIL, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Usuario: " & cmbUsuario.SelectedValue.Trim & "-" & cmbUsuario.Text.Trim
                _descripcionBITA &= ", Perfil: " & cmbPerfil.SelectedValue.Trim & "-" & cmbPerfil.Text.Trim
                _descripcionBITA &= ", Req. Acceso: " & IIf(Me.chkReqAcceso.Checked = True, "SI", "NO")
                _descripcionBITA &= ", Req. Modificar: " & IIf(Me.chkReqModificar.Checked = True, "SI", "NO")
                Call CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub ValidaExiste()

    End Sub

    Private Function ValidaCapturas() As Boolean
        Return True
    End Function

    Private Sub CreaBitacora()
        Try
            Dim dbPARAMETROS As New CLS_PARAMETROS()
            ' The description is cut to its first 2000 characters; shorter text is kept unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            dbPARAMETROS.Bita_Fecha = Now.Date
            ' The time is in 24-hour form, for example 14:05:09.
            dbPARAMETROS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            dbPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            dbPARAMETROS.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            dbPARAMETROS.Bita_Descripcion = _descripcionBITA
            dbPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            dbPARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' Audit failures are shown but not rethrown, so btnAceptar_Click still shows its
            ' success message afterwards.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
