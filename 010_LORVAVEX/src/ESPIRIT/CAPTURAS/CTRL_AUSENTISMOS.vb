Namespace ESPIRIT.CAPTURAS
''' <summary>
''' The worker's absences tab (the settlement and worker screens): a grid of the worker's absences,
''' a row a day, read when the control is shown.
''' </summary>
Public Class CTRL_AUSENTISMOS
    Inherits System.Windows.Forms.UserControl

    Private mTRABAJADOR As CLS_TRABAJADOR
    Private WithEvents dgAusentismos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

    Public Property CveEmpresa As String

    ''' <summary>The grid takes no edits either way; the flag is kept for the callers.</summary>
    Public Property EnableControles As Boolean

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR)
        MyBase.New()
        mTRABAJADOR = Trabajador
        Dock = DockStyle.Fill
        Controls.Add(dgAusentismos)
    End Sub

    Private Sub CTRL_AUSENTISMOS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            dgAusentismos.DataSource = mTRABAJADOR.GetAusentismos()
        Catch ex As Exception
            MessageBox.Show("CTRL_AUSENTISMOS_Load : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
