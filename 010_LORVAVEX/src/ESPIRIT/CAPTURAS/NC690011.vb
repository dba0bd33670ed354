' A Windows form for adding or editing one entry of a catalog of removal classifications, scoped
' by company and removal type. The caller sets the public properties before showing it. On load
' with Operacion "E", it reads the stored record, fills the fields and locks the key box. Leaving
' the key box checks the typed key against fetched rows and clears it on a match. Accept validates
' both fields, copies them with the properties into a CLS_GENERAL instance to save, and both the
' edit load and each save write an audit entry through CreaBitacora.
Namespace ESPIRIT.CAPTURAS
Public Class NC690011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the rows read to fill the form in edit mode; dtCLASIFICACIONBAJA2 holds the rows used
    ''' by the duplicate-key check.
    ''' </summary>
    Dim dtCLASIFICACIONBAJA As New DataTable
    Dim dtCLASIFICACIONBAJA2 As New DataTable
    Dim _operacion As String
    Dim _usuario As String
    Dim _CveClasiBaja As String
    Dim _CveTipoBaja As String
    Dim _CveEmpresa As String
    ''' <summary>
    ''' Audit text built just before each CreaBitacora call, which reads it from this shared field.
    ''' </summary>
    Dim _descripcionBITA As String
    Dim mCLASIFICACIONBAJA As CLS_GENERAL

    ''' <summary>
    ''' These properties must be set before Load, because the key and company values have Trim
    ''' called on them, which throws on Nothing.
    ''' </summary>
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
    Public Property CveClasiBaja() As String
        Get
            Return _CveClasiBaja
        End Get
        Set(ByVal value As String)
            _CveClasiBaja = value
        End Set
    End Property
    Public Property CveTipoBaja() As String
        Get
            Return _CveTipoBaja
        End Get
        Set(ByVal value As String)
            _CveTipoBaja = value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal value As String)
            _CveEmpresa = value
        End Set
    End Property

    Private Sub NC690011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Showing the form first lets the later Focus call take effect, since a control only
            ' takes focus once it is visible.
            Me.Show()
            SetCatalogosGenerales()
            Me.txtcveTipo.Focus()
        Catch ex As Exception
            MessageBox.Show("NC690011_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' A caller using ShowDialog receives Cancel, meaning nothing was confirmed.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        ' Only "E" loads stored data; any other value, such as "A", leaves the fields empty for a
        ' new entry.
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub
    Private Sub TomaDatos()
        ' The key is locked in edit mode so the saved record keeps the key that was loaded.
        Me.txtcveTipo.Enabled = False
        dtCLASIFICACIONBAJA = CLS_GENERAL.GetCatClasificacionBaja(_CveEmpresa.Trim, _CveTipoBaja.ToUpper.Trim, _CveClasiBaja.ToUpper.Trim)
        Dim rowCCP() As DataRow
        ' Quotes are doubled so a key like O'B stays a valid filter literal. If no row matches,
        ' rowCCP(0) throws, and the Load handler's catch reports it.
        rowCCP = dtCLASIFICACIONBAJA.Select("clave = '" + _CveClasiBaja.ToUpper.Trim.Replace("'", "''") + "'")
        With rowCCP(0)
            Me.txtcveTipo.Text = If(Not IsDBNull(.Item("clave")), Trim(.Item("clave")), "")
            Me.txtDescripcion.Text = If(Not IsDBNull(.Item("descripcion")), Trim(.Item("descripcion")), "")
            ' On this path Operacion is "E", so the label reads EDITAR.
            _descripcionBITA = "CATALOGO CLASIFICACION DE BAJAS, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " + Me.CveEmpresa.Trim()
            _descripcionBITA += ", Tipo de Baja: " + Me.CveTipoBaja.Trim()
            _descripcionBITA += ", Clasificacion de Baja: " + Me.txtcveTipo.Text + "-" + Me.txtDescripcion.Text.Trim
            CreaBitacora()
        End With
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh instance on each click keeps values from an earlier save out of this one.
        mCLASIFICACIONBAJA = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mCLASIFICACIONBAJA
                    .CveTipoBaja = Me._CveTipoBaja.Trim
                    .CveClasificacionBaja = Me.txtcveTipo.Text.Trim
                    .Descripcion = Me.txtDescripcion.Text.Trim
                    .Usuario = Me._usuario.Trim
                    .CveEmpresa = Me._CveEmpresa.Trim
                End With
                ' If the save throws, the catch skips the audit entry and the success message.
                mCLASIFICACIONBAJA.ActualizaClasificacionBaja()
                _descripcionBITA = "CATALOGO CLASIFICACION DE BAJAS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Empresa: " + Me.CveEmpresa.Trim()
                _descripcionBITA += ", Tipo de Baja: " + Me.CveTipoBaja.Trim()
                _descripcionBITA += ", Clasificacion de Baja: " + Me.txtcveTipo.Text + "-" + Me.txtDescripcion.Text.Trim
                CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    Private Sub ValidaExiste()
        Dim MiCve As String
        MiCve = Me.txtcveTipo.Text.Trim
        ' The rows come filtered by the property values, not by the typed key; the Select below
        ' then narrows them to the typed key.
        dtCLASIFICACIONBAJA2 = CLS_GENERAL.GetCatClasificacionBaja(_CveEmpresa.Trim, _CveTipoBaja.ToUpper.Trim, _CveClasiBaja.ToUpper.Trim)
        Dim rowExiste() As DataRow
        rowExiste = dtCLASIFICACIONBAJA2.Select("clave='" & Me.txtcveTipo.Text.Trim.Replace("'", "''") & "'")
        ' Clearing the key on a match makes the empty-key check in ValidaCapturas block the save.
        If rowExiste.Length > 0 Then
            MessageBox.Show("Clave de Clasificacion ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcveTipo.Text = ""
            Me.txtcveTipo.Focus()
        End If
    End Sub
    Private Function ValidaCapturas() As Boolean
        Dim result As Boolean = True
        ' Checks run in order, so only the first missing field is reported and focused.
        If Me.txtcveTipo.Text.Trim = "" Then
            result = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcveTipo.Focus()
        ElseIf Me.txtDescripcion.Text.Trim = "" Then
            result = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
        End If
        Return result
    End Function

    Private Sub txtcveTipo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveTipo.LostFocus
        ValidaExiste()
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim objParam As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            objParam.Bita_Fecha = Now.Date
            ' The time is stored separately as a 24-hour string, for example 14:05:09.
            objParam.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            objParam.Bita_Usuario = gUSUARIO.Login.Trim
            objParam.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            objParam.Bita_Descripcion = _descripcionBITA
            objParam.Bita_NombrePc = Environ("COMPUTERNAME")
            objParam.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
