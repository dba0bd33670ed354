Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' A worker's catalog of rows in one table (TableName, e.g. dbTRABFAMI the family), by worker and
''' company: FieldsList gives each column (name, header, "True" when shown). The rows show in a grid
''' where they are added, changed and deleted, and Grabar keeps them and reads them again.
''' </summary>
Public Class CTRL_CATALOGO
    Inherits System.Windows.Forms.UserControl

    Private WithEvents dgDatos As New DataGrid With {.Dock = DockStyle.Fill, .CaptionVisible = False}
    Private WithEvents btnGrabar As New Button With {.Text = "&Grabar", .Dock = DockStyle.Bottom}
    Private dtCATALOGO As DataTable

    Public Property ClaveTrabajador As String
    Public Property ClaveEmpresa As String
    Public Property TableName As String
    ''' <summary>A row a column: (i, 0) its name, (i, 1) its header, (i, 2) "True" when shown; rows with no name are skipped.</summary>
    Public Property FieldsList As String(,)

    Public Sub New()
        Dock = DockStyle.Fill
        Controls.Add(dgDatos)
        Controls.Add(btnGrabar)
    End Sub

    Private ReadOnly Property Campos As List(Of Integer)
        Get
            Return Enumerable.Range(0, FieldsList.GetLength(0)).Where(Function(i) Not String.IsNullOrEmpty(FieldsList(i, 0))).ToList()
        End Get
    End Property

    Private Sub CTRL_CATALOGO_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Dim ts As New DataGridTableStyle With {.MappingName = TableName, .RowHeadersVisible = True}
            For Each i As Integer In Campos
                ts.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = FieldsList(i, 0), .HeaderText = FieldsList(i, 1), .NullText = "",
                                                                         .Width = If(FieldsList(i, 2) = "True", 120, 0)})
            Next
            dgDatos.TableStyles.Add(ts)
            Carga()
        Catch ex As Exception
            MessageBox.Show("CTRL_CATALOGO : " & ex.Message)
        End Try
    End Sub

    ''' <summary>The worker's rows in the company, by ID.</summary>
    Private Sub Carga()
        dtCATALOGO = New DataTable(TableName)
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand("SELECT ID, " & String.Join(", ", Campos.Select(Function(i) FieldsList(i, 0))) & " FROM " & TableName &
                                      " WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY ID", cn)
            cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", ClaveEmpresa)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dtCATALOGO)
            End Using
        End Using
        dgDatos.DataSource = dtCATALOGO
    End Sub

    ''' <summary>Inserts the rows added (for the worker and company), updates the changed ones and deletes the deleted ones, by ID.</summary>
    Private Sub btnGrabar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGrabar.Click
        Try
            Dim nombres As List(Of String) = Campos.Select(Function(i) FieldsList(i, 0)).ToList()
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                For Each r As DataRow In dtCATALOGO.Rows
                    Dim cmd As New SqlCommand With {.Connection = cn}
                    Select Case r.RowState
                        Case DataRowState.Added
                            cmd.CommandText = "INSERT INTO " & TableName & " (CLAVE_TRABAJADOR, CLAVE_EMPRESA, " & String.Join(", ", nombres) & ") VALUES (@CLAVE_TRABAJADOR, @CLAVE_EMPRESA, " &
                                              String.Join(", ", nombres.Select(Function(n, i) "@p" & i)) & ")"
                            cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", ClaveTrabajador)
                            cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", ClaveEmpresa)
                        Case DataRowState.Modified
                            cmd.CommandText = "UPDATE " & TableName & " SET " & String.Join(", ", nombres.Select(Function(n, i) n & " = @p" & i)) & " WHERE ID = @ID"
                            cmd.Parameters.AddWithValue("@ID", r("ID"))
                        Case DataRowState.Deleted
                            cmd.CommandText = "DELETE FROM " & TableName & " WHERE ID = @ID"
                            cmd.Parameters.AddWithValue("@ID", r("ID", DataRowVersion.Original))
                        Case Else
                            Continue For
                    End Select
                    If r.RowState <> DataRowState.Deleted Then
                        For i As Integer = 0 To nombres.Count - 1
                            cmd.Parameters.AddWithValue("@p" & i, r(nombres(i)))
                        Next
                    End If
                    cmd.ExecuteNonQuery()
                Next
            End Using
            Carga()
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
