Namespace ESPIRIT.CAPTURAS
''' <summary>The history grids of the capture controls: a DataGrid that can be sent to a row.</summary>
Public Class ExDataGrid
    Inherits System.Windows.Forms.DataGrid

    ''' <summary>Makes the row current, scrolling it into view.</summary>
    Public Sub SendToRow(ByVal Row As Integer)
        CurrentRowIndex = Row
    End Sub
End Class
End Namespace
