Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' The integrity errors a calculation found (Operacion "RI" for a settlement's): the rows of
''' dtDatatable in a grid, closed by Cerrar or Esc. The company, payroll, branch and period name what was checked.
''' </summary>
Public Class NC560012
    Inherits System.Windows.Forms.Form

    Public Property Operacion As String
    Public Property CveEmp As String
    Public Property CveNom As String
    Public Property FilSuc As String
    Public Property CvePer As String
    Public Property dtDatatable As DataTable

    Private ReadOnly dgErrores As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
    Private ReadOnly btnCerrar As New Button With {.Text = "&Cerrar", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "ERRORES DE INTEGRIDAD"
        Size = New Size(700, 400)
        Controls.Add(dgErrores)
        Controls.Add(btnCerrar)
        CancelButton = btnCerrar
    End Sub

    Private Sub NC560012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dgErrores.DataSource = dtDatatable
    End Sub
End Class
End Namespace
