' Provides a dialog for adding or editing one group catalog entry made of a key (clave) and a
' description (nombre). The caller sets Operacion, CveGrupo and usuario before the form loads.
' When Operacion is "E", Load reads that group's row, fills and locks the key box, and writes an
' audit entry. Leaving the key box queries the catalog and clears the key if it already exists.
' Accept validates both fields, hands them to CLS_GENERAL.ActualizaGrupos, and logs a second audit
' entry through the shared _descripcionBITA text that CreaBitacora reads.
Namespace ESPIRIT.CAPTURAS
Public Class NC760011
    Dim dtGRUPOS As New DataTable
    Dim dtGRUPOS2 As New DataTable
    Private _operacion As String
    Private _usuario As String
    Private _cvegrupo As String
    ''' <summary>
    ''' Audit text assembled by TomaDatos and btnAceptar_Click just before each CreaBitacora call,
    ''' which trims it in place.
    ''' </summary>
    Dim _descripcionBITA As String
    Dim mCENTROCOSTO As CLS_GENERAL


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
    Public Property CveGrupo() As String
        Get
            Return _cvegrupo
        End Get
        Set(ByVal Value As String)
            _cvegrupo = Value
        End Set
    End Property

    ''' <summary>
    ''' Me.Show() makes the form visible before the catalog query runs, and any exception from
    ''' loading ends up in the message box here.
    ''' </summary>
    Private Sub NC760011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            Call SetCatalogosGenerales()
            txtcveGrupo.Focus()

        Catch ex As Exception
            MessageBox.Show("NC760011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Only a modeless form is disposed here; a modal one stays for the caller, which can still
        ' read DialogResult.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        If Me.Operacion = "E" Then
            Me.TomaDatos()
        End If
    End Sub

    ''' <summary>
    ''' Runs only when Operacion is "E", so the IIf below always yields "EDITAR" on this path.
    ''' </summary>
    Private Sub TomaDatos()
        txtcveGrupo.Enabled = False
        dtGRUPOS = CLS_GENERAL.GetCatGrupos(_cvegrupo.ToUpper.Trim)

        ' Doubling quotes keeps the filter literal intact, so a key like O'B becomes 'O''B'. If no
        ' row matches, indexing (0) throws and Load reports it.
        Dim dw As Data.DataRow = dtGRUPOS.Select("clave = '" & _cvegrupo.ToUpper.Trim.Replace("'", "''") & "'")(0)

        txtcveGrupo.Text = If(Not IsDBNull(dw.Item("clave")), Trim(dw.Item("clave")), "")
        txtDescripcion.Text = If(Not IsDBNull(dw.Item("nombre")), Trim(dw.Item("nombre")), "")


        _descripcionBITA = "CATALOGO GRUPOS, Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Grupo : " & txtcveGrupo.Text & "-" & txtDescripcion.Text.Trim

        Call CreaBitacora()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh CLS_GENERAL is created per click, so no values carry over from an earlier save.
        mCENTROCOSTO = New CLS_GENERAL
        Dim ln_flag As Boolean = ValidaCapturas()
        If ln_flag = True Then
            Try
                With mCENTROCOSTO
                    .CveGrupo = txtcveGrupo.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Usuario = _usuario.Trim
                End With

                mCENTROCOSTO.ActualizaGrupos()


                _descripcionBITA = "CATALOGO GRUPOS, GRABAR Operacion: " & IIf(Me.Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Grupo : " & txtcveGrupo.Text & "-" & txtDescripcion.Text.Trim

                Call CreaBitacora()


                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub ValidaExiste()
        Dim ln_Partida As String = txtcveGrupo.Text.Trim

        dtGRUPOS2 = CLS_GENERAL.GetCatGrupos(txtcveGrupo.Text.Trim)

        ' A match means the key is taken, so it is cleared to stop a duplicate insert.
        Dim dr() As DataRow = dtGRUPOS2.Select("clave='" & txtcveGrupo.Text.Trim.Replace("'", "''") & "'")
        If dr.Length > 0 Then
            MessageBox.Show("La clave del Grupo ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveGrupo.Text = ""
            txtcveGrupo.Focus()
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Each failed check uses Exit Function, which returns the Boolean default False; True comes
    ''' back only when both fields are non-blank.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim ll_Return As Boolean = True
        If txtcveGrupo.Text.Trim = "" Then
            ll_Return = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveGrupo.Focus()
            Exit Function
        End If

        If txtDescripcion.Text.Trim = "" Then
            ll_Return = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
            Exit Function
        End If

        Return ll_Return
    End Function

    Private Sub txtcveGrupo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveGrupo.LostFocus
        Call ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim mBitacora As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With mBitacora
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                ' The user comes from the global gUSUARIO, not from the usuario property.
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
            End With
            mBitacora.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub


End Class
End Namespace
