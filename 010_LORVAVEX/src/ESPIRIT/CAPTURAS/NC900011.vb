' Edits one row of a satellites catalog (product, reference, SQL Server instance, login, password
' and three database names) in a WinForms dialog. The caller sets ID and Operacion before the form
' loads. When Operacion is "E", loading fills the controls from the row with that ID and writes an
' audit entry. Accept validates two fields, saves the fields through
' CLS_CATALOGOS.ActualizaSatelites, then builds the same audit text and records it through
' CreaBitacora. A separate button checks the entered credentials by opening a SqlConnection to
' each of the three database names in turn.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Public Class NC900011

    ''' <summary>
    ''' Holds the table returned for the current ID; TomaDatos reads the matching row from it.
    ''' </summary>
    Dim dtSATELITES As New DataTable
    Dim _operacion As String
    Dim _usuario As String
    ''' <summary>
    ''' Audit text built by TomaDatos and btnAceptar_Click just before each CreaBitacora call, which
    ''' cuts it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String
    Dim _Id As Integer

    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

    ''' <summary>
    ''' Mode flag: "E" makes SetCatalogosGenerales load the existing row; in the audit text "A" is
    ''' written as ALTA and any other value as EDITAR.
    ''' </summary>
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property
    ''' <summary>
    ''' Key of the catalog row to load and to pass to ActualizaSatelites; set it before the form
    ''' loads.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Private Sub NC900011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Shows the form before filling it, so the later Focus call lands on a visible
            ' control.
            Me.Show()
            Call SetCatalogosGenerales()
            txtInstancia.Focus()
        Catch ex As Exception
            MessageBox.Show("NC900011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click


        ' A modal caller reads Cancel from DialogResult; Dispose runs only for a modeless form, so
        ' a modal caller can still read the form after Close.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)

    End Sub

    Private Sub SetCatalogosGenerales()

        ' Starts the product combo on its first entry; for "E" TomaDatos then overwrites it with
        ' the stored product.
        cmbProducto.SelectedIndex = 0

        If Operacion = "E" Then
            Call TomaDatos()
        End If


    End Sub

    Private Sub TomaDatos()
        Dim dtrow As DataRow

        dtSATELITES = CLS_CATALOGOS.GetCatalogoSatelites(ID)
        ' Takes the first row whose ID matches; if none matches, indexing (0) throws and the Load
        ' handler's catch shows the error.
        dtrow = dtSATELITES.Select("ID = " & ID)(0)

        ' FindStringExact returns -1 when the stored product is not in the list, which leaves the
        ' combo with no selection.
        cmbProducto.SelectedIndex = cmbProducto.FindStringExact(IIf(Not IsDBNull(dtrow("PRODUCTO")), Trim(dtrow("PRODUCTO")), ""))
        ' Each field is trimmed, and a DBNull column becomes an empty string, so the text boxes
        ' never receive a null.
        txtReferencia.Text = IIf(Not IsDBNull(dtrow("REFERENCIA")), Trim(dtrow("REFERENCIA")), "")
        txtInstancia.Text = IIf(Not IsDBNull(dtrow("DB_SQLSERVER")), Trim(dtrow("DB_SQLSERVER")), "")
        txtUsuario.Text = IIf(Not IsDBNull(dtrow("USR_LOGIN")), Trim(dtrow("USR_LOGIN")), "")
        txtPassword.Text = IIf(Not IsDBNull(dtrow("USR_PASSWORD")), Trim(dtrow("USR_PASSWORD")), "")

        txtDBEbook.Text = IIf(Not IsDBNull(dtrow("DB_SISTEMA")), Trim(dtrow("DB_SISTEMA")), "")
        txtDBEstuder.Text = IIf(Not IsDBNull(dtrow("DB_ESTUDER")), Trim(dtrow("DB_ESTUDER")), "")
        txtDBPassword.Text = IIf(Not IsDBNull(dtrow("DB_PASSWORD")), Trim(dtrow("DB_PASSWORD")), "")

        ' Loading an existing row also writes an audit entry, labelled EDITAR because Operacion is
        ' "E" here.
        _descripcionBITA = "CATALOGO SATELITES, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += "Producto : " & cmbProducto.Text.Trim
        _descripcionBITA += ", Referencia : " & txtReferencia.Text.Trim
        _descripcionBITA += ", Instancia : " & txtInstancia.Text.Trim
        _descripcionBITA += ", Usuario : " & txtUsuario.Text.Trim
        ' The login password is masked in the audit text, while the third database value is
        ' written as entered.
        _descripcionBITA += ", Password : ********"
        _descripcionBITA += ", dbEbook : " & txtDBEbook.Text.Trim
        _descripcionBITA += ", dbEstuder : " & txtDBEstuder.Text.Trim
        _descripcionBITA += ", dbPassword : " & txtDBPassword.Text.Trim
        Call CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            ' Nothing is saved unless both required fields pass.
            If Not ValidaCapturas() Then Exit Sub

            ' Every value is trimmed before saving; ID selects the row to update.
            CLS_CATALOGOS.ActualizaSatelites(ID, cmbProducto.Text.Trim, txtReferencia.Text.Trim, txtInstancia.Text.Trim, txtUsuario.Text.Trim, txtPassword.Text.Trim, txtDBEbook.Text.Trim, txtDBEstuder.Text.Trim, txtDBPassword.Text.Trim)

            ' The audit text is rebuilt from the controls after saving, so it records the values
            ' that were just written.
            _descripcionBITA = "CATALOGO SATELITES, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += "Producto : " & cmbProducto.Text.Trim
            _descripcionBITA += ", Referencia : " & txtReferencia.Text.Trim
            _descripcionBITA += ", Instancia : " & txtInstancia.Text.Trim
            _descripcionBITA += ", Usuario : " & txtUsuario.Text.Trim
            _descripcionBITA += ", Password : ********"
            _descripcionBITA += ", dbEbook : " & txtDBEbook.Text.Trim
            _descripcionBITA += ", dbEstuder : " & txtDBEstuder.Text.Trim
            _descripcionBITA += ", dbPassword : " & txtDBPassword.Text.Trim

            Call CreaBitacora()

            ' The confirmation appears only if the update and the audit step raised no exception;
            ' CreaBitacora catches its own errors, so an audit failure still ends here.
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Checks instance first, then reference, and reports only the first empty one; trimming makes
    ''' a field of only spaces count as empty.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True
        If txtInstancia.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtInstancia.Focus()
        ElseIf txtReferencia.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtReferencia.Focus()
        End If
    End Function

    Private Sub CreaBitacora()

        Try

            Dim cls As New CLS_PARAMETROS
            ' Mid keeps at most the first 2000 characters: a 2500-character text keeps characters
            ' 1 to 2000, and a shorter text stays whole.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            cls.Bita_Fecha = Now.Date
            ' Date and time are stored apart: Bita_Fecha holds only the date, and Bita_Hora a
            ' 24-hour string such as "14:05:09".
            cls.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            cls.Bita_Usuario = gUSUARIO.Login.Trim
            ' Records the executable path plus this form's name, so the entry shows which screen
            ' produced it.
            cls.Bita_Ejecuta = Application.ExecutablePath & "   forma : " + Me.Name
            cls.Bita_Descripcion = _descripcionBITA
            cls.Bita_NombrePc = Environ("COMPUTERNAME")
            cls.InsertBitacoraUsuarios()

        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub btnVerificaConexion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerificaConexion.Click

        Dim strConnection, strInstancia, strUsuario, strPassword, strDBEbook, strDBEstuder, strDBPassword As String
        Dim objConnection As New SqlConnection

        strInstancia = txtInstancia.Text.Trim
        strUsuario = txtUsuario.Text.Trim
        strPassword = txtPassword.Text.Trim
        strDBEbook = txtDBEbook.Text.Trim
        strDBEstuder = txtDBEstuder.Text.Trim
        strDBPassword = txtDBPassword.Text.Trim

        strDBEbook = IIf(Not strDBEbook Is Nothing, strDBEbook, "")
        strDBEstuder = IIf(Not strDBEstuder Is Nothing, strDBEstuder, "")
        strDBPassword = IIf(Not strDBPassword Is Nothing, strDBPassword, "")

        Try
            ' Every attempt uses the same server, uid and pwd and changes only the database name.
            strConnection = "server=" & strInstancia & ";uid=" & strUsuario & ";pwd=" & strPassword & ";database=" & strDBEbook.Trim & ";"
            objConnection = New SqlConnection(strConnection)
            objConnection.Open()
            objConnection.Close()

        Catch ex As Exception
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & strDBEbook.Trim & Chr(13) & Chr(10) & "O Revise Instancia de SQL, Usuario, Password.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Stops at the first database that fails, so the success message needs all three
            ' connections to open; Finally still disposes the connection before the Exit Sub takes
            ' effect.
            Exit Sub
        Finally
            objConnection.Dispose()
        End Try

        Try
            strConnection = "server=" & strInstancia & ";uid=" & strUsuario & ";pwd=" & strPassword & ";database=" & strDBEstuder.Trim & ";"
            objConnection = New SqlConnection(strConnection)
            objConnection.Open()
            objConnection.Close()

        Catch ex As Exception
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & strDBEstuder.Trim & Chr(13) & Chr(10) & "O Revise Instancia de SQL, Usuario, Password.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            objConnection.Dispose()
        End Try

        Try
            ' The third attempt uses the database-password box as a database name, exactly like
            ' the two boxes above.
            strConnection = "server=" & strInstancia & ";uid=" & strUsuario & ";pwd=" & strPassword & ";database=" & strDBPassword.Trim & ";"
            objConnection = New SqlConnection(strConnection)
            objConnection.Open()
            objConnection.Close()

        Catch ex As Exception
            MessageBox.Show("No se pudo establecer conexión con la base de datos " & strDBPassword.Trim & Chr(13) & Chr(10) & "O Revise Instancia de SQL, Usuario, Password.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            objConnection.Dispose()
        End Try
        MessageBox.Show("Conexión con base de datos realizada con exito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

End Class
End Namespace
