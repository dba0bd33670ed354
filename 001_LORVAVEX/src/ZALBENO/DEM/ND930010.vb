' Maintains a configuration list that pairs a renglon number with a concept key and a
' gravado/exento flag, shown in a read-only grid. On load, and again after each insert or delete,
' SetCatalogosGenerales reloads three tables: the configuration rows bound to the grid and the
' renglon and concept catalogs used to check input. btnNuevo opens a capture panel. Its fields are
' filled by typing or by F4/double-click help, checked against the catalogs when they lose focus,
' and saved by btnGuardar, after which LimpiaCampos_ hides the panel. The lContinua flag is shared
' between the help routines and the LostFocus handlers so that opening a help dialog skips that
' check.
Imports System.IO
Imports System.Data
Imports System.Math
Imports System.Drawing.Color
Imports System.Drawing.SystemColors

Namespace ZALBENO.DEM
Public Class ND930010
    Dim dtCONFIGURACION As DataTable
    Dim dtRENGLONES As DataTable
    Dim dtCONCEPTOS As DataTable

    ''' <summary>
    ''' While False, both LostFocus handlers skip catalog validation; the help routines set it False
    ''' because their dialog takes focus away from the text box.
    ''' </summary>
    Dim lContinua As Boolean = True

    Private Sub ND930010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        dtCONFIGURACION = New DataTable
        ' 392 is the grid height while the capture panel is hidden; btnNuevo shrinks it to 256 to
        ' make room for the panel and LimpiaCampos_ restores it.
        dgDatos.Height = 392
        pnlCaptura.Visible = False

        ' Column styles are built before SetCatalogosGenerales binds the first data.
        SetTableStyle_()
        SetCatalogosGenerales()

    End Sub

    Private Sub ND930010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter behaves like Tab, moving focus to the next control in tab order.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 and selects the whole row, so the grid acts as a
    ''' row picker; btnBorrar reads column 0 of this row.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim _DataGridCell As DataGridCell
        _DataGridCell.RowNumber = dgDatos.CurrentRowIndex
        _DataGridCell.ColumnNumber = 0
        dgDatos.CurrentCell = _DataGridCell
        dgDatos.Select(_DataGridCell.RowNumber)
    End Sub

    Private Sub txts_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
                                    Handles txtRenglon.GotFocus, txtConcepto.GotFocus
        If sender Is txtRenglon Then
            sbpMensaje.Text = "<F4> Ayuda Renglones"
        ElseIf sender Is txtConcepto Then
            sbpMensaje.Text = "<F4> Ayuda Conceptos"
        End If
    End Sub

    Private Sub txts_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                                    Handles txtRenglon.KeyDown, txtConcepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            If sender Is txtRenglon Then
                AyudaRenglones_()
            ElseIf sender Is txtConcepto Then
                AyudaConceptos_()
            End If
            ' The flag is restored only after the help dialog has returned, so the focus change it
            ' caused was already ignored.
            lContinua = True
        End If
    End Sub

    Private Sub txts_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
                                    Handles txtRenglon.DoubleClick, txtConcepto.DoubleClick
        lContinua = False
        If sender Is txtRenglon Then
            AyudaRenglones_()
        ElseIf sender Is txtConcepto Then
            AyudaConceptos_()
        End If
        lContinua = True
    End Sub

    Private Sub txtRenglon_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRenglon.LostFocus
        Dim oRows() As DataRow
        Try
            If lContinua Then
                If txtRenglon.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' The text goes through CInt before entering the filter, so "007" looks up
                    ' renglon 7; a non-numeric value raises an exception reported by the Catch.
                    oRows = dtRENGLONES.Select("renglon ='" & CInt(txtRenglon.Text.Trim) & "'")
                    If oRows.Length > 0 Then
                        lblRenglon.Text = oRows(0).Item("descripcion").trim
                    Else
                        ' An unknown number clears both the code and its description and returns
                        ' focus, so the user cannot leave the field with an invalid value.
                        MessageBox.Show("El numero de Renglon no existe", _
                                        "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtRenglon.Text = ""
                        lblRenglon.Text = ""
                        txtRenglon.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtRenglon_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtConcepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConcepto.LostFocus
        Dim oRows() As DataRow

        Try
            If lContinua Then
                If txtConcepto.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' Single quotes are doubled so a quote inside the key cannot end the filter
                    ' string early.
                    oRows = dtCONCEPTOS.Select("CLAVE_CONCEPTO ='" & txtConcepto.Text.Trim.Replace("'", "''") & "'")
                    If oRows.Length > 0 Then
                        lblConcepto.Text = oRows(0).Item("descripcion").trim
                    Else
                        MessageBox.Show("Clave de Concepto no existe", _
                                        "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtConcepto.Text = ""
                        lblConcepto.Text = ""
                        txtConcepto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtConcepto_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtRenglon_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRenglon.KeyPress
        ' Each key's character code is passed through NumerosMonto; a result of 0 means reject,
        ' and Handled=True discards the key. For example, '5' (53) is kept, 'A' (65) returns 0 and
        ' is dropped, and Backspace (8) is kept.
        Dim nAscii As Short = Asc(e.KeyChar)
        nAscii = NumerosMonto(nAscii, CType(sender, TextBox).Text)
        If nAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        dgDatos.Height = 256
        ' Index 0 is the default; btnGuardar maps index 0 to "G" and any other index to "E".
        cmbGravadoExento.SelectedIndex = 0
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtRenglon.Focus()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                ' Column 0 is the ID column of the selected row, and the delete is keyed by that
                ' value.
                CLS_DECLARACION.DeleteDeclaracionConfiguracion(CInt(dgDatos.Item(dgDatos.CurrentRowIndex, 0)))
                ' Reloading refreshes the grid and re-evaluates whether btnBorrar stays enabled.
                SetCatalogosGenerales()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Dim vGravadoExento As String
        Try
            If ValidaCampos() Then
                vGravadoExento = IIf(cmbGravadoExento.SelectedIndex = 0, "G", "E")
                ' ValidaCampos only checks that both fields are non-empty; whether they exist was
                ' checked when each field lost focus.
                CLS_DECLARACION.InsertDeclaracionConfiguracion(CInt(txtRenglon.Text.Trim), txtConcepto.Text.Trim, vGravadoExento.Trim)
                SetCatalogosGenerales()
                ' The grid is reloaded before the panel is hidden and its fields are cleared.
                LimpiaCampos_()
            End If
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
            ' On failure the panel stays open with its values, and focus returns to the renglon
            ' field for correction.
            txtRenglon.Focus()
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        LimpiaCampos_()
    End Sub

    Private Sub SetCatalogosGenerales()
        dtCONFIGURACION = CLS_DECLARACION.GetCatalogoDeclaracionConfiguracion
        dtRENGLONES = CLS_DECLARACION.GetCatalogoDeclaracionRenglones
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosTabla
        ' With rows present the grid is bound and its first row selected. With none it is unbound
        ' and disabled, and delete is turned off, so btnBorrar never reads a row from an empty
        ' grid.
        If dtCONFIGURACION.Rows.Count > 0 Then
            dgDatos.Enabled = True
            dgDatos.DataSource = dtCONFIGURACION
            btnBorrar.Enabled = True
            dgDatos.Select(0)
        Else
            btnBorrar.Enabled = False
            dgDatos.Enabled = False
            dgDatos.DataSource = Nothing
        End If
    End Sub

    Private Sub SetTableStyle_()
        Try
            With tsConfiguracion
                Dim tcId As New DataGridTextBoxColumn
                With tcId
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    .Alignment = HorizontalAlignment.Left
                    ' Width 0 hides the ID column while keeping it as grid column 0, where
                    ' btnBorrar reads it.
                    .Width = 0
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcId)

                Dim tcRenglon As New DataGridTextBoxColumn
                With tcRenglon
                    .MappingName = "renglon"
                    .HeaderText = "Renglon"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 63
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcRenglon)
                Dim tcDescripcionR As New DataGridTextBoxColumn
                With tcDescripcionR
                    .MappingName = "descripcion"
                    .HeaderText = "Descripcion"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 300
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcDescripcionR)

                Dim tcConcepto As New DataGridTextBoxColumn
                With tcConcepto
                    .MappingName = "CLAVE_CONCEPTO"
                    .HeaderText = "Concepto"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcConcepto)
                Dim tcDescripcionC As New DataGridTextBoxColumn
                With tcDescripcionC
                    .MappingName = "concepto"
                    .HeaderText = "Descripcion"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 180
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcDescripcionC)

                Dim tcTipo As New DataGridTextBoxColumn
                With tcTipo
                    .MappingName = "gravado_exento"
                    .HeaderText = "Tipo"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(tcTipo)

                ' Editing happens only through the capture panel; the grid itself cannot change
                ' data.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Public Function ValidaCampos() As Boolean
        ' The result starts True; the first empty field shows a warning, gets focus and makes the
        ' function return False.
        ValidaCampos = True
        If txtRenglon.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar el Renglon", "Presione el botón para continuar", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

            txtRenglon.Focus()
            Return False
        End If
        If txtConcepto.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar el Concepto", "Presione el botón para continuar", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

            txtConcepto.Focus()
            Return False
        End If
    End Function

    Private Sub AyudaRenglones_()
        Dim odrCAT As DataRow
        Try
            ' ayudaF4x_ receives the catalog table, a title, and the description and key columns
            ' with their headings. It returns the chosen row, or Nothing, in which case the text
            ' box and label keep their values.
            odrCAT = PROCNASA.Funciones.ayudaF4x_(dtRENGLONES, "", "Catálogo de Renglones", _
                                                    "descripcion", "Descripcion", "renglon", "Renglon", "", "", "", "")
            ' Filling the label here means the LostFocus lookup is not needed for a value picked
            ' from the catalog.
            If Not odrCAT Is Nothing Then
                txtRenglon.Text = Trim(odrCAT.Item("renglon"))
                lblRenglon.Text = Trim(odrCAT.Item("descripcion"))
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaRenglones_ : " & ex.Message)
        End Try
    End Sub

    Private Sub AyudaConceptos_()
        Dim odrCAT As DataRow
        Try
            odrCAT = PROCNASA.Funciones.ayudaF4x_(dtCONCEPTOS, "", "Catálogo de Conceptos", _
                                                    "descripcion", "Descripcion", "CLAVE_CONCEPTO", "Clave", "", "", "", "")
            ' Same pattern as AyudaRenglones_, with CLAVE_CONCEPTO as the key column copied into
            ' the text box.
            If Not odrCAT Is Nothing Then
                txtConcepto.Text = Trim(odrCAT.Item("CLAVE_CONCEPTO"))
                lblConcepto.Text = Trim(odrCAT.Item("descripcion"))
            End If
        Catch ex As Exception
            MessageBox.Show("AyudaConceptos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sending the panel back and hiding it, then restoring and focusing the grid, returns the
    ''' screen to browse mode; the four capture fields are cleared last.
    ''' </summary>
    Private Sub LimpiaCampos_()
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 392
        dgDatos.Focus()
        txtRenglon.Text = ""
        lblRenglon.Text = ""
        txtConcepto.Text = ""
        lblConcepto.Text = ""
    End Sub

    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Backspace (code 8) always passes so the user can still correct input.
        If Keyascii = 8 Then     '0-9,Backspace
            NumerosMonto = Keyascii
        Else
            ' InStr returns 0 when the character is not among the ten digits; for example '.'
            ' returns 0 and the key is rejected.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If
        End If
    End Function

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Exports the current grid contents.
        CLS_DECLARACION.ExportaDataGridToExcel(dgDatos)
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' Sequence 0 selects the first help video registered for this screen.
        Ejecuta_Link_Video(0)
    End Sub

    Private Sub Ejecuta_Link_Video(ByVal Secuencia As Integer)
        Try
            Dim strPantalla As String = Me.Name.Trim
            Dim strLink As String
            Dim SISTEMA As String = System.IO.Path.GetFileName(Application.ExecutablePath)
            ' Drops the last four characters of the executable file name, so "APP.exe" becomes
            ' "APP", which is then used as the system key.
            SISTEMA = Mid(SISTEMA.Trim, 1, Len(SISTEMA.Trim) - 4)
            ' The link is looked up by system name, form name and sequence; an empty result means
            ' this screen has no video.
            strLink = CLS_CATALOGOS.GetLinkURLVideo(SISTEMA.Trim, strPantalla.Trim, Secuencia)
            If Not strLink.Trim = String.Empty Then
                ' The link opens in a separate browser process, so the form does not wait for it.
                System.Diagnostics.Process.Start("Iexplore.exe", strLink.Trim)
            Else
                MessageBox.Show("La Pantalla " & strPantalla.Trim & " no Cuenta con Video de Ayuda.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Any failure shows a generic error, without the exception text.
            MessageBox.Show("ERROR al cargar video.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class

End Namespace
