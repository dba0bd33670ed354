' Maintains staffing records: for each branch (sucursal), department and job position (puesto) it
' stores eleven occupancy figures, one for each step from 50% to 100%. On load the three catalogs
' and the full staffing table are fetched and bound to grids. Moving through the branch or
' department grid refilters the staffing grid to that pair through SetViewStaffing_. Saving reads
' the current branch and department keys from column 1 of their grids and chooses insert or update
' by looking the key trio up in the in-memory staffing table, then reloads that table and
' reapplies the filter. The lContinua flag is shared by the focus handlers so that opening an F4
' help list does not trigger the status-bar reset or the position check.
Imports System.Windows.Forms.DialogResult
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_Auxiliares
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_GLOBALS
Imports LORVAVEX.ESPIRIT.CAPTURAS.CLS_STAFFING
Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.CAPTURAS
Public Class NC340011

    ''' <summary>
    ''' The grids show each table's DefaultView, so a RowFilter narrows what they show, while
    ''' DataTable.Select lookups still search every row whatever the view's filter.
    ''' </summary>
    Dim dtSUCURSALES, dtDEPTOS, dtPUESTOS, dtSTAFFING As DataTable
    Dim dsTABLAS As DataSet
    Dim daSTAFF As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' False only while a help list from ayudaDepartamentos or ayudaPuestos is open; the LostFocus
    ''' handlers act only when it is True, so moving focus into the help list neither clears the
    ''' status text nor rejects a half-typed position key.
    ''' </summary>
    Dim lContinua As Boolean = True
    Dim newCurrentRow, newCurrentCol, oldCurrentRow, oldCurrentCol As Integer

#Region "EVENTOS DE LA FORMA"

    ''' <summary>
    ''' Order matters: the styles are set up before any data is bound, and SetStaffing_ must run
    ''' before SetCatalogosGenerales, because that method ends by calling SetViewStaffing_, which
    ''' sets a filter on dtSTAFFING and would fail on a table that is still Nothing.
    ''' </summary>
    Private Sub NC340010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetTableStyleSucursal()
        SetTableStyleDepartamento()
        SetTableStyleStaffing()
        SetStaffing_()
        SetCatalogosGenerales()

    End Sub

    Private Sub NC340010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Enter moves focus to the next control in tab order, so data entry can go on with Enter
        ' as with Tab.
        If e.KeyCode = Keys.Enter Then
            Call ProcessTabKey(True)
        End If

    End Sub

    Private Sub NC340010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing


    End Sub

#End Region

#Region "CONTROLES"

    Private Sub txtDepto_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepto.TextChanged

        Dim s As String = ""

        If txtDepto.Text.Trim() = "" Then
            s = ""
        Else
            ' Builds a prefix match; brackets are wrapped so LIKE reads them literally and single
            ' quotes are doubled for the filter's string literal, so typing A'[1 gives CLAVE_DEPTO
            ' LIKE 'A''[[]1*'. Blank or whitespace-only text leaves the filter empty, which shows
            ' every department.
            s = "CLAVE_DEPTO LIKE '" & System.Text.RegularExpressions.Regex.Replace(txtDepto.Text, "[\[\]]", "[$0]").Replace("'", "''") & "*'"
        End If

        ' Mono's grid throws on a selection after a filter that left no row: unbound while it is filtered, so that it
        ' takes the rows anew, and bound again also when the filter refuses the key.
        dgDeptos.DataSource = Nothing
        Try
            dtDEPTOS.DefaultView.RowFilter = s
        Finally
            dgDeptos.DataSource = dtDEPTOS
        End Try

        ' Highlights the first visible department after filtering; when nothing matches, no row is
        ' selected.
        If dtDEPTOS.DefaultView.Count > 0 Then
            dgDeptos.Select(0)
        End If

    End Sub

    Private Sub txtDepto_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepto.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Departamentos"
    End Sub

    Private Sub txtDepto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepto.LostFocus
        ' Skipped while a help list is open, so the F4 hint stays on the status bar during the
        ' lookup.
        If lContinua = True Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub txtDepto_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDepto.KeyDown

        If e.KeyCode = Keys.F4 Then

            ' The flag is reset after the help returns, and ayudaDepartamentos catches its own
            ' exceptions, so this reset is always reached.
            lContinua = False
            ayudaDepartamentos()
            lContinua = True

        End If

    End Sub

    Private Sub txtDepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepto.DoubleClick

        lContinua = False
        ayudaDepartamentos()
        lContinua = True

    End Sub

    Private Sub txtPuesto_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPuesto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaPuestos()
            lContinua = True
        End If
    End Sub

    Private Sub txtPuesto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPuesto.DoubleClick
        lContinua = False
        ayudaPuestos()
        lContinua = True
    End Sub

    Private Sub txtPuesto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPuesto.LostFocus

        Try

            If lContinua = True Then

                If txtPuesto.Text.Trim() <> String.Empty Then

                    ' Exact match of the trimmed key against the position catalog; on a hit both
                    ' boxes are rewritten from the catalog row, so the key takes its stored form
                    ' and the name box is filled.
                    Dim dr() As DataRow = dtPUESTOS.Select("CLAVE_PUESTO='" & txtPuesto.Text.Trim() & "'")

                    If dr.Length > 0 Then

                        txtPuesto.Text = dr(0)("CLAVE_PUESTO")
                        txtNombrePuesto.Text = dr(0)("nombre_puesto")

                    Else

                        ' On a miss both boxes are cleared and focus is sent back, so the box
                        ' cannot be left holding an unknown key; an empty box is accepted without
                        ' any lookup.
                        MessageBox.Show("Clave del Puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        txtPuesto.Text = "" : txtNombrePuesto.Text = ""
                        txtPuesto.Focus()

                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("txtPuesto_LostFocus : " & ex.Message)

        End Try

    End Sub


    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' The reverse of btnNuevo_Click: hides the entry panels and brings back the button panel.
        pnlNew.Visible = False
        pnlNewBack.Visible = False
        pnlBotones.Visible = True
        txtDepto.Focus()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Try

            Dim objSTAFFING As CLS_STAFFING

            ' Column 1 holds the key because each table style puts the hidden ID at index 0 and
            ' the key at index 1; changing that column order breaks these reads.
            Dim ClaveSucursal As String = CStr(dgSucursales.Item(dgSucursales.CurrentRowIndex, 1))
            Dim ClaveDepartamento As String = CStr(dgDeptos.Item(dgDeptos.CurrentRowIndex, 1))
            Dim ClavePuesto As String = txtPuesto.Text

            objSTAFFING = New CLS_STAFFING
            objSTAFFING.ClaveSucursal = ClaveSucursal
            objSTAFFING.ClaveDepartamento = ClaveDepartamento
            objSTAFFING.ClavePuesto = ClavePuesto
            ' Val reads the leading number and gives 0 when there is none, so "12x" saves 12 and a
            ' blank box saves 0.
            objSTAFFING.Ocupacion50 = Val(txt50.Text)
            objSTAFFING.Ocupacion55 = Val(txt55.Text)
            objSTAFFING.Ocupacion60 = Val(txt60.Text)
            objSTAFFING.Ocupacion65 = Val(txt65.Text)
            objSTAFFING.Ocupacion70 = Val(txt70.Text)
            objSTAFFING.Ocupacion75 = Val(txt75.Text)
            objSTAFFING.Ocupacion80 = Val(txt80.Text)
            objSTAFFING.Ocupacion85 = Val(txt85.Text)
            objSTAFFING.Ocupacion90 = Val(txt90.Text)
            objSTAFFING.Ocupacion95 = Val(txt95.Text)
            objSTAFFING.Ocupacion100 = Val(txt100.Text)

            'SI EXISTE ACTUALIZA, SI NO CREA UN NUEVO
            'VERIFICA SI EL STAFFING EXISTE
            Dim dr() As DataRow = dtSTAFFING.Select("CLAVE_SUCURSAL='" & ClaveSucursal.Trim() & "' AND CLAVE_DEPTO='" & ClaveDepartamento.Trim() & "' AND CLAVE_PUESTO='" & ClavePuesto.Trim() & "'")

            If dr.Length > 0 Then
                'ACTUALIZA
                objSTAFFING.UpdateRegistro()
            Else
                'NUEVO
                objSTAFFING.InsertRegistro()
            End If

            ' After saving, the fields are cleared and the whole table is fetched again;
            ' SetStaffing_ rebinds it unfiltered, so SetViewStaffing_ must follow or the grid
            ' would list every branch and department.
            LimpiaCaptura_()
            txtPuesto.Focus()

            SetStaffing_()
            SetViewStaffing_(ClaveSucursal, ClaveDepartamento)

        Catch ex As Exception

            MessageBox.Show("btnGrabar_Click : " & ex.Message)

        End Try

    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click

        Try

            pnlNew.Visible = True
            pnlNewBack.Visible = True
            pnlBotones.Visible = False
            LimpiaCaptura_()
            txtPuesto.Focus()


        Catch ex As Exception

            MessageBox.Show(" : " & ex.Message)

        End Try

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Dim ID As Double
        Dim objStaffing As CLS_STAFFING = Nothing

        Try

            ' DefaultView.Count is the filtered count, so nothing is deleted when the current
            ' branch and department have no staffing rows.
            Dim dt As DataTable = DirectCast(dgStaffing.DataSource, DataTable)
            If Not dt Is Nothing Then

                If dt.DefaultView.Count > 0 Then

                    If MessageBox.Show("¿Desea borrar este registro?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
                    DialogResult.Yes Then

                        ' The grid's CurrencyManager gives the row under the cursor as a
                        ' DataRowView of the filtered view; .Row reaches the underlying DataRow
                        ' that holds the ID.
                        Dim dr As DataRow = DirectCast(Me.dgStaffing.BindingContext(dgStaffing.DataSource, _
                        dgStaffing.DataMember).Current, System.Data.DataRowView).Row
                        ID = dr("ID")

                        objStaffing = New CLS_STAFFING()
                        ' The record is deleted by ID first; only if that call returns is the row
                        ' removed from the local table, so the grid updates without a refetch, and
                        ' a failure leaves the grid unchanged.
                        objStaffing.DeleteRegistro(ID)

                        dt.Rows.Remove(dr)

                        If dt.DefaultView.Count > 0 Then
                            ' The cursor moves to the last row still shown.
                            dgStaffing.Select(dt.DefaultView.Count - 1)
                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("btnBorrar_Click : " & ex.Message)

        Finally

            If Not objStaffing Is Nothing Then
                objStaffing = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Both grid handlers do the same work: they pin the cursor to column 0 of the current row in
    ''' both grids and highlight that row, then filter staffing by both keys, so a change in either
    ''' grid shows the staffing for the current pair.
    ''' </summary>
    Private Sub dgSucursales_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgSucursales.CurrentCellChanged

        Dim xCell As New DataGridCell()

        'Sucursales
        xCell.RowNumber = dgSucursales.CurrentRowIndex
        xCell.ColumnNumber = 0
        dgSucursales.CurrentCell = xCell
        dgSucursales.Select(xCell.RowNumber)

        'Deptos
        Dim yCell As New DataGridCell()
        yCell.RowNumber = dgDeptos.CurrentRowIndex
        yCell.ColumnNumber = 0
        dgDeptos.CurrentCell = yCell
        dgDeptos.Select(yCell.RowNumber)


        ' Column 1 is the key column of each catalog grid, after the hidden ID.
        Dim ClaveSucursal As String = dgSucursales.Item(dgSucursales.CurrentRowIndex, 1)
        Dim ClaveDepto As String = dgDeptos.Item(dgDeptos.CurrentRowIndex, 1)

        SetViewStaffing_(ClaveSucursal, ClaveDepto)

    End Sub

    Private Sub dgDeptos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDeptos.CurrentCellChanged

        Dim xCell As New DataGridCell()

        'Sucursales
        xCell.RowNumber = dgSucursales.CurrentRowIndex
        xCell.ColumnNumber = 0
        dgSucursales.CurrentCell = xCell
        dgSucursales.Select(xCell.RowNumber)

        'Deptos
        Dim yCell As New DataGridCell()
        yCell.RowNumber = dgDeptos.CurrentRowIndex
        yCell.ColumnNumber = 0
        dgDeptos.CurrentCell = yCell
        dgDeptos.Select(yCell.RowNumber)


        Dim ClaveSucursal As String = dgSucursales.Item(dgSucursales.CurrentRowIndex, 1)
        Dim ClaveDepto As String = dgDeptos.Item(dgDeptos.CurrentRowIndex, 1)

        SetViewStaffing_(ClaveSucursal, ClaveDepto)

    End Sub

    Private Sub dgStaffing_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgStaffing.CurrentCellChanged

        Dim xCell As New DataGridCell()

        ' Pins the cursor to column 0 of the current row so the whole row stays highlighted
        ' wherever the user clicks.
        xCell.RowNumber = dgStaffing.CurrentRowIndex
        xCell.ColumnNumber = 0
        dgStaffing.CurrentCell = xCell
        dgStaffing.Select(xCell.RowNumber)

    End Sub

#End Region

#Region "PROCEDIMIENTOS"

    Private Sub SetCatalogosGenerales()

        Try

            Dim ClaveSucursalAct, ClaveDeptoAct As String

            ClaveSucursalAct = ""
            ClaveDeptoAct = ""

            ' Each TableName is set to the MappingName its grid style expects, SUCURSALES and
            ' DEPTOS, which is how the DataGrid picks the style; AllowNew False keeps the grids
            ' from showing an append row.
            dtSUCURSALES = GetCatalogoSucursales()
            dtDEPTOS = GetCatalogoDepartamentos()
            dtPUESTOS = GetCatalogoPuestos()

            dtSUCURSALES.TableName = "SUCURSALES"
            dtSUCURSALES.DefaultView.AllowNew = False
            ' Clearing the source before assigning it forces the grid to bind afresh.
            dgSucursales.DataSource = Nothing
            dgSucursales.DataSource = dtSUCURSALES
            ' With an empty catalog the key stays "", and SetViewStaffing_ called with an empty
            ' department lifts the filter and shows all staffing rows.
            If dtSUCURSALES.Rows.Count > 0 Then
                dgSucursales.Select(0)
                ClaveSucursalAct = dgSucursales.Item(dgSucursales.CurrentRowIndex, 1)
            End If

            dtDEPTOS.TableName = "DEPTOS"
            dtDEPTOS.DefaultView.AllowNew = False
            dgDeptos.DataSource = Nothing
            dgDeptos.DataSource = dtDEPTOS
            If dtDEPTOS.Rows.Count > 0 Then
                dgDeptos.Select(0)
                ClaveDeptoAct = dgDeptos.Item(dgDeptos.CurrentRowIndex, 1)
            End If

            ' The position catalog is not bound to a grid here; it serves the LostFocus check and
            ' the F4 help.
            dtPUESTOS.TableName = "PUESTOS"
            dtPUESTOS.DefaultView.AllowNew = False
            SetViewStaffing_(ClaveSucursalAct, ClaveDeptoAct)

        Catch ex As Exception

            MessageBox.Show("SetCatalogosGenerales : " & ex.Message)

        End Try

    End Sub

    Private Sub SetStaffing_()

        Try

            ' Replaces dtSTAFFING with a new table, so any filter set on the old table's view is
            ' lost, and callers must apply SetViewStaffing_ again.
            dtSTAFFING = GetStaffing()
            dtSTAFFING.TableName = "STAFF"
            dtSTAFFING.DefaultView.AllowNew = False
            dgStaffing.DataSource = Nothing
            dgStaffing.DataSource = dtSTAFFING

        Catch ex As Exception

            MessageBox.Show("SetStaffing_ : " & ex.Message)

        End Try

    End Sub

    Private Sub SetViewStaffing_(ByVal ClaveSucursal As String, ByVal ClaveDepto As String)

        Dim s As String = ""

        ' Only the department key can lift the filter: an empty department shows every row, while
        ' ("S1","D2") gives CLAVE_SUCURSAL='S1' AND CLAVE_DEPTO='D2'; an empty branch with a
        ' department still filters on ''.
        If ClaveDepto = "" Then
            s = ""
        Else
            s = "CLAVE_SUCURSAL='" & ClaveSucursal.Trim() & "' AND CLAVE_DEPTO='" & ClaveDepto.Trim() & "'"
        End If

        dtSTAFFING.DefaultView.RowFilter = s

        If dtSTAFFING.DefaultView.Count > 0 Then
            dgStaffing.Select(0)
        End If

    End Sub

#End Region

#Region "ESTILOS DE TABLA"

    Private Sub SetTableStyleSucursal()

        Dim ts As DataGridTableStyle
        Dim col As New DataGridTextBoxColumn()

        Try

            ' Takes the first style already in the grid's TableStyles; if there is none, Item(0)
            ' throws and the Catch reports it. ID goes in at index 0 with width 0 so it is hidden,
            ' and the key goes in at index 1, where the handlers read it.
            ts = dgSucursales.TableStyles.Item(0)

            ts.MappingName = "SUCURSALES"

            'ID
            col = New DataGridTextBoxColumn()
            col.MappingName = "ID"
            col.HeaderText = "Id"
            col.Width = 0
            ts.GridColumnStyles.Add(col)


            'CLAVE_SUCURSAL
            col = New DataGridTextBoxColumn()
            col.MappingName = "CLAVE_SUCURSAL"
            col.HeaderText = "Clave"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 50
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            'NOMBRE_SUCURSAL
            col = New DataGridTextBoxColumn()
            col.MappingName = "nombre_sucursal"
            col.HeaderText = "Sucursal"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 215
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
            ts.AllowSorting = False

        Catch ex As Exception

            MessageBox.Show("SetTableStyleSucursal : " & ex.Message)

        End Try

    End Sub


    Private Sub SetTableStyleDepartamento()

        Dim ts As DataGridTableStyle
        Dim col As New DataGridTextBoxColumn()

        Try


            ts = dgDeptos.TableStyles.Item(0)

            ts.MappingName = "DEPTOS"

            'ID
            col = New DataGridTextBoxColumn()
            col.MappingName = "ID"
            col.HeaderText = "Id"
            col.Width = 0
            ts.GridColumnStyles.Add(col)


            'CLAVE_DEPTO
            col = New DataGridTextBoxColumn()
            col.MappingName = "CLAVE_DEPTO"
            col.HeaderText = "Clave"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 50
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            'NOMBRE_DEPTO
            col = New DataGridTextBoxColumn()
            col.MappingName = "nombre_depto"
            col.HeaderText = "Departamento"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 200
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
            ts.AllowSorting = False


        Catch ex As Exception

            MessageBox.Show("SetTableStyleDepto_ : " & ex.Message)

        End Try

    End Sub

    Private Sub SetTableStyleStaffing()

        Dim ts As DataGridTableStyle
        Dim col As New DataGridTextBoxColumn()

        Try

            ts = dgStaffing.TableStyles.Item(0)

            ts.MappingName = "Staff"

            'ID
            col = New DataGridTextBoxColumn()
            col.MappingName = "ID"
            col.HeaderText = "Id"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 0
            ' NullText shows DBNull cells as 0 in the ID and percentage columns.
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'CLAVE_PUESTO
            col = New DataGridTextBoxColumn()
            ' Staffing column order: hidden ID, position key, position name, then one column for
            ' each percentage from 50 to 100.
            col.MappingName = "CLAVE_PUESTO"
            col.HeaderText = "Clave"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 50
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            'NOMBRE_PUESTO
            col = New DataGridTextBoxColumn()
            col.MappingName = "nombre_puesto"
            col.HeaderText = "Puesto"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 225
            col.NullText = ""
            ts.GridColumnStyles.Add(col)

            'PORC50
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc50"
            col.HeaderText = "50%"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC55
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc55"
            col.HeaderText = "55%  "
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC60
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc60"
            col.HeaderText = "60%  "
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC65
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc65"
            col.HeaderText = "65%  "
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC70
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc70"
            col.HeaderText = "70%  "
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC75
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc75"
            col.HeaderText = "75%  "
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC80
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc80"
            col.HeaderText = "80%"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC85
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc85"
            col.HeaderText = "85%"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC90
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc90"
            col.HeaderText = "90%"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC95
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc95"
            col.HeaderText = "95%"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 35
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            'PORC100
            col = New DataGridTextBoxColumn()
            col.MappingName = "porc100"
            col.HeaderText = "100%"
            col.Alignment = HorizontalAlignment.Right
            col.Width = 40
            col.NullText = "0"
            ts.GridColumnStyles.Add(col)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
            ts.AllowSorting = False

        Catch ex As Exception

            MessageBox.Show("SetTableStyleDepto_ : " & ex.Message)

        End Try

    End Sub

#End Region

#Region "AYUDA"

    Private Sub ayudaDepartamentos()

        Dim dr As DataRow

        Try

            ' The catalog, the current text as a starting point, a title and column/header pairs
            ' go to ayudaF4x_; when it returns Nothing the box is left as it was, and setting the
            ' key fires TextChanged, which filters the department grid down to that key.
            dr = ayudaF4x_(dtDEPTOS, txtDepto.Text.Trim(), "Catálogo Departamentos", "nombre_depto", "Departamento", "CLAVE_DEPTO", "Clave", "", "", "", "")

            If Not dr Is Nothing Then

                txtDepto.Text = Trim(dr("CLAVE_DEPTO"))

            End If

        Catch ex As Exception
            MessageBox.Show("ayudaDepartamentos_ : " & ex.Message)
        End Try

    End Sub

    Private Sub ayudaPuestos()

        Dim dr As DataRow

        Try

            ' Both the key and the name are filled; lContinua becomes True only after this
            ' returns, so the next LostFocus still checks the chosen key.
            dr = ayudaF4x_(dtPUESTOS, txtPuesto.Text.Trim(), "Catálogo Puestos", "nombre_puesto", "Puesto", "CLAVE_PUESTO", "Clave", "", "", "", "")

            If Not dr Is Nothing Then

                txtPuesto.Text = Trim(dr("CLAVE_PUESTO"))
                txtNombrePuesto.Text = Trim(dr("nombre_puesto"))

            End If

        Catch ex As Exception

            MessageBox.Show("ayudaPuestos_ : " & ex.Message)

        End Try

    End Sub

#End Region

#Region "FUNCIONES"

    Private Sub LimpiaCaptura_()

        ' Leaves the key and name empty and puts "0" in all eleven occupancy boxes, so a save with
        ' untouched boxes stores zeros.
        txtPuesto.Text = "" : txtNombrePuesto.Text = "" : txt50.Text = "0" : txt55.Text = "0" : txt60.Text = "0" : txt65.Text = "0"
        txt70.Text = "0" : txt75.Text = "0" : txt80.Text = "0" : txt85.Text = "0" : txt90.Text = "0" : txt95.Text = "0" : txt100.Text = "0"

    End Sub


    ''' <summary>
    ''' Only column 2 is checked: a non-empty value must appear as CLAVE_PUESTO in dtSTAFFING, the
    ''' staffing table rather than the position catalog, and an empty value or any other column
    ''' passes. After an exception the message is shown and the function falls through, returning
    ''' the Boolean default, False.
    ''' </summary>
    Private Function IsValidValue_(ByVal row As Integer, ByVal col As Integer, ByVal value As String) As Boolean

        Try

            'VALIDACION DE LA CLAVE DEL PUESTO
            If col = 2 Then

                Dim dr() As DataRow = dtSTAFFING.Select("CLAVE_PUESTO='" & value & "'")

                If value <> String.Empty And dr.Length <= 0 Then
                    Return False
                End If

            End If

            Return True

        Catch ex As Exception
            MessageBox.Show("IsValidValue_ : " & ex.Message)
        End Try

    End Function

#End Region



End Class
End Namespace
