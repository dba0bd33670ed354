Imports System.Windows.Forms

Namespace LORVAVEX.PROCNASA
    ''' <summary>
    ''' The screens' key helpers: F4 opens a catalog to pick a row from, F1 and F3 show the help and
    ''' the note of the focused control, and push_bitacora_ logs a user action.
    ''' </summary>
    Public Module Funciones

        ''' <summary>
        ''' Shows the catalog's rows in a list of up to four columns (field and title pairs; an
        ''' empty field is left out), the first filtered by the text typed. Returns the row picked,
        ''' or Nothing when the list is closed without one.
        ''' </summary>
        Public Function ayudaF4x_(ByVal dt As DataTable, ByVal Filtro As String, ByVal Titulo As String,
                                  ByVal Campo1 As String, ByVal Titulo1 As String, ByVal Campo2 As String, ByVal Titulo2 As String,
                                  ByVal Campo3 As String, ByVal Titulo3 As String, ByVal Campo4 As String, ByVal Titulo4 As String) As DataRow
            Dim vista As New DataView(dt)
            Dim txt As New TextBox With {.Dock = DockStyle.Top, .Text = Filtro}
            Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                               .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoGenerateColumns = False}
            For Each par In {({Campo1, Titulo1}), ({Campo2, Titulo2}), ({Campo3, Titulo3}), ({Campo4, Titulo4})}
                If par(0) <> "" Then grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = par(0), .HeaderText = par(1), .Width = 200})
            Next
            Dim filtra = Sub() vista.RowFilter = String.Format("CONVERT([{0}], 'System.String') LIKE '%{1}%'", Campo1, txt.Text.Replace("'", "''"))
            AddHandler txt.TextChanged, Sub() filtra()
            filtra()
            grid.DataSource = vista
            Using frm As New Form With {.Text = Titulo, .Width = 640, .Height = 420, .StartPosition = FormStartPosition.CenterParent, .KeyPreview = True}
                frm.Controls.Add(grid)
                frm.Controls.Add(txt)
                AddHandler grid.CellDoubleClick, Sub() frm.DialogResult = DialogResult.OK
                AddHandler frm.KeyDown, Sub(s, e)
                                            If e.KeyCode = Keys.Enter Then frm.DialogResult = DialogResult.OK
                                            If e.KeyCode = Keys.Escape Then frm.DialogResult = DialogResult.Cancel
                                        End Sub
                If frm.ShowDialog() <> DialogResult.OK OrElse grid.CurrentRow Is Nothing Then Return Nothing
                Return CType(grid.CurrentRow.DataBoundItem, DataRowView).Row
            End Using
        End Function

        ''' <summary>The catalog list of ayudaF4x_ with up to three columns.</summary>
        Public Function ayudaF4_(ByVal dt As DataTable, ByVal Filtro As String, ByVal Titulo As String,
                                 ByVal Campo1 As String, ByVal Titulo1 As String, ByVal Campo2 As String, ByVal Titulo2 As String,
                                 ByVal Campo3 As String, ByVal Titulo3 As String) As DataRow
            Return ayudaF4x_(dt, Filtro, Titulo, Campo1, Titulo1, Campo2, Titulo2, Campo3, Titulo3, "", "")
        End Function

        ''' <summary>Shows the help text of the control (its AccessibleDescription) or its name.</summary>
        Public Sub ayudaF1_(ByVal Control As Control)
            If Control Is Nothing Then Return
            MessageBox.Show(If(Control.AccessibleDescription, Control.Name), "Ayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>Shows the note of the control: the text of its tag, or its name.</summary>
        Public Sub Nota_(ByVal Control As Control)
            If Control Is Nothing Then Return
            MessageBox.Show(If(Convert.ToString(Control.Tag), Control.Name), "Nota", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>
        ''' Writes the user's action to the user log (BITACORA_USUARIOS) with the date, time, the
        ''' program and the machine; the text is cut to the length given.
        ''' </summary>
        Public Sub push_bitacora_(ByVal Usuario As Classes.CLS_USUARIO, ByVal Descripcion As String, ByVal Largo As Integer)
            Using cn As New SqlClient.SqlConnection([GLOBAL].gCONFIG.CONN_STRING_SIST)
                Dim cm As New SqlClient.SqlCommand("sp_InsertBitacoraUsuarios_", cn) With {.CommandType = CommandType.StoredProcedure}
                cm.Parameters.AddWithValue("@FECHA", Now.Date)
                cm.Parameters.AddWithValue("@HORA", Format(Now, "HH:mm:ss"))
                cm.Parameters.AddWithValue("@USUARIO", Usuario.Login.Trim)
                cm.Parameters.AddWithValue("@EJECUTA", Application.ExecutablePath)
                cm.Parameters.AddWithValue("@DESCRIPCION", Left(Descripcion, Largo))
                cm.Parameters.AddWithValue("@NOMBRE_PC", Environment.MachineName)
                cn.Open()
                cm.ExecuteNonQuery()
            End Using
        End Sub
        ''' <summary>The folder's path with one closing separator, as NC330011 joins a file name to it (a caller that adds "\" itself gets two, which both hosts read as one).</summary>
        Public Function mod_path_(ByVal Ruta As String) As String
            Return Ruta.TrimEnd("\"c, "/"c) & IO.Path.DirectorySeparatorChar
        End Function
    End Module
End Namespace
