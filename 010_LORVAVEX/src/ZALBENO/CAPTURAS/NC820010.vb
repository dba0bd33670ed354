' Lists worker requisitions in a grid filtered by the combo box: index 0 shows active records and
' any other index shows inactive ones. The user can add, edit or delete records, and every data
' call goes through CLS_RequisicionTrabajadorBAL. Add and edit both open NC810010 as a modal
' dialog, and edit first hands it the entity loaded by the id in the current row's first cell.
' Add, edit and a confirmed delete each end by calling RefreshGrid, so the grid reflects the
' stored data.
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entity

Namespace ZALBENO.CAPTURAS
Public Class NC820010

    Private Sub NC820010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' When this changes the index, SelectedIndexChanged fires and fills the grid with
            ' active records.
            TipoRequisicionComboBox.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Try
            Cursor = Cursors.WaitCursor
            Using frmRequisicion As New NC810010
                frmRequisicion.ShowDialog()
                ' ShowDialog blocks until NC810010 closes, so the refresh runs after whatever the
                ' dialog saved.
                Me.RefreshGrid()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub EditButton_Click(sender As Object, e As EventArgs) Handles EditButton.Click
        Try
            Dim BusinessObject As New CLS_RequisicionTrabajadorBAL
            Using frmRequisicionTrabajador As New NC810010
                ' Column 0 must hold the requisition id. If the grid has no current row, this
                ' throws and the Catch shows the message.
                frmRequisicionTrabajador.RequisicionInfo = BusinessObject.GetEntityObjects(DatosDataGridView.CurrentRow().Cells(0).Value)
                frmRequisicionTrabajador.ShowDialog()
                Me.RefreshGrid()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    Private Sub deleteButton_Click(sender As Object, e As EventArgs) Handles deleteButton.Click
        Try
            If MessageBox.Show("Confirma que desea eliminar el registro seleccionado", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then

                Dim selectedId As Integer = DatosDataGridView.CurrentRow().Cells(0).Value
                Dim requisicionBal = New CLS_RequisicionTrabajadorBAL
                requisicionBal.Delete(selectedId)
                Me.RefreshGrid()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub TipoRequisicionComboBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TipoRequisicionComboBox.KeyPress
        '******** CUANDO SE PRESIONA UNA TECLA ***************
        e.KeyChar = Chr(0)              '--- No permite que se escriba nada dentro
    End Sub

    Private Sub TipoRequisicionComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TipoRequisicionComboBox.SelectedIndexChanged
        RefreshGrid()
    End Sub

    Private Sub RefreshGrid()
        Dim requisicionBal As New CLS_RequisicionTrabajadorBAL
        ' This is turned off so only the designed columns appear, keeping column 0 as the id that
        ' edit and delete read.
        DatosDataGridView.AutoGenerateColumns = False
        If (TipoRequisicionComboBox.SelectedIndex = 0) Then
            DatosDataGridView.DataSource = requisicionBal.GetActiveEntityObject()
        Else
            DatosDataGridView.DataSource = requisicionBal.GetInActiveEntityObject()
        End If

    End Sub

End Class
End Namespace
