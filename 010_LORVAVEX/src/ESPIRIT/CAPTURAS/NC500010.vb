' Shows the calendar catalogue returned by CLS_CALENDARIOS.GetEntidad in a read-only grid, and
' lets the user add or change a record through an overlay panel. Load builds the column styles and
' then fills the grid, and the cell-change handler keeps the whole current row selected. Editar
' and Nuevo fill or clear the panel's text boxes and lock the grid and main buttons. Guardar
' (update) or GNuevo (insert) copy the trimmed texts into the shared mENTIDAD object, call it,
' reload the grid and unlock the screen. Cancelar unlocks the screen without saving.
Namespace ESPIRIT.CAPTURAS
Public Class NC500010

    ''' <summary>
    ''' Holds the table from the last GetENTIDAD call; each reload replaces it and binds it as the
    ''' grid's data source.
    ''' </summary>
    Dim dtENTIDAD As DataTable

    ''' <summary>
    ''' One data object, created at load and reused for loading, updating and inserting. Its
    ''' properties are set just before each UpdateEntidad or InsertEntidad call, so values from an
    ''' earlier save stay on it until overwritten.
    ''' </summary>
    Private mENTIDAD As CLS_CALENDARIOS

    Private Sub NC500010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The object must exist before GetENTIDAD calls it, and the column styles are added before
        ' any data is bound.
        mENTIDAD = New CLS_CALENDARIOS

        SetTableStyle_()

        GetENTIDAD()

    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim mCell As DataGridCell

        ' Takes the row the user moved to, forces column 0 and selects that row, so clicking any
        ' cell highlights the full row instead of one cell.
        mCell.RowNumber = dgDatos.CurrentRowIndex

        mCell.ColumnNumber = 0

        dgDatos.CurrentCell = mCell

        dgDatos.Select(mCell.RowNumber)

    End Sub

    Private Sub GetENTIDAD()

        Try

            dtENTIDAD = mENTIDAD.GetEntidad

            ' Turns off the grid's blank append row so no record can be typed straight into the
            ' grid; new records go through Nuevo and GNuevo.
            dtENTIDAD.DefaultView.AllowNew = False

            dgDatos.DataSource = dtENTIDAD

            ' Selects the first row only when the table has rows.
            If dtENTIDAD.DefaultView.Count > 0 Then dgDatos.Select(0)

        Catch ex As Exception

            MessageBox.Show("GetCalendariosNomina : " & ex.Message)

        End Try

    End Sub

    Private Sub SetTableStyle_()

        Dim mTextCol As New DataGridTextBoxColumn

        Try

            ' Four text columns are bound by MappingName to fields of the loaded table. Empty
            ' NullText shows database nulls as blank cells.
            With tsENTIDAD

                mTextCol = New DataGridTextBoxColumn
                With mTextCol
                    .MappingName = "CLAVE_ENTIDAD"
                    .HeaderText = "ClaveEntidad"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 85
                    .NullText = ""
                End With
                .GridColumnStyles.Add(mTextCol)


                mTextCol = New DataGridTextBoxColumn
                With mTextCol
                    .MappingName = "ABREVIACION"
                    .HeaderText = "Abreviación"
                    .Alignment = HorizontalAlignment.Center
                    .NullText = ""
                    .Width = 85
                End With
                .GridColumnStyles.Add(mTextCol)


                mTextCol = New DataGridTextBoxColumn
                With mTextCol
                    .MappingName = "NOMBRE"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 200
                    .NullText = ""
                End With
                .GridColumnStyles.Add(mTextCol)

                mTextCol = New DataGridTextBoxColumn
                With mTextCol
                    .MappingName = "IMPUESTO"
                    .HeaderText = "Impuesto"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 85
                    .NullText = ""
                End With
                .GridColumnStyles.Add(mTextCol)

                ' Makes every cell read-only and hides row headers, so changes can only be made
                ' through the panel.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception

            MessageBox.Show("SetTableStyle_ : " & ex.Message)

        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Passes the grid control itself to ExportaDataGridToExcel.
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub Editar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Editar.Click
        Try
            ' Resets the colours, brings Panel3 to the front and disables the grid and main
            ' buttons so the selected row cannot change while editing. GNuevo is hidden so only
            ' Guardar can save, and the first three boxes are disabled, leaving only
            ' txtPeriodosMes editable.
            txtTipoNomina.BackColor = Color.White
            txtPeriodoNomina.BackColor = Color.White
            txtPeriodoActual.ForeColor = Color.Black
            txtPeriodoActual.BackColor = Color.White
            txtTipoNomina.ForeColor = Color.Black
            txtPeriodoNomina.ForeColor = Color.Black
            Panel3.Visible = True
            btnCancelar.Enabled = False
            btnExportar.Enabled = False
            dgDatos.Enabled = False
            GNuevo.Visible = False
            Editar.Enabled = False
            Nuevo.Enabled = False
            txtTipoNomina.Enabled = False
            txtPeriodoNomina.Enabled = False
            txtPeriodoActual.Enabled = False
            Panel3.BringToFront()
            ' Copies cells 0 to 3 of the current row by position, in the order the styles were
            ' added; for a row whose Impuesto is 12, txtPeriodosMes gets "12". If a read throws,
            ' the message appears with the panel already open, and Cancelar restores the screen.
            txtTipoNomina.Text = Convert.ToString(dgDatos.Item(dgDatos.CurrentRowIndex, 0))
            txtPeriodoNomina.Text = Convert.ToString(dgDatos.Item(dgDatos.CurrentRowIndex, 1))
            txtPeriodoActual.Text = Convert.ToString(dgDatos.Item(dgDatos.CurrentRowIndex, 2))
            txtPeriodosMes.Text = Convert.ToString(dgDatos.Item(dgDatos.CurrentRowIndex, 3))
        Catch ex As Exception : MessageBox.Show("Editar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancelar.Click
        ' Undoes the locks set by Editar or Nuevo without saving and brings Panel4 back to the
        ' front.
        Panel3.Visible = False
        btnCancelar.Enabled = True
        btnExportar.Enabled = True
        GNuevo.Visible = True
        dgDatos.Enabled = True
        Editar.Enabled = True
        Nuevo.Enabled = True
        txtTipoNomina.Enabled = True
        txtPeriodoNomina.Enabled = True
        txtPeriodoActual.Enabled = True

        Panel4.BringToFront()
    End Sub

    Private Sub Guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Guardar.Click
        Try
            With mENTIDAD
                ' Only the column 0 key and the txtPeriodosMes value go to UpdateEntidad. The
                ' reload then rebinds the grid so the change shows. The controls are unlocked only
                ' if the update and reload succeed; otherwise the panel stays open.
                .tipo_nomina = txtTipoNomina.Text.Trim
                .Impuesto = txtPeriodosMes.Text.Trim
                .UpdateEntidad()
            End With
            MessageBox.Show("Los datos del Catalogo de Calendarios se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            GetENTIDAD()

            Panel3.Visible = False
            btnCancelar.Enabled = True
            btnExportar.Enabled = True
            GNuevo.Visible = True
            dgDatos.Enabled = True
            Editar.Enabled = True
            Nuevo.Enabled = True
            txtTipoNomina.Enabled = True
            txtPeriodoNomina.Enabled = True
            txtPeriodoActual.Enabled = True

            Panel1.Visible = True
            Panel4.Visible = True
            Panel4.BringToFront()

        Catch ex As Exception : MessageBox.Show("Guardar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub Nuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Nuevo.Click
        ' Opens the same panel with all four boxes cleared. Unlike Editar, it does not disable the
        ' first three boxes or hide GNuevo.
        Try
            Panel3.Visible = True
            btnCancelar.Enabled = False
            btnExportar.Enabled = False
            dgDatos.Enabled = False
            Editar.Enabled = False
            Nuevo.Enabled = False
            Panel3.BringToFront()
            txtTipoNomina.Text = ""
            txtPeriodoNomina.Text = ""
            txtPeriodoActual.Text = ""
            txtPeriodosMes.Text = ""
        Catch ex As Exception : MessageBox.Show("Nuevo_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub GNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GNuevo.Click
        Try
            With mENTIDAD
                ' Sends all four trimmed texts to InsertEntidad, with txtPeriodosMes stored in the
                ' Impuesto property; empty boxes go as empty strings. On success the grid reloads
                ' and the screen unlocks, and GNuevo needs no reset because Nuevo never hid it.
                .tipo_nomina = txtTipoNomina.Text.Trim
                .NAPP = txtPeriodoNomina.Text.Trim
                .PeriodoActual = txtPeriodoActual.Text.Trim

                .Impuesto = txtPeriodosMes.Text.Trim
                .InsertEntidad()
            End With
            MessageBox.Show("Los datos del Catalogo de Calendarios se han actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            GetENTIDAD()

            Panel3.Visible = False
            btnCancelar.Enabled = True
            btnExportar.Enabled = True
            dgDatos.Enabled = True
            Editar.Enabled = True
            Nuevo.Enabled = True

            Panel1.Visible = True
            Panel4.Visible = True
            Panel4.BringToFront()

        Catch ex As Exception : MessageBox.Show("GNuevo_Click : " & ex.Message)
        End Try
    End Sub


End Class
End Namespace
