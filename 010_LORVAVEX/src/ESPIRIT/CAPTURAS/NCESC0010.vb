' Windows Forms screen that maintains two catalogs side by side: escolaridades, stored in
' dtENC_ESCOLARIDAD and shown in dgDatos, and carreras, stored in dtDET_ESCOLARIDAD and shown in
' dgDatos2. Each has the same cycle. Agregar or Editar opens the entry panel and sets a mode flag.
' Grabar reads that flag and either updates or checks for a duplicate and then inserts. Borrar
' deletes the highlighted key. Every successful change reloads the grid from mESCOLARIDAD and
' returns the panels to list mode. Loading and the insert and update calls go through CLS_GENERAL,
' while the duplicate checks and deletes run their own parameterized SQL against
' gCONFIG.CONN_STRING_SIST.
Namespace ESPIRIT.CAPTURAS
Public Class NCESC0010

    ''' <summary>
    ''' Holds the escolaridad table bound to dgDatos. GetCatalogoEscolaridades replaces it with a
    ''' fresh table on every reload.
    ''' </summary>
    Private dtESCOLARIDAD As DataTable
    Private dtCARRERAS As DataTable

    ''' <summary>
    ''' Created in Load and shared by both catalogs for reading, inserting and updating. Any handler
    ''' that reaches it before Load runs would hit Nothing.
    ''' </summary>
    Private mESCOLARIDAD As CLS_GENERAL
    ''' <summary>
    ''' Chooses the branch in btnGrabar_Click. btnEditar_Click sets it to True, btnAgregar_Click
    ''' sets it to False, and a successful save or delete resets it to False. Cancelling leaves it
    ''' unchanged, but the next Agregar or Editar sets it again.
    ''' </summary>
    Private editar_ As Boolean
    ''' <summary>
    ''' Chooses the branch in btnGrabar2_Click. It follows the same set and reset pattern as
    ''' editar_, driven by the carreras buttons.
    ''' </summary>
    Private editar2_ As Boolean

    ''' <summary>
    ''' Each column style is built before its grid is bound, and mESCOLARIDAD must exist before
    ''' either Get call uses it.
    ''' </summary>
    Private Sub NCESC0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mESCOLARIDAD = New CLS_GENERAL

        SetTableStyle_()
        GetCatalogoEscolaridades()

        SetTableStyle2_()
        GetCatalogoCarreras()

    End Sub

    ''' <summary>
    ''' Closes the form without saving anything left in the entry fields.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    '******************************************** Proceso para escolaridad *******************************************

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Moves the current cell to column 0 of the same row and selects that whole row. A click
        ' on any cell therefore highlights the full record that Editar and Borrar will read.
        Dim myDataGridCell As New DataGridCell
        With myDataGridCell
            .RowNumber = dgDatos.CurrentRowIndex
            .ColumnNumber = 0
            dgDatos.CurrentCell = myDataGridCell
            dgDatos.Select(.RowNumber)
        End With
    End Sub


    ''' <summary>
    ''' Adds the two escolaridad columns to tsCalendario. Each MappingName must match a column
    ''' returned by GetCatalogosEscolaridad_, or that column shows nothing. The style is read-only,
    ''' so all changes go through the text boxes and Grabar.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim TextCol As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try
            With Me.tsCalendario

                TextCol = New DataGridTextBoxColumn
                With TextCol
                    .MappingName = "CLAVE_ESCOLARIDAD"
                    .HeaderText = "CLAVE_ESCOLARIDAD"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 200
                    .NullText = ""
                End With

                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                With TextCol
                    .MappingName = "nombre_escolaridad"
                    .HeaderText = "NOMBRE_ESCOLARIDAD"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 200
                    .NullText = ""
                End With
                .GridColumnStyles.Add(TextCol)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds dgDatos to a freshly loaded table. AllowNew = False on the default view removes the
    ''' grid's blank new row, so records can't be typed in directly. On failure the error is shown
    ''' and the old binding stays.
    ''' </summary>
    Private Sub GetCatalogoEscolaridades()

        Try

            dtESCOLARIDAD = mESCOLARIDAD.GetCatalogosEscolaridad_()
            dtESCOLARIDAD.DefaultView.AllowNew = False

            dgDatos.DataSource = dtESCOLARIDAD

        Catch ex As Exception
            MessageBox.Show("GetCatalogoEscolaridades : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Switches to entry mode for a new record. The list buttons are hidden, both fields are
    ''' cleared and shown, and the key box is re-enabled because Editar disables it. Setting editar_
    ''' to False makes Grabar take the insert path.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click

        pnlBotones1.Visible = False
        Label1.Visible = True 'clave
        Label2.Visible = True 'nombre
        txtcveesc.Enabled = True
        txtcveesc.Visible = True
        txtcveesc.Text = ""
        txtnomesc.Visible = True
        txtnomesc.Text = ""
        pnlBotones2.Visible = True
        txtcveesc.Focus()

        editar_ = False

    End Sub

    ''' <summary>
    ''' Returns to list mode and clears both fields. Nothing is written to the database.
    ''' </summary>
    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        pnlBotones1.Visible = True
        Label1.Visible = False 'clave
        Label2.Visible = False 'nombre
        txtcveesc.Visible = False
        txtcveesc.Text = ""
        txtnomesc.Visible = False
        txtnomesc.Text = ""
        pnlBotones2.Visible = False
    End Sub

    ''' <summary>
    ''' Saves the entry panel either as an update or as a new insert, then reloads the grid and
    ''' restores list mode. The dt, cmd and da objects are used only on the insert path.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Dim dt As New DataTable
        Dim SQL_ As String

        Dim Cn_RBD_Escuela As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try
            ' The update path needs no connection of its own. The key box is disabled in edit
            ' mode, so the key passed here is the one loaded from the grid, and only the trimmed
            ' name can differ.
            If editar_ = True Then
                'Actualiza
                mESCOLARIDAD.UpdateCatalogosEscolaridad(txtcveesc.Text.Trim(), txtnomesc.Text.Trim())
                MessageBox.Show("Registro Actualizado Exitosamente")
                GetCatalogoEscolaridades() 'recarga el data grid
                'reestablece los botones
                pnlBotones1.Visible = True
                Label1.Visible = False
                Label2.Visible = False
                txtcveesc.Visible = False
                txtcveesc.Text = ""
                txtnomesc.Visible = False
                txtnomesc.Text = ""
                pnlBotones2.Visible = False

                editar_ = False

            Else

                'Primero se revesa si ya existe el registro
                SQL_ = "SELECT RTRIM(E.CLAVE_ESCOLARIDAD) " & _
                       "FROM dtENC_ESCOLARIDAD E " & _
                       "WHERE(E.CLAVE_ESCOLARIDAD = @CLAVE_ESCOLARIDAD)"

                ' Opens a connection only to check whether the trimmed key already exists. The key
                ' is sent as a parameter, not concatenated into the SQL.
                Cn_RBD_Escuela = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Cn_RBD_Escuela.Open()

                cmd = New SqlClient.SqlCommand
                cmd.Connection = Cn_RBD_Escuela
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = SQL_
                cmd.Parameters.AddWithValue("@CLAVE_ESCOLARIDAD", txtcveesc.Text.Trim)

                da = New SqlClient.SqlDataAdapter(cmd)
                da.Fill(dt)

                ' Only exactly one matching row counts as a duplicate. For example, typing a key
                ' that is already in the grid returns one row, so the message shows, both fields
                ' are cleared, and the form stays in entry mode with nothing inserted. Zero rows
                ' lead to InsertCatalogosEscolaridad and then the reload.
                If dt.Rows.Count = 1 Then

                    MessageBox.Show("El Registro Ya Existe")
                    txtcveesc.Text = ""
                    txtnomesc.Text = ""
                    txtcveesc.Focus()

                Else

                    mESCOLARIDAD.InsertCatalogosEscolaridad(txtcveesc.Text.Trim(), txtnomesc.Text.Trim())

                    MessageBox.Show("Registro Agregado Exitosamente")

                    GetCatalogoEscolaridades() 'recarga el data grid

                    'reestablece los botones
                    pnlBotones1.Visible = True
                    Label1.Visible = False
                    Label2.Visible = False
                    txtcveesc.Visible = False
                    txtcveesc.Text = ""
                    txtnomesc.Visible = False
                    txtnomesc.Text = ""
                    pnlBotones2.Visible = False

                    editar_ = False

                End If

                ' Runs after both the duplicate and the insert outcomes, but not after an
                ' exception. That case is covered by the Finally block.
                Cn_RBD_Escuela.Close()
                cmd.Dispose()
                dt.Dispose()
                da.Dispose()
                Cn_RBD_Escuela.Dispose()

            End If


        Catch ex As Exception
            MessageBox.Show("btnGrabar_ : " & ex.Message)
        Finally
            ' Runs on success and on any exception, so the connection is released even when Open,
            ' Fill or the insert throws. Disposing a SqlConnection that was already disposed above
            ' is allowed.
            If Not Cn_RBD_Escuela Is Nothing Then Cn_RBD_Escuela.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the highlighted escolaridad into the entry fields and switches to edit mode. The
    ''' grid's DataSource is always a DataTable because GetCatalogoEscolaridades assigns one.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dt As DataTable = dgDatos.DataSource 'obtiene el dataSource del dataGrid
            Dim dr As DataRow

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The BindingContext currency manager's Current is the DataRowView at the grid's
                ' position, which CurrentCellChanged keeps on a whole selected row. The late-bound
                ' .trim calls need a string value, so a DBNull in either column throws and is
                ' reported by the Catch.
                dr = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                txtcveesc.Text = dr("CLAVE_ESCOLARIDAD").trim
                txtnomesc.Text = dr("nombre_escolaridad").trim
            End If

            ' When the table is empty, the fields keep whatever text they already held, but the
            ' panel still opens in edit mode.
            pnlBotones1.Visible = False
            Label1.Visible = True
            Label2.Visible = True
            txtcveesc.Visible = True
            ' Locks the key so the update is sent for the record that was loaded. Only the name
            ' stays editable.
            txtcveesc.Enabled = False
            txtnomesc.Visible = True
            pnlBotones2.Visible = True

            txtnomesc.Focus()

            editar_ = True

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the highlighted escolaridad after a Yes/No confirmation, then reloads the grid and
    ''' restores list mode. Answering No does nothing.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim SQL_ As String
        Dim dt As DataTable
        Dim dr As DataRow

        Dim Cn_RBD_Escuela As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand

        Try

            If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                ' The key is copied into the hidden txtcveesc, and the DELETE reads it from there.
                ' If the grid is empty, whatever that box already holds, possibly an empty string,
                ' is used as the key.
                dt = dgDatos.DataSource 'obtiene el dataSource del dataGrid
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    dr = CType(dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember).Current, DataRowView).Row
                    txtcveesc.Text = dr("CLAVE_ESCOLARIDAD").trim
                End If

                ' Removes every dtENC_ESCOLARIDAD row with this key. The success message appears
                ' whether or not a row matched, because the ExecuteNonQuery count is not read.
                SQL_ = "DELETE FROM dtENC_ESCOLARIDAD " & _
                       "WHERE(CLAVE_ESCOLARIDAD = @CLAVE_ESCOLARIDAD)"

                Cn_RBD_Escuela = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Cn_RBD_Escuela.Open()

                cmd = New SqlClient.SqlCommand
                cmd.Connection = Cn_RBD_Escuela
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = SQL_
                cmd.Parameters.AddWithValue("@CLAVE_ESCOLARIDAD", txtcveesc.Text.Trim())
                cmd.ExecuteNonQuery()

                MessageBox.Show("Registro Eliminado Exitosamente")

                GetCatalogoEscolaridades() 'recarga el data grid

                'reestablece los botones
                pnlBotones1.Visible = True
                Label1.Visible = False
                Label2.Visible = False
                txtcveesc.Visible = False
                txtcveesc.Text = ""
                txtnomesc.Visible = False
                txtnomesc.Text = ""
                pnlBotones2.Visible = False

                editar_ = False

                Cn_RBD_Escuela.Close()
                cmd.Dispose()
                Cn_RBD_Escuela.Dispose()

            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        Finally
            ' Releases the connection on every path, including a failed Open or ExecuteNonQuery.
            If Not Cn_RBD_Escuela Is Nothing Then Cn_RBD_Escuela.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Passes dgDatos itself to ExportaDataGridToExcel, so the export works from the grid currently
    ''' bound to dtESCOLARIDAD.
    ''' </summary>
    Private Sub btnexp1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnexp1.Click
        Call ExportaDataGridToExcel(dgDatos)
    End Sub

    '********************************************* Proceso para Carreras *****************************************************

    Private Sub dgDatos2_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos2.CurrentCellChanged

        ' Same full-row selection as dgDatos. Column 0 here is CLAVE_ESCOLARIDAD, and the row
        ' position is what Editar2 and Borrar2 read.
        Dim myDataGridCell As New DataGridCell

        With myDataGridCell
            .RowNumber = dgDatos2.CurrentRowIndex
            .ColumnNumber = 0
            dgDatos2.CurrentCell = myDataGridCell
            dgDatos2.Select(.RowNumber)
        End With

    End Sub


    ''' <summary>
    ''' Adds three read-only columns to tsCalendario2: the escolaridad key, the carrera key and the
    ''' name. The escolaridad key column shows which escolaridad each carrera belongs to, and it is
    ''' the value that txtligaesc edits.
    ''' </summary>
    Private Sub SetTableStyle2_()

        Dim TextCol As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try
            With Me.tsCalendario2

                TextCol = New DataGridTextBoxColumn
                With TextCol
                    .MappingName = "CLAVE_ESCOLARIDAD"
                    .HeaderText = "C.ESC"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 90
                    .NullText = ""
                End With
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                With TextCol
                    .MappingName = "CLAVE_CARRERA"
                    .HeaderText = "C.CARRERA"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 90
                    .NullText = ""
                End With
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                With TextCol
                    .MappingName = "nombre_carrera"
                    .HeaderText = "NOMBRE_CARRERA"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 200
                    .NullText = ""
                End With
                .GridColumnStyles.Add(TextCol)

                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same as GetCatalogoEscolaridades for dtCARRERAS and dgDatos2. AllowNew = False hides the
    ''' grid's new row, and errors keep the previous binding.
    ''' </summary>
    Private Sub GetCatalogoCarreras()

        Try

            dtCARRERAS = mESCOLARIDAD.GetCatalogosCarreras_()
            dtCARRERAS.DefaultView.AllowNew = False

            dgDatos2.DataSource = dtCARRERAS

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCarreras : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens carrera entry with three empty fields. txtligaesc takes the escolaridad key that is
    ''' stored in CLAVE_ESCOLARIDAD. Setting editar2_ to False makes Grabar2 insert.
    ''' </summary>
    Private Sub btnAgregar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar2.Click

        pnlBotones3.Visible = False

        Label3.Visible = True
        Label4.Visible = True 'clave
        Label5.Visible = True

        txtcvecarrera.Enabled = True
        txtcvecarrera.Visible = True
        txtcvecarrera.Text = ""

        txtnomcarrera.Visible = True
        txtnomcarrera.Text = ""

        txtligaesc.Visible = True
        txtligaesc.Text = ""

        pnlBotones4.Visible = True

        txtcvecarrera.Focus()

        editar2_ = False

    End Sub

    ''' <summary>
    ''' Restores list mode for carreras and clears all three fields. editar2_ is left unchanged.
    ''' </summary>
    Private Sub btncancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel2.Click
        pnlBotones3.Visible = True

        Label3.Visible = False
        Label4.Visible = False 'clave
        Label5.Visible = False

        txtcvecarrera.Visible = False
        txtcvecarrera.Text = ""

        txtnomcarrera.Visible = False
        txtnomcarrera.Text = ""

        txtligaesc.Visible = False
        txtligaesc.Text = ""

        pnlBotones4.Visible = False
    End Sub

    ''' <summary>
    ''' Saves the carrera panel. It mirrors btnGrabar_Click but sends three values: carrera key,
    ''' name and escolaridad key.
    ''' </summary>
    Private Sub btnGrabar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar2.Click

        Dim dt As New DataTable
        Dim SQL_ As String

        Dim Cn_RBD_Escuela As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try

            If editar2_ = True Then
                'Actualiza
                mESCOLARIDAD.UpdateCatalogosCarreras(txtcvecarrera.Text.Trim(), txtnomcarrera.Text.Trim(), txtligaesc.Text.Trim())

                MessageBox.Show("Registro Actualizado Exitosamente")

                GetCatalogoCarreras() 'recarga el data grid

                'reestablece los botones
                pnlBotones3.Visible = True

                Label3.Visible = False
                Label4.Visible = False 'clave
                Label5.Visible = False

                txtcvecarrera.Visible = False
                txtcvecarrera.Text = ""

                txtnomcarrera.Visible = False
                txtnomcarrera.Text = ""

                txtligaesc.Visible = False
                txtligaesc.Text = ""

                pnlBotones4.Visible = False

                editar2_ = False

            Else

                'Primero se revesa si ya existe el registro

                SQL_ = "SELECT RTRIM(C.CLAVE_CARRERA) " & _
                       "FROM dtDET_ESCOLARIDAD C " & _
                       "WHERE(C.CLAVE_CARRERA = @CLAVE_CARRERA)"

                ' The duplicate check filters on CLAVE_CARRERA only, not on the escolaridad key. A
                ' carrera key is therefore unique across the whole table.
                Cn_RBD_Escuela = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Cn_RBD_Escuela.Open()

                cmd = New SqlClient.SqlCommand
                cmd.Connection = Cn_RBD_Escuela
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = SQL_
                cmd.Parameters.AddWithValue("@CLAVE_CARRERA", txtcvecarrera.Text.Trim)

                da = New SqlClient.SqlDataAdapter(cmd)
                da.Fill(dt)

                ' Any match at all blocks the insert. For example, a carrera key already stored
                ' under escolaridad A is rejected even when txtligaesc names escolaridad B. In
                ' that case all three fields are cleared and the form stays in entry mode.
                If dt.Rows.Count >= 1 Then

                    MessageBox.Show("El Registro Ya Existe")
                    txtcvecarrera.Text = ""
                    txtnomcarrera.Text = ""
                    txtligaesc.Text = ""
                    txtcvecarrera.Focus()

                Else

                    mESCOLARIDAD.InsertCatalogosCarrera(txtcvecarrera.Text.Trim(), txtnomcarrera.Text.Trim(), txtligaesc.Text.Trim())

                    MessageBox.Show("Registro Agregado Exitosamente")

                    GetCatalogoCarreras() 'recarga el data grid

                    'reestablece los botones
                    pnlBotones3.Visible = True
                    Label3.Visible = False
                    Label4.Visible = False 'clave
                    Label5.Visible = False

                    txtcvecarrera.Visible = False
                    txtcvecarrera.Text = ""

                    txtnomcarrera.Visible = False
                    txtnomcarrera.Text = ""

                    txtligaesc.Visible = False
                    txtligaesc.Text = ""

                    pnlBotones4.Visible = False

                    editar2_ = False

                End If

                ' Reached after the duplicate and insert outcomes. The Finally block still
                ' disposes the connection if anything above throws.
                Cn_RBD_Escuela.Close()
                cmd.Dispose()
                dt.Dispose()
                da.Dispose()
                Cn_RBD_Escuela.Dispose()

            End If

        Catch ex As Exception
            MessageBox.Show("btnGrabar2_ : " & ex.Message)
        Finally
            If Not Cn_RBD_Escuela Is Nothing Then Cn_RBD_Escuela.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Fills the three fields from the highlighted row and switches to edit mode. txtligaesc
    ''' receives CLAVE_ESCOLARIDAD, and a DBNull in any of the three columns throws into the Catch.
    ''' </summary>
    Private Sub btnEditar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar2.Click
        Try

            Dim dt As DataTable = dgDatos2.DataSource 'obtiene el dataSource del dataGrid
            Dim dr As DataRow

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                dr = CType(dgDatos2.BindingContext(dgDatos2.DataSource, dgDatos2.DataMember).Current, DataRowView).Row

                txtcvecarrera.Text = dr("CLAVE_CARRERA").trim
                txtnomcarrera.Text = dr("nombre_carrera").trim
                txtligaesc.Text = dr("CLAVE_ESCOLARIDAD").trim

            End If


            pnlBotones3.Visible = False

            Label3.Visible = True
            Label4.Visible = True 'clave
            Label5.Visible = True

            txtcvecarrera.Visible = True
            ' Only the carrera key is disabled. txtligaesc is not locked, so it stays editable as
            ' well.
            txtcvecarrera.Enabled = False
            txtnomcarrera.Visible = True
            txtligaesc.Visible = True

            pnlBotones4.Visible = True


            txtnomcarrera.Focus()

            editar2_ = True

        Catch ex As Exception
            MessageBox.Show("btnEditar2_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by carrera key after confirmation, then reloads and resets the panel. The key comes
    ''' from the highlighted row, or from the hidden box's leftover text when the grid is empty.
    ''' </summary>
    Private Sub btnBorrar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar2.Click

        Dim SQL_ As String
        Dim dt As DataTable
        Dim dr As DataRow

        Dim Cn_RBD_Escuela As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand

        Try

            If MessageBox.Show("¿Desea borrar el registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                dt = dgDatos2.DataSource 'obtiene el dataSource del dataGrid
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    dr = CType(dgDatos2.BindingContext(dgDatos2.DataSource, dgDatos2.DataMember).Current, DataRowView).Row
                    txtcvecarrera.Text = dr("CLAVE_CARRERA").trim
                End If

                ' Removes every dtDET_ESCOLARIDAD row with this CLAVE_CARRERA, whatever its
                ' escolaridad key. The message shows even when no row matched.
                SQL_ = "DELETE FROM dtDET_ESCOLARIDAD " & _
                       "WHERE(CLAVE_CARRERA = @CLAVE_CARRERA)"

                Cn_RBD_Escuela = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                Cn_RBD_Escuela.Open()

                cmd = New SqlClient.SqlCommand
                cmd.Connection = Cn_RBD_Escuela
                cmd.CommandTimeout = 180
                cmd.CommandType = CommandType.Text
                cmd.CommandText = SQL_
                cmd.Parameters.AddWithValue("@CLAVE_CARRERA", txtcvecarrera.Text.Trim())
                cmd.ExecuteNonQuery()

                MessageBox.Show("Registro Eliminado Exitosamente")

                GetCatalogoCarreras() 'recarga el data grid

                'reestablece los botones
                pnlBotones3.Visible = True
                Label3.Visible = False
                Label4.Visible = False 'clave
                Label5.Visible = False

                txtcvecarrera.Visible = False
                txtcvecarrera.Text = ""
                txtnomcarrera.Visible = False
                txtnomcarrera.Text = ""

                txtligaesc.Visible = False
                txtligaesc.Text = ""

                pnlBotones4.Visible = False

                editar2_ = False

                Cn_RBD_Escuela.Close()
                cmd.Dispose()
                Cn_RBD_Escuela.Dispose()

            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar2_Click : " & ex.Message)
        Finally
            ' Releases the connection whether the delete succeeded or threw.
            If Not Cn_RBD_Escuela Is Nothing Then Cn_RBD_Escuela.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Exports dgDatos2 through the same routine used for the escolaridad grid.
    ''' </summary>
    Private Sub btnexp2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnexp2.Click
        Call ExportaDataGridToExcel(dgDatos2)
    End Sub

End Class
End Namespace
