' Captures or edits one materials catalog entry (key, description and cost) for a company. Before
' showing the form, the caller sets Operacion, CveEmpresa and CveMaterial. On load, an Operacion
' of "E" makes TomaDatos fetch the row through CLS_GENERAL.GetCatMateriales, fill the text boxes
' and write a log entry. Accept validates the input, copies the values into a new CLS_GENERAL,
' calls ActualizaMateriales and logs again. Each log entry goes through CreaBitacora, which reads
' the _descripcionBITA text that the caller builds just before the call.
Namespace ESPIRIT.CAPTURAS
Public Class NC710011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' dtMATERIALES holds the rows loaded for editing, while the existence check fills
    ''' dtMATERIALES2, so checking a key never replaces the loaded data.
    ''' </summary>
    Private dtMATERIALES As New DataTable
    Private dtMATERIALES2 As New DataTable


    Private _operacion As String
    Property usuario As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property
    Private _usuario As String
    ''' <summary>
    ''' A value of "E" loads an existing record on open, and in the log text "A" reads as ALTA while
    ''' any other value reads as EDITAR.
    ''' </summary>
    Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property
    Private _cveempresa As String
    Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal value As String)
            _cveempresa = value
        End Set
    End Property
    Private _cveMaterial As String
    Property CveMaterial() As String
        Get
            Return _cveMaterial
        End Get
        Set(ByVal value As String)
            _cveMaterial = value
        End Set
    End Property
    Private mMATERIALES As CLS_GENERAL
    ''' <summary>
    ''' Rebuilt from scratch right before each CreaBitacora call, because CreaBitacora logs whatever
    ''' text this field holds at that moment.
    ''' </summary>
    Private _descripcionBITA As String
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    Private Sub NC710011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form before filling it, so the Focus call below works on a visible
            ' control.
            Me.Show()
            SetCatalogosGenerales()
            Me.txtcveMaterial.Focus()
        Catch ex As Exception
            MessageBox.Show("NC710011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modal dialog is left undisposed so its caller can still read DialogResult.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        If Operacion = "E" Then
            Call TomaDatos()
        End If
    End Sub
    Private Sub TomaDatos()
        ' In edit mode the key identifies the record being changed, so it is locked.
        txtcveMaterial.Enabled = False
        dtMATERIALES = CLS_GENERAL.GetCatMateriales(_cveempresa.ToUpper.Trim, _cveMaterial.ToUpper.Trim)
        With dtMATERIALES
            ' Doubling single quotes keeps the filter expression valid, so a key O'B becomes
            ' 'O''B'. The first matching row is used.
            Dim row As DataRow = .Select("clave = '" & _cveMaterial.ToUpper.Trim.Replace("'", "''") & "'")(0)
            ' A DBNull column turns into an empty string, and other values are trimmed.
            txtcveMaterial.Text = If(Not IsDBNull(row.Item("clave")), Trim(row.Item("clave")), "")
            txtDescripcion.Text = If(Not IsDBNull(row.Item("nombre")), Trim(row.Item("nombre")), "")
            txtCosto.Text = If(Not IsDBNull(row.Item("costo")), Trim(row.Item("costo")), "")
            Me._descripcionBITA = "CATALOGO MATERIALES, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            Me._descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            Me._descripcionBITA += ", Material: " & txtcveMaterial.Text.Trim & "-" & txtDescripcion.Text.Trim
            Me._descripcionBITA += ", Costo : " & txtCosto.Text.Trim

            Call CreaBitacora()

        End With
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' A fresh CLS_GENERAL is made on every click, so no values carry over from an earlier
        ' save.
        mMATERIALES = New CLS_GENERAL
        If ValidaCapturas() Then
            Try
                With mMATERIALES
                    .CveMaterial = txtcveMaterial.Text.Trim
                    .CveEmpresa = _cveempresa.Trim
                    .Descripcion = txtDescripcion.Text.Trim
                    ' CDbl converts the cost text, and a failed conversion lands in the Catch
                    ' below.
                    .Costo = CDbl(txtCosto.Text.Trim)

                    Call mMATERIALES.ActualizaMateriales()
                    Me._descripcionBITA = "CATALOGO MATERIALES, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                    Me._descripcionBITA += ", Empresa: " & CveEmpresa.Trim
                    Me._descripcionBITA += ", Material: " & txtcveMaterial.Text.Trim & "-" & txtDescripcion.Text.Trim
                    Me._descripcionBITA += ", Costo : " & txtCosto.Text.Trim

                    Call CreaBitacora()
                    MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End If
    End Sub
    Private Sub ValidaExiste()
        Dim valor As String = txtcveMaterial.Text.Trim
        ' Looks the typed key up for the company and warns and clears the box when it already
        ' exists.
        dtMATERIALES2 = CLS_GENERAL.GetCatMateriales(_cveempresa.ToUpper.Trim, txtcveMaterial.Text.Trim)
        With dtMATERIALES2
            If .Select("clave = '" & txtcveMaterial.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
                MessageBox.Show("Clave de material ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtcveMaterial.Text = ""
                Me.txtcveMaterial.Focus()
            End If
        End With
    End Sub
    Private Function ValidaCapturas() As Boolean
        ' Returns True unless a required box is blank. The key is checked before the description,
        ' so only the first missing field is reported and focused.
        ValidaCapturas = True
        If txtcveMaterial.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtcveMaterial.Focus()
        ElseIf txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtDescripcion.Focus()
        End If
    End Function
    Private Sub txtcveMaterial_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcveMaterial.LostFocus
        ValidaExiste()
    End Sub


    Private Sub txtCosto_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtCosto.KeyPress
        ' SoloNumeros returns 0 for a rejected key, and setting Handled then drops the character.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String) As Short
        ' Backspace (8) always passes so the user can delete text.
        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If

        ' Only digits and the period get through, so '7' returns 55 and 'a' returns 0.
        If InStr("1234567890.", Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If
    End Function

    Private Sub NC710011_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves to the next control the same way Tab does.
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim clases As New CLS_PARAMETROS

            ' Keeps at most the first 2000 characters of the description.
            Me._descripcionBITA = Mid(Me._descripcionBITA, 1, 2000)
            clases.Bita_Fecha = Now.Date
            ' The time is stored as 24-hour text, for example 14:05:09.
            clases.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            clases.Bita_Usuario = gUSUARIO.Login.Trim
            clases.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            clases.Bita_Descripcion = Me._descripcionBITA
            clases.Bita_NombrePc = Environ("COMPUTERNAME")
            clases.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' Errors are shown here instead of being thrown, so a failed log entry does not stop
            ' the save or load that called it.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
