' A form that lists the rows of a supplied table whose antiguedad is at most the employee's value,
' with the employee's key and name shown in labels. The caller sets the four properties before the
' form loads. On load, the grid columns are styled, the table is filtered through a DataView, the
' view is bound and the first row is selected. After that, every cell change moves the cursor to
' the hidden first column and highlights the whole row.
Namespace ESPIRIT.CAPTURAS
Public Class NC310020


    Private dtINTEGRACION As DataTable
    ''' <summary>
    ''' Starts at 0, so if the caller never sets it, only rows with antiguedad 0 or less pass the
    ''' filter.
    ''' </summary>
    Private antiguedad As Double = 0

    Private clave_empleado As String

    Private nombre_empleado As String

#Region " Declaraciones "

    Public Property dtINTEGRACION_() As DataTable
        Get
        End Get
        Set(ByVal Value As DataTable)
            dtINTEGRACION = Value

        End Set
    End Property

    Public Property Antiguedad_() As Double
        Get
        End Get
        Set(ByVal Value As Double)
            antiguedad = Value

        End Set
    End Property

    Public Property Clave_Empleado_() As String
        Get
        End Get
        Set(ByVal Value As String)
            clave_empleado = Value
        End Set
    End Property

    Public Property Nombre_Empleado_() As String
        Get
        End Get
        Set(ByVal Value As String)
            nombre_empleado = Value

        End Set
    End Property

#End Region

#Region " Eventos "

    Private Sub NC310020_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The column styles are added to tsFactores before the view is bound.
        SetTableStyle_()

        lblClave.Text = clave_empleado
        lblNombre.Text = nombre_empleado

        ' The filter is built as text. InvariantCulture keeps a period as the decimal mark, so 5.5
        ' gives "antiguedad <=5.5" under any regional setting. An empty sort keeps the table's
        ' order, and only current rows are shown.
        Dim dvINTEGRACION As New DataView(dtINTEGRACION, "antiguedad <=" & antiguedad.ToString(System.Globalization.CultureInfo.InvariantCulture), "", DataViewRowState.CurrentRows)

        dgFactores.DataSource = dvINTEGRACION

        dgFactores.Select(0)

    End Sub

#End Region

#Region " Metodos "


    Private Sub SetTableStyle_()

        Try
            With tsFactores
                Dim gtbCol As New DataGridTextBoxColumn
                ' This unmapped, zero-width column takes position 0, so the visible columns start
                ' at index 1. The CurrentCellChanged handler parks the cursor here.
                gtbCol.Width = 0
                .GridColumnStyles.Add(gtbCol)

                gtbCol = New DataGridTextBoxColumn
                gtbCol.MappingName = "antiguedad"
                gtbCol.HeaderText = "Años de Antiguedad"
                gtbCol.Alignment = HorizontalAlignment.Center
                gtbCol.Width = 150
                ' Shows numbers with no decimals, so 12.0 displays as 12.
                gtbCol.Format = "##0"
                gtbCol.NullText = ""

                .GridColumnStyles.Add(gtbCol)

                gtbCol = New DataGridTextBoxColumn
                gtbCol.MappingName = "dias_vacaciones"
                gtbCol.HeaderText = "Dias de Vacaciones"
                gtbCol.Alignment = HorizontalAlignment.Center
                gtbCol.Width = 150
                gtbCol.Format = "##0"
                gtbCol.NullText = ""

                .GridColumnStyles.Add(gtbCol)

                gtbCol = New DataGridTextBoxColumn
                gtbCol.MappingName = "CLAVE_FACTOR"
                gtbCol.HeaderText = "Clave Factor"
                gtbCol.Alignment = HorizontalAlignment.Center
                gtbCol.Width = 150
                gtbCol.NullText = ""

                .GridColumnStyles.Add(gtbCol)

                ' The grid can't be edited or re-sorted, so rows stay in the filtered table order.
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            ' The error is only shown; loading goes on with whatever columns were already added.
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    
    Private Sub dgFactores_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgFactores.CurrentCellChanged
        Dim dgCell As DataGridCell
        ' The row comes from the grid and the column is always the hidden column 0, so any click
        ' ends up highlighting the whole row.
        dgCell.RowNumber = dgFactores.CurrentRowIndex
        dgCell.ColumnNumber = 0
        dgFactores.CurrentCell = dgCell
        dgFactores.Select(dgCell.RowNumber)
    End Sub

#End Region

End Class
End Namespace
