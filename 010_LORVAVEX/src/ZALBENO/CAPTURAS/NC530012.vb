' Shows a read-only grid of yearly integration factors: bonus days, vacation days, vacation
' premium, two extra percentages and the factor. The caller sets the four string properties before
' the form loads. On load the form paints itself, builds the column styles, then fills dtFACTORES
' from CLS_CATALOGOS.CreaFactoresIntegracion with those values and binds it to dgDatos. Clicks are
' kept to whole rows, and the grid can be exported to Excel or the dialog cancelled.
Imports System.Data
Imports System.Data.SqlClient
Namespace ZALBENO.CAPTURAS
Public Class NC530012

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the table returned by the catalog call and is shared by CreaDetalllesIntegracion and
    ''' DataBindToDataGrid; it stays Nothing if that call fails.
    ''' </summary>
    Private dtFACTORES As DataTable
    Private _clave As String
    Private _claveEmpresa As String
    Private _usuario As String
    Private _integra As String

    ''' <summary>
    ''' CreaDetalllesIntegracion trims all four properties, so each must be set before Load; a
    ''' Nothing value throws inside its Try, shows a message box and leaves the grid unbound.
    ''' </summary>
    Property integra() As String
        Get
            Return _integra
        End Get
        Set(ByVal Value As String)
            _integra = Value
        End Set
    End Property

    Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Property clave() As String
        Get
            Return _clave
        End Get
        Set(ByVal Value As String)
            _clave = Value
        End Set
    End Property
    Property claveEmpresa() As String
        Get
            Return _claveEmpresa
        End Get
        Set(ByVal Value As String)
            _claveEmpresa = Value
        End Set
    End Property

    Private Sub NC530012_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Showing the form and pumping messages first lets the window paint before the data query
        ' runs.
        Me.Show()
        System.Windows.Forms.Application.DoEvents()
        Me.SetTableStyle_()
        Me.CreaDetalllesIntegracion()

    End Sub
    ''' <summary>
    ''' Each cell move is sent back to column 0 of the same row and that row is selected, so the
    ''' grid acts as row-only selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim myCell As DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub
    Private Sub CreaDetalllesIntegracion()
        Try
            ' Only the key is upper-cased as well as trimmed; the other three values are just
            ' trimmed.
            dtFACTORES = CLS_CATALOGOS.CreaFactoresIntegracion(_claveEmpresa.Trim, _clave.ToUpper.Trim, _usuario.Trim, _integra.Trim)
            ' Stops the grid from offering a blank row for new entries.
            dtFACTORES.DefaultView.AllowNew = False
            Me.dgDatos.DataSource = dtFACTORES
            If dtFACTORES.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("CreaDetalllesIntegracion : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' There is no Try here, so dtFACTORES must already hold a table; if it is Nothing, reading
    ''' DefaultView throws.
    ''' </summary>
    Public Sub DataBindToDataGrid()
        dgDatos.DataSource = dtFACTORES
        If dtFACTORES.DefaultView.Count > 0 Then
            dgDatos.Select(0)
        End If
    End Sub
    Private Sub SetTableStyle_()
        Dim Col As New DataGridTextBoxColumn
        Try
            ' Columns appear in the order they are added, and each MappingName must match a column
            ' name in the returned table.
            With Me.tsCalendario
                Col = New DataGridTextBoxColumn
                Col.MappingName = "anio"
                Col.HeaderText = "Año"
                Col.Alignment = HorizontalAlignment.Center
                col.Width = 50
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "aguinaldo"
                Col.HeaderText = "Dias Aguinaldo"
                Col.Alignment = HorizontalAlignment.Center
                col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "vacaciones"
                Col.HeaderText = "Dias Vacaciones"
                Col.Alignment = HorizontalAlignment.Center
                col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "prima"
                Col.HeaderText = "Prima Vacacional"
                Col.Alignment = HorizontalAlignment.Center
                ' Only the prima column shows an empty cell for DBNull; the other columns keep the
                ' grid's default null text.
                Col.NullText = ""
                col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "p_extra"
                Col.HeaderText = "Porcentaje Extra"
                Col.Alignment = HorizontalAlignment.Center
                col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "p_extradias"
                Col.HeaderText = "Porc. Extra Dias"
                Col.Alignment = HorizontalAlignment.Center
                col.Width = 100
                .GridColumnStyles.Add(Col)

                Col = New DataGridTextBoxColumn
                Col.MappingName = "factor"
                Col.HeaderText = "Factor Integracion"
                Col.Alignment = HorizontalAlignment.Center
                col.Width = 110
                .GridColumnStyles.Add(Col)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' A caller using ShowDialog gets Cancel back.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnExportar_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' The grid control itself is passed, not dtFACTORES.
        ExportaDataGridToExcel(dgDatos)
    End Sub
End Class
End Namespace
