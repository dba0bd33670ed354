' A Windows Forms dialog for viewing and editing one record of the entity catalog. When Operacion
' is "E", the form loads that record by its key, shows the record's municipalities in a read-only
' grid and fills the text boxes. Accept validates the fields, saves them through
' CLS_GENERAL.ActualizaEntidades and writes an audit entry. The caller must set Operacion,
' CveEntidad and usuario before showing the form. _descripcionBITA is rebuilt just before each
' CreaBitacora call, because that method logs whatever text the field holds.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC720011
    Inherits System.Windows.Forms.Form


#Region " Declaracion de objetos y variables "
    ''' <summary>
    ''' Holds the rows for the key given in CveEntidad; TomaDatos reads the displayed record from
    ''' here.
    ''' </summary>
    Private dtENTIDADES As New DataTable
    ''' <summary>
    ''' Holds the catalog queried with an empty key, used only by the duplicate-key check in
    ''' ValidaExiste.
    ''' </summary>
    Private dtENTIDADES2 As New DataTable
    Private dtMUNICIPIOS As New DataTable
    Private _operacion, _usuario As String
    Private _cveEntidad As String
    Dim _descripcionBITA As String
#End Region

#Region " Codigo generado por el Diseñador de Windows Forms "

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
    Public Property CveEntidad() As String
        Get
            Return _cveEntidad
        End Get
        Set(ByVal Value As String)
            _cveEntidad = Value
        End Set
    End Property

#End Region

    Private mENTIDAD As CLS_GENERAL
    ''' <summary>
    ''' The grid columns are styled before any data is bound. Any exception in loading, including a
    ''' missing record, is caught here and shown with this method's name.
    ''' </summary>
    Private Sub NC720011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetTableStyleM_()

            SetCatalogosGenerales()
            txtCveEntidad.Focus()
        Catch ex As Exception
            MessageBox.Show("NC720011_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modal caller still needs the form after Close to read DialogResult, so only a modeless
        ' form is disposed here.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        ' Only "E" loads data. Any other value leaves the form blank with the key box enabled.
        If Operacion = "E" Then
            TomaDatos()
        End If
    End Sub
    Private Sub TomaDatos()
        txtCveEntidad.Enabled = False
        ' The key is trimmed and upper-cased before both queries, so _cveEntidad must not be
        ' Nothing.
        dtENTIDADES = CLS_GENERAL.GetCatEntidades(_cveEntidad.ToUpper.Trim)
        dtMUNICIPIOS = CLS_GENERAL.GetCatMunicipioByEntidad(_cveEntidad.ToUpper.Trim)


        ' A missing or empty municipality table disables the grid instead of binding it.
        If Not dtMUNICIPIOS Is Nothing AndAlso dtMUNICIPIOS.Rows.Count > 0 Then
            Me.dgDatos.Enabled = True
            Me.dgDatos.DataSource = dtMUNICIPIOS
            dgDatos.Select(0)
        Else
            Me.dgDatos.Enabled = False
            Me.dgDatos.DataSource = Nothing
        End If

        ' Single quotes are doubled for the filter, so O'X becomes 'O''X'. If no row matches,
        ' indexing (0) throws, and the Load handler reports it.
        Dim row As DataRow = dtENTIDADES.Select("clave = '" & _cveEntidad.ToUpper.Trim.Replace("'", "''") & "'")(0)

        ' IIf evaluates both arms. That works here because ToString on a DBNull value gives an
        ' empty string.
        txtCveEntidad.Text = IIf(IsDBNull(row("clave")) = False, Trim(row("clave").ToString), "")
        txtDescripcion.Text = IIf(IsDBNull(row("descripcion")) = False, Trim(row("descripcion").ToString), "")
        txtAbreviacion.Text = IIf(IsDBNull(row("abreviacion")) = False, Trim(row("abreviacion").ToString), "")
        txtPorcentaje.Text = IIf(IsDBNull(row("porcentaje")) = False, Trim(row("porcentaje").ToString), "")
        ' TomaDatos only runs when Operacion is "E", so the label here is always "EDITAR".
        _descripcionBITA = "CATALOGO ENTIDADES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Entidad : " & txtCveEntidad.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA &= ", Abreviacion : " & txtAbreviacion.Text.Trim
        _descripcionBITA &= ", Porcentaje : " & txtPorcentaje.Text.Trim
        ' An audit entry is written just for opening a record for editing.
        CreaBitacora()
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        mENTIDAD = New CLS_GENERAL()
        If ValidaCapturas() Then
            Try

                With mENTIDAD
                    .CveEntidad = txtCveEntidad.Text.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    .Abreviacion = txtAbreviacion.Text.Trim
                    ' Porcentaje is not validated. An empty or non-numeric value makes CDbl throw,
                    ' and the Catch below shows the error, so nothing is saved or logged.
                    .Porcentaje = CDbl(txtPorcentaje.Text.Trim)
                    .Usuario = _usuario.Trim
                End With

                ' The save runs before the log, so a failed save skips both the confirmation and
                ' the audit entry.
                mENTIDAD.ActualizaEntidades()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                _descripcionBITA = "CATALOGO ENTIDADES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Entidad : " & txtCveEntidad.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA &= ", Abreviacion : " & txtAbreviacion.Text.Trim
                _descripcionBITA &= ", Porcentaje : " & txtPorcentaje.Text.Trim
                CreaBitacora()


            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' If any catalog row already has the typed key, the box is cleared and refocused so the
    ''' duplicate cannot be kept.
    ''' </summary>
    Private Sub ValidaExiste()

        Dim dgClave As String
        dgClave = txtCveEntidad.Text.Trim
        dtENTIDADES2 = CLS_GENERAL.GetCatEntidades("")
        If dtENTIDADES2.Select("clave='" & txtCveEntidad.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("Clave de entidad ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveEntidad.Text = ""
            txtCveEntidad.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Only the first empty required field is reported. The key is checked before the description,
    ''' and the method returns at that point.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim validacion As Boolean = True
        If txtCveEntidad.Text.Trim = "" Then
            validacion = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCveEntidad.Focus()
            Return validacion
        ElseIf txtDescripcion.Text.Trim = "" Then
            validacion = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
            Return validacion
        End If
        Return validacion

    End Function


    ''' <summary>
    ''' Runs on every focus loss, including when the key box is empty.
    ''' </summary>
    Private Sub txtCveEntidad_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCveEntidad.LostFocus

        ValidaExiste()

    End Sub

    Private Sub txtPorcentaje_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPorcentaje.KeyPress
        Dim iKey As Short
        iKey = Asc(e.KeyChar)
        iKey = SoloNumeros(iKey, CType(sender, TextBox).Text)
        If iKey = 0 Then
            ' Marking the key as handled stops the character from reaching the text box.
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the key code to accept it, or 0 to reject it. For example, '5' (53) is found in the
    ''' allowed set and returned, while 'a' (97) gives InStr 0 and returns 0. Dots are not counted,
    ''' so "1.2.3" can be typed.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Backspace (8) is always let through so the user can delete.
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Return SoloNumeros
        End If
        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If


    End Function

    Private Sub CreaBitacora()
        Try
            Dim objPantallas As CLS_PARAMETROS
            objPantallas = New CLS_PARAMETROS
            ' Truncates the audit text to its first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With objPantallas
                .Bita_Fecha = Now.Date()
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                ' The audit user comes from the global gUSUARIO login, not from this form's
                ' usuario property.
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' Audit errors are shown, not rethrown, so a failed log does not undo a save that
            ' already succeeded.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    Private Sub SetTableStyleM_()

        Try
            ' Set property values for the DataGrid control. 
            dgDatos.AllowNavigation = True
            ' Unir a la tabla mapeada del grid.
            Dim TableStyle As DataGridTableStyle = dgDatos.TableStyles(0)

            Dim aColumn As DataGridTextBoxColumn

            ' Títulos
            aColumn = New DataGridTextBoxColumn()
            ' MappingName must match the column names in the table from GetCatMunicipioByEntidad,
            ' or the column stays empty.
            aColumn.MappingName = "clave"
            aColumn.HeaderText = "Clave"
            aColumn.Alignment = HorizontalAlignment.Left
            aColumn.Width = 60

            TableStyle.GridColumnStyles.Add(aColumn)
            aColumn = New DataGridTextBoxColumn()
            aColumn.MappingName = "MUNICIPIO"
            aColumn.HeaderText = "Municipio"
            aColumn.Alignment = HorizontalAlignment.Left
            aColumn.Width = 483
            aColumn.NullText = ""

            TableStyle.GridColumnStyles.Add(aColumn)
            ' The grid only shows the municipalities; nothing in it can be edited.
            TableStyle.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyleM_ : " & ex.Message)
        End Try

    End Sub

End Class
End Namespace
