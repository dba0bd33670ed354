' A user control that lists one worker's notes in a grid and lets the user add, edit and delete
' them in a second panel placed over the grid. On load it styles the grid, then fetches the notes
' through the worker object for the company key and binds the resulting table. The Add and Edit
' buttons fill the note panel and bring it to the front. Save then updates or inserts through the
' worker object and mirrors the change into the bound table, so the grid refreshes without a
' reload. ClaveEmpresa must be set before the control loads, and m_IdNota carries the note being
' edited from Edit to Save.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports MinetraPresentation

Namespace ESPIRIT.CAPTURAS
Public Class CTRL_NOTAS
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Worker object that supplies the notes table and persists every insert, update and delete.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Table bound to the grid; Save and Delete change its rows directly so the grid matches the
    ''' database without fetching again.
    ''' </summary>
    Private dtNOTAS As System.Data.DataTable
    ''' <summary>
    ''' Id of the note open in the panel; 0 marks a new note, which makes Save look for an ID=0 row,
    ''' usually find none, and insert.
    ''' </summary>
    Private m_IdNota As Integer
    Private _enable As Boolean

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        mTRABAJADOR = Trabajador
    End Sub

    ''' <summary>
    ''' Toggles only Add, Delete and Save; btnEditarNota is left as it is, so notes can still be
    ''' opened in the panel.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return _enable
        End Get
        Set(ByVal value As Boolean)
            _enable = value

            Me.btnAgregarNota.Enabled = value
            Me.btnBorrarNota.Enabled = value
            Me.btnGrabar.Enabled = value
        End Set
    End Property

    Private _claveempresa As String

    ''' <summary>
    ''' Must be set before Load, because LoadNotasTrabajador and the insert in Save call Trim on it;
    ''' if it is Nothing, the load fails and shows its error message.
    ''' </summary>
    Public Property ClaveEmpresa() As String
        Get
            Return _claveempresa
        End Get
        Set(ByVal value As String)
            _claveempresa = value
        End Set
    End Property

#Region "Controles"

    Private Sub CTRL_NOTAS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_IdNota = 0

        SetTableStyle_()    'Se definen las columnas del grid

        'Se carga el listado de las notas
        LoadNotasTrabajador()

    End Sub

    Private Sub CTRL_NOTAS_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Enter acts like Tab and moves focus to the next control.
        If e.KeyCode = Keys.Enter Then

            Me.ProcessTabKey(True)

        End If

    End Sub

    Private Sub CTRL_NOTAS_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

    Private Sub btnAgregarNota_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarNota.Click

        ' The two panels overlap, so z-order alone decides which one the user sees.
        pnlCatalogo.SendToBack()
        pnlNota.BringToFront()

        m_IdNota = 0
        txtNota.Text = ""
        txtNota.ReadOnly = False
        ' Only a new note gets an editable date picker; in edit mode the date is shown as a label
        ' instead.
        dtpFecha.Enabled = True
        dtpFecha.Visible = True
        lblFecha.Visible = False

        btnGrabar.Enabled = True
        ' Index 0 is the "BAJO" level, going by the mapping used in Edit.
        cmbNivelGravedad.SelectedIndex = 0

        dtpFecha.Focus()


    End Sub

    Private Sub btnEditarNota_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditarNota.Click

        Dim tbl As System.Data.DataTable
        Dim drw As System.Data.DataRow

        Try

            ' If no table is bound yet, or it is empty, the click does nothing.
            tbl = CType(dgNotas.DataSource, System.Data.DataTable)
            If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then

                ' The row comes from the currency manager's current DataRowView, because the view
                ' is sorted by fecha and grid positions don't match table row indexes.
                drw = CType(dgNotas.BindingContext(dgNotas.DataSource, dgNotas.DataMember).Current, DataRowView).Row

                m_IdNota = CType(drw.Item("ID"), Integer)

                'Se asignan los valores
                dtpFecha.Value = CType(drw.Item("fecha"), Date)
                ' IIf evaluates both branches, but only the chosen one is returned, so a null nota
                ' shows as an empty text.
                txtNota.Text = CType(IIf(Not IsDBNull(drw.Item("nota")), drw.Item("nota"), ""), String)
                Dim nivelgravedad As String = CType(drw.Item("NIVEL"), String).Trim

                ' Maps the stored level text to a combo index, for example "MEDIO " trims to
                ' "MEDIO" and gives 1; any other text keeps the previous selection.
                Select Case nivelgravedad
                    Case "BAJO"
                        Me.cmbNivelGravedad.SelectedIndex = 0
                    Case "MEDIO"
                        Me.cmbNivelGravedad.SelectedIndex = 1
                    Case "GRAVE"
                        Me.cmbNivelGravedad.SelectedIndex = 2
                    Case "Proteccion Civil"
                        Me.cmbNivelGravedad.SelectedIndex = 3
                End Select

                'Se desactiva el control de fecha y se agrega un label con la fecha formateada
                dtpFecha.Enabled = False
                dtpFecha.Visible = False
                lblFecha.Visible = True
                lblFecha.Text = dtpFecha.Value.ToLongDateString

                'Control a visualizar
                pnlCatalogo.SendToBack()
                pnlNota.BringToFront()

            End If

        Catch ex As Exception
            MessageBox.Show("btnEditarNota_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrarNota_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarNota.Click

        Dim tbl As System.Data.DataTable
        Dim drw As System.Data.DataRow
        Dim lIdNota As Double

        Try

            tbl = CType(dgNotas.DataSource, System.Data.DataTable)
            If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then
                If System.Windows.Forms.MessageBox.Show("¿Desea borrar esta nota?", "Seleccione una opción", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

                    drw = CType(dgNotas.BindingContext(dgNotas.DataSource, dgNotas.DataMember).Current, DataRowView).Row
                    ' The row is removed from the grid only after DeleteNota returns; if it
                    ' throws, the row stays and the error is shown.
                    lIdNota = CType(drw.Item("ID"), Double)

                    'Se elimina de la base de datos
                    mTRABAJADOR.DeleteNota(lIdNota)

                    'Se borra del grid
                    tbl.Rows.Remove(drw)

                    dgNotas.Focus()

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarNota_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

        Dim lID As Integer
        Dim drowFIND() As System.Data.DataRow
        Dim drow As System.Data.DataRow

        Try

            ' Text that is empty or only spaces is rejected before any database call.
            If txtNota.Text.Trim() <> String.Empty Then

                ' For example, m_IdNota = 17 finds that note's row and updates it, while 0 finds
                ' none and inserts.
                drowFIND = dtNOTAS.Select("ID=" & m_IdNota.ToString)

                If drowFIND.Length > 0 Then
                    'Se actualiza en el store
                    mTRABAJADOR.UpdateNota(m_IdNota, txtNota.Text.Trim(), Me.cmbNivelGravedad.Text.Trim)

                    drow = CType(drowFIND(0), System.Data.DataRow)
                    drow.Item("nota") = txtNota.Text.Trim()
                    drow.Item("NIVEL") = Me.cmbNivelGravedad.Text.Trim()
                Else
                    'Se inserta la nota nueva
                    lID = mTRABAJADOR.InsertNota(dtpFecha.Value, txtNota.Text.Trim(), _claveempresa.Trim, Me.cmbNivelGravedad.Text.Trim())

                    'Se agrega al tbl
                    drow = dtNOTAS.NewRow()
                    drow.Item("ID") = lID
                    ' The worker's key fills CLAVE_TRABAJADOR, which is kept in the row but hidden
                    ' in the grid.
                    drow.Item("CLAVE_TRABAJADOR") = mTRABAJADOR.Clave.Trim()
                    drow.Item("fecha") = dtpFecha.Value
                    drow.Item("nota") = txtNota.Text.Trim()
                    drow.Item("NIVEL") = Me.cmbNivelGravedad.Text.Trim()
                    ' Mono's grid makes no row for the first one added to a table that shows none; unbound
                    ' while the note is added, so that it takes the rows anew.
                    dgNotas.DataSource = Nothing
                    dtNOTAS.Rows.Add(drow)
                    dgNotas.DataSource = dtNOTAS

                End If

                ' Restores form-level key preview, which may still be off if focus left txtNota
                ' only through this button.
                ParentForm.KeyPreview = True

                pnlCatalogo.BringToFront()
                pnlNota.SendToBack()

            Else
                MessageBox.Show("Ingrese descripción de la nota", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtNota.Focus()
            End If

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        pnlCatalogo.BringToFront()
        pnlNota.SendToBack()

        dgNotas.Focus()

    End Sub

    Private Sub txtNota_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNota.GotFocus

        ' While the note text is typed, the parent form no longer receives keystrokes first;
        ' LostFocus turns this back on.
        ParentForm.KeyPreview = False

    End Sub

    Private Sub txtNota_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNota.LostFocus

        ParentForm.KeyPreview = True

    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgNotas.CurrentCellChanged

        Dim vCeldaActiva As DataGridCell
        ' Moves the current cell to column 0 of the clicked row and selects the whole row, so a
        ' single cell is never highlighted alone.
        vCeldaActiva.RowNumber = dgNotas.CurrentRowIndex
        vCeldaActiva.ColumnNumber = 0

        dgNotas.CurrentCell = vCeldaActiva
        dgNotas.Select(vCeldaActiva.RowNumber)

    End Sub
#End Region
#Region "Funciones para desplegar información"

    Private Sub LoadNotasTrabajador()

        Try
            'Se obtiene el detalle de notas del trabajador
            dtNOTAS = mTRABAJADOR.GetNotas(_claveempresa.Trim)
            dtNOTAS.TableName = "NOTAS"
            dtNOTAS.DefaultView.Sort = "fecha"
            ' AllowNew off stops the grid from showing a blank append row, so new notes come only
            ' through the panel.
            dtNOTAS.DefaultView.AllowNew = False
            dgNotas.DataSource = dtNOTAS

        Catch ex As Exception
            MessageBox.Show("LoadNotasTrabajador : " & ex.Message)
        End Try

    End Sub
#End Region

    Private Sub SetTableStyle_()

        Dim aColumn As New DataGridTextBoxColumn

        Try

            ' Reuses the grid's first existing table style; without one, the index fails and the
            ' error is shown.
            Dim TableStyle As DataGridTableStyle = dgNotas.TableStyles(0)
            TableStyle.MappingName = "NOTAS"


            'ID
            aColumn = New DataGridTextBoxColumn
            aColumn.MappingName = "ID"
            aColumn.HeaderText = "Id"
            aColumn.Alignment = HorizontalAlignment.Right
            ' A width of 0 hides ID and the worker key from view while keeping them bound for
            ' lookups.
            aColumn.Width = 0
            TableStyle.GridColumnStyles.Add(aColumn)

            'Clave
            aColumn = New DataGridTextBoxColumn
            aColumn.MappingName = "CLAVE_TRABAJADOR"
            aColumn.HeaderText = "Clave"
            aColumn.Alignment = HorizontalAlignment.Left
            aColumn.Width = 0
            aColumn.NullText = ""
            TableStyle.GridColumnStyles.Add(aColumn)


            'Fecha
            aColumn = New DataGridTextBoxColumn
            aColumn.MappingName = "fecha"
            aColumn.HeaderText = "Fecha"
            aColumn.Alignment = HorizontalAlignment.Center
            ' Shows only the day in the grid; Edit shows the full long date in the label.
            aColumn.Format = "dd/MM/yyyy"
            aColumn.Width = 90
            aColumn.NullText = ""
            TableStyle.GridColumnStyles.Add(aColumn)

            'Nota
            aColumn = New DataGridTextBoxColumn
            aColumn.MappingName = "nota"
            aColumn.HeaderText = "Nota"
            aColumn.Alignment = HorizontalAlignment.Left
            aColumn.Width = 480
            aColumn.NullText = ""
            TableStyle.GridColumnStyles.Add(aColumn)

            'Nivel
            aColumn = New DataGridTextBoxColumn
            aColumn.MappingName = "NIVEL"
            aColumn.HeaderText = "Nivel"
            aColumn.Alignment = HorizontalAlignment.Left
            aColumn.Width = 130
            aColumn.NullText = ""
            TableStyle.GridColumnStyles.Add(aColumn)

            ' The grid is read-only, so changes go only through the note panel and Save.
            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub PintaColores()
    End Sub

End Class
End Namespace
