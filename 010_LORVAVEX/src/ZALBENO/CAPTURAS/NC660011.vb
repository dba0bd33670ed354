' Edits one absence-type entry of a company's catalog, and can also add one. The caller sets
' CveEmpresa, CveAusen, Operacion and usuario before the form loads. On load the combos are reset
' to their first item, and when Operacion is "E" the stored row is read through
' CLS_GENERAL.GetCatTiposAusen and copied into the controls. Accepting validates the key and
' description, copies the controls into a new CLS_GENERAL and calls ActualizaTiposAusen. Loading
' an entry and saving one each write an audit line through CreaBitacora, using the shared
' _descripcionBITA text.
Imports System.Windows.Forms
Namespace ZALBENO.CAPTURAS
Public Class NC660011

    Dim dtTIPOSAUSENTISMOS As New DataTable
    Dim dtTIPOSAUSENTISMOS2 As New DataTable
    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _cveausen As String
    ''' <summary>
    ''' Stays False until loading ends, so the SelectedIndexChanged events raised while the combos
    ''' are being filled do not run ValidaEstadistico before RubroOriginal is known.
    ''' </summary>
    Dim lcontinua As Boolean = False
    Private _descripcionBITA As String
    Private mTIPOSAUSENTISMOS As CLS_GENERAL
    ''' <summary>
    ''' Index of the stored statistical category taken from the rubroest column. It is 0 for a new
    ''' entry or a null value, and it is restored into cmbEstadistico whenever the pay combo returns
    ''' to "NO".
    ''' </summary>
    Private RubroOriginal As Integer

    Public Property usuario As String
        Set(ByVal value As String)
            _usuario = value
        End Set
        Get
            Return _usuario
        End Get
    End Property

    Public Property Operacion As String
        Set(ByVal value As String)
            _operacion = value
        End Set
        Get
            Return _operacion
        End Get
    End Property

    Public Property CveEmpresa As String
        Set(ByVal value As String)
            _cveempresa = value
        End Set
        Get
            Return _cveempresa
        End Get
    End Property

    Public Property CveAusen As String
        Set(ByVal value As String)
            _cveausen = value
        End Set
        Get
            Return _cveausen
        End Get
    End Property


    Private Sub NC660011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Dim cCopyright As String = My.Application.Info.Copyright.ToString.Trim
            Dim Version As String = "19.9.12.1214"
            sbpMensaje.Text = Version.Trim
            Me.Show()


            SetCatalogosGenerales()
            txtcveAusen.Focus()
            lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC660011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Cancel tells the caller nothing was saved. Dispose is only called for a modeless form,
        ' because a form shown with ShowDialog is not disposed by Close.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Index 0 is the default for every combo. In edit mode TomaDatos then replaces these defaults
    ''' with the stored values.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        Try
            cmbGoceSueldo.SelectedIndex = 0
            cmbModSupervisor.SelectedIndex = 0
            cmbEstadistico.SelectedIndex = 0
            cmbAplicaVar.SelectedIndex = 0
            cmbAplicaPTU.SelectedIndex = 0
            If Operacion = "E" Then TomaDatos()

        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)
        End Try
    End Sub

    Private Sub TomaDatos()
        Try

            txtcveAusen.Enabled = False
            dtTIPOSAUSENTISMOS = CLS_GENERAL.GetCatTiposAusen(_cveempresa.ToUpper.Trim, _cveausen.ToUpper.Trim)
            ' Quotes are doubled so a key such as O'B becomes 'O''B' in the filter. Indexing with
            ' (0) throws when no row matches; the Catch reports it and the form keeps its
            ' defaults.
            Dim dref As Data.DataRow = Me.dtTIPOSAUSENTISMOS.Select("clave = '" & Me._cveausen.ToUpper.Trim.Replace("'", "''") & "'")(0)
            txtcveAusen.Text = If(Not IsDBNull(dref("clave")), Trim(dref("clave")), "")
            txtDescripcion.Text = If(Not IsDBNull(dref("descripcion")), Trim(dref("descripcion")), "")
            ' FindStringExact returns -1 when the stored text matches no item, which leaves the
            ' combo with no selection.
            cmbGoceSueldo.SelectedIndex = cmbGoceSueldo.FindStringExact((Trim(dref("goce").ToString)))
            cmbModSupervisor.SelectedIndex = cmbModSupervisor.FindStringExact((Trim(dref("modificasup").ToString)))
            cmbAplicaVar.SelectedIndex = cmbAplicaVar.FindStringExact((Trim(dref("aplica_variable").ToString)))
            cmbAplicaPTU.SelectedIndex = cmbAplicaPTU.FindStringExact((Trim(dref("aplica_ptu").ToString)))
            ' CInt throws if rubroest holds non-numeric text, and that aborts the rest of the
            ' load.
            RubroOriginal = If(Not IsDBNull(dref("rubroest")), CInt(Trim(dref("rubroest"))), 0)
            ' Called directly because lcontinua is still False, so the combo event above did not
            ' apply the rule.
            ValidaEstadistico()

            ' This path only runs when Operacion is "E", so the label always reads EDITAR here.
            _descripcionBITA = "CATALOGO TIPO DE AUSENTISMOS, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " & Me.CveEmpresa.Trim
            _descripcionBITA += ", Tipo Ausentismo: " & Me.txtcveAusen.Text.Trim & "-" & Me.txtDescripcion.Text.Trim
            _descripcionBITA += ", Goce de Sueldo: " & Me.cmbGoceSueldo.Text.Trim
            _descripcionBITA += ", Modifica Supervisor: " & Me.cmbModSupervisor.Text.Trim
            _descripcionBITA += ", Estadistico: " & Me.cmbEstadistico.Text.Trim
            _descripcionBITA += ", Aplica Variable: " & Me.cmbAplicaVar.Text.Trim
            _descripcionBITA += ", Aplica Ptu: " & Me.cmbAplicaPTU.Text.Trim
            ' The entry is logged as soon as it is opened for editing, before anything is saved.
            CreaBitacora()
        Catch ex As Exception
            MessageBox.Show("TomaDatos : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh object is built on each click, so no values carry over from an earlier save.
        mTIPOSAUSENTISMOS = New CLS_GENERAL

        If ValidaCapturas() = True Then
            Try

                With mTIPOSAUSENTISMOS
                    .CveAusentismo = Me.txtcveAusen.Text.Trim
                    .CveEmpresa = _cveempresa.Trim
                    .Descripcion = Me.txtDescripcion.Text.Trim
                    .Usuario = _usuario.Trim
                    .GoceSueldo = Me.cmbGoceSueldo.Text.Trim
                    .ModSupervisor = Me.cmbModSupervisor.Text.Trim
                    ' The index is sent, not the text. It is 0 whenever ValidaEstadistico has
                    ' disabled the combo.
                    .Rubro = Me.cmbEstadistico.SelectedIndex
                    .AplicaVar = Me.cmbAplicaVar.Text.Trim
                    .AplicaPtu = Me.cmbAplicaPTU.Text.Trim
                    ' If this call throws, the success message and the audit line are both
                    ' skipped.
                    mTIPOSAUSENTISMOS.ActualizaTiposAusen()
                End With
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                _descripcionBITA = "CATALOGO TIPO DE AUSENTISMOS, GRABAR Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")

                _descripcionBITA += ", Empresa: " & Me.CveEmpresa.Trim
                _descripcionBITA += ", Tipo Ausentismo: " & Me.txtcveAusen.Text.Trim & "-" & Me.txtDescripcion.Text.Trim
                _descripcionBITA += ", Goce de Sueldo: " & Me.cmbGoceSueldo.Text.Trim
                _descripcionBITA += ", Modifica Supervisor: " & Me.cmbModSupervisor.Text.Trim
                _descripcionBITA += ", Estadistico: " & Me.cmbEstadistico.Text.Trim
                _descripcionBITA += ", Aplica Variable: " & Me.cmbAplicaVar.Text.Trim
                _descripcionBITA += ", Aplica Ptu: " & Me.cmbAplicaPTU.Text.Trim
                CreaBitacora()
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs each time the key box loses focus. Any row already using the typed key for this company
    ''' clears the box and puts focus back on it, which blocks duplicate keys.
    ''' </summary>
    Private Sub ValidaExiste()
        Dim ccveAusen As String = txtcveAusen.Text.Trim
        dtTIPOSAUSENTISMOS2 = CLS_GENERAL.GetCatTiposAusen(_cveempresa.ToUpper.Trim, txtcveAusen.Text.Trim)
        Dim searchResults() As System.Data.DataRow = dtTIPOSAUSENTISMOS2.Select("clave='" & txtcveAusen.Text.Trim.Replace("'", "''") & "'")

        If searchResults.Length > 0 Then
            MessageBox.Show("Tipo de Ausentismo ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveAusen.Text = ""
            txtcveAusen.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Stops at the first empty field and focuses it. If both fields are filled, the function
    ''' returns the True it was set to at the start.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True
        If txtcveAusen.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveAusen.Focus()
            Return ValidaCapturas
        End If

        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
            Return ValidaCapturas
        End If

    End Function

    Private Sub txtcveAusen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveAusen.LostFocus
        ValidaExiste()
    End Sub

    Private Sub cmbGoceSueldo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGoceSueldo.SelectedIndexChanged
        If (lcontinua) Then
            ValidaEstadistico()
        End If
    End Sub

    ''' <summary>
    ''' Example: if the pay combo reads "SI", the statistical combo is set to index 0 and locked.
    ''' Switching back to "NO" unlocks it and restores RubroOriginal.
    ''' </summary>
    Private Sub ValidaEstadistico()
        If cmbGoceSueldo.Text.Trim = "NO" Then
            cmbEstadistico.Enabled = True
            cmbEstadistico.SelectedIndex = RubroOriginal

        Else
            cmbEstadistico.SelectedIndex = 0
            cmbEstadistico.Enabled = False

        End If
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS
            ' The description is cut to its first 2000 characters before it is stored.
            Me._descripcionBITA = Mid(Me._descripcionBITA, 1, 2000)
            mPARAMETROS.Bita_Fecha = Now.Date
            mPARAMETROS.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ' The log records the global logged-in user, not the usuario property.
            mPARAMETROS.Bita_Usuario = gUSUARIO.Login.Trim
            mPARAMETROS.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mPARAMETROS.Bita_Descripcion = Me._descripcionBITA
            ' The machine name is read from the COMPUTERNAME environment variable.
            mPARAMETROS.Bita_NombrePc = Environ("COMPUTERNAME")
            ' Any failure while logging is only shown in a message, so it never undoes the catalog
            ' save.
            mPARAMETROS.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try


    End Sub


End Class
End Namespace
