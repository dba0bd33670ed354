' Form for adding or editing one academic-level catalog entry, made up of a key and a description.
' The caller sets usuario, Operacion and CveNivelEsco before showing it. On load, Operacion "E"
' fills both boxes from the catalog, locks the key box and writes an audit record. Leaving the key
' box checks the full catalog for a duplicate key. Accept validates both boxes, saves through
' CLS_GENERAL.ActualizaNivelAcademico and writes another audit record through CreaBitacora.
Namespace ZALBENO.CAPTURAS
Public Class NC730011

    ''' <summary>
    ''' Holds the lookup of the single key being edited; dtNIVELES2 holds the catalog fetched for
    ''' the duplicate-key check.
    ''' </summary>
    Private dtNIVELES As New DataTable
    Private dtNIVELES2 As New DataTable

    Private _operacion As String
    Private _usuario As String
    Private _cveNivelEsco As String
    ''' <summary>
    ''' Audit text built before each CreaBitacora call, which cuts it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String
    Dim mNIVEL As CLS_GENERAL

    Property usuario() As String
        Set(ByVal Value As String)
            _usuario = Value
        End Set
        Get
            usuario = _usuario
        End Get
    End Property

    Property Operacion() As String
        Set(ByVal Value As String)
            _operacion = Value
        End Set
        Get
            Operacion = _operacion
        End Get
    End Property

    Property CveNivelEsco() As String
        Set(ByVal Value As String)
            _cveNivelEsco = Value
        End Set
        Get
            CveNivelEsco = _cveNivelEsco
        End Get
    End Property

    Private Sub NC730011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is shown first so that the later Focus call can succeed, since a control
            ' must be visible to take focus.
            Me.Show()
            SetCatalogosGenerales()
            txtCveNivelEsco.Focus()
        Catch ex As Exception
            MessageBox.Show("NC730011_Load : " & ex.Message)
        End Try
    End Sub


    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Disposed here only when the form is not modal, so a modal caller can still read
        ' DialogResult.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()
        Dim dr As DataRow

        txtCveNivelEsco.Enabled = False

        dtNIVELES = CLS_GENERAL.GetCatNivelAcademico(_cveNivelEsco.ToUpper.Trim, "S")

        ' Single quotes are doubled so the key fits the Select filter, e.g. O'X becomes 'O''X'. If
        ' no row matches, index (0) throws and the Load handler shows the message.
        dr = dtNIVELES.Select("clave = '" & _cveNivelEsco.ToUpper.Trim.Replace("'", "''") & "'")(0)

        txtCveNivelEsco.Text = IIf(Not IsDBNull(dr("clave")), Trim(dr("clave")), "")
        txtDescripcion.Text = IIf(Not IsDBNull(dr("descripcion")), Trim(dr("descripcion")), "")

        ' Only "A" yields ALTA, so this edit-mode load always records EDITAR.
        _descripcionBITA = "CATALOGO NIVEL ACADEMICO, " & _
        "Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")

        _descripcionBITA += ", " & _
        "Nivel Academico: " & txtCveNivelEsco.Text.Trim & "-" & txtDescripcion.Text.Trim

        Call CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mNIVEL = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mNIVEL
                    .CveNivelEsco = txtCveNivelEsco.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Usuario = _usuario.Trim
                End With
                mNIVEL.ActualizaNivelAcademico()

                ' GRABAR tells a save entry apart from the entry written when an edit is loaded.
                _descripcionBITA = "CATALOGO NIVEL ACADEMICO, GRABAR " & _
                "Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")

                _descripcionBITA += ", " & _
                "Nivel Academico: " & txtCveNivelEsco.Text.Trim & "-" & txtDescripcion.Text.Trim

                Call CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub ValidaExiste()

        Dim CveNV As String

        CveNV = txtCveNivelEsco.Text.Trim
        ' Passes an empty key and then searches the returned table for the typed key; a hit clears
        ' the box and refocuses it.
        dtNIVELES2 = CLS_GENERAL.GetCatNivelAcademico("", "S")

        If dtNIVELES2.Select("clave='" & txtCveNivelEsco.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("Clave de nivel escolar ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveNivelEsco.Text = ""
            txtCveNivelEsco.Focus()
        End If

    End Sub

    Private Function ValidaCapturas() As Boolean
        ' Starts as True and turns False on the first empty box; the key is checked before the
        ' description, so only one message and focus move happen.
        ValidaCapturas = True
        If txtCveNivelEsco.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveNivelEsco.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If

    End Function

    Private Sub txtCveNivelEsco_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCveNivelEsco.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()

        Try

            Dim lPar As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            lPar.Bita_Fecha = Now.Date()
            ' Date and time are stored separately, the time as 24-hour text such as 14:05:09.
            lPar.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ' Records the global login, not the usuario property set by the caller.
            lPar.Bita_Usuario = gUSUARIO.Login.Trim
            lPar.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            lPar.Bita_Descripcion = _descripcionBITA
            lPar.Bita_NombrePc = Environ("COMPUTERNAME")
            lPar.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
