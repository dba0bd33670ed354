Namespace LORVAVEX.MINETRA.WinForms
    ''' <summary>The progress of a long check: the rows the check writes to its progress table, as it writes them.</summary>
    Public Class xFrmProgress
        Inherits Form

        Private ReadOnly m_Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                           .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

        Public Sub New(ByVal ProgressTable As DataTable)
            Text = "Progreso"
            Size = New Size(600, 400)
            StartPosition = FormStartPosition.CenterScreen
            m_Grid.DataSource = ProgressTable
            Controls.Add(m_Grid)
            ' The check gives the table its columns when it starts: the grid takes them with the first row.
            AddHandler ProgressTable.RowChanged, Sub()
                                                     If m_Grid.ColumnCount = 0 Then m_Grid.DataSource = Nothing : m_Grid.DataSource = ProgressTable
                                                     Application.DoEvents()
                                                 End Sub
        End Sub
    End Class
End Namespace
