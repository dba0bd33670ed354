Imports System.Data.SqlClient

Namespace ZALBENO.DEM
''' <summary>
''' The declaration's lines (dbDEMRENGLON: renglon, descripcion) and its configuration, the
''' concepts each line adds up as gravado (G) or exento (E) (dbDEMCONFIG), in the system database.
''' Each call opens its own connection; errors reach the screen.
''' </summary>
Public Class CLS_DECLARACION

    ''' <summary>The lines (ID, renglon, descripcion) by number.</summary>
    Public Shared Function GetCatalogoDeclaracionRenglones() As DataTable
        Return Consulta("SELECT ID, renglon, descripcion FROM dbDEMRENGLON ORDER BY renglon")
    End Function

    Public Shared Sub InsertDeclaracionRenglon(ByVal Renglon As Integer, ByVal Descripcion As String)
        Ejecuta("INSERT INTO dbDEMRENGLON (renglon, descripcion) VALUES (@RENGLON, @DESCRIPCION)", New SqlParameter("@RENGLON", Renglon), New SqlParameter("@DESCRIPCION", Descripcion))
    End Sub

    Public Shared Sub DeleteDeclaracionRenglon(ByVal Id As Integer)
        Ejecuta("DELETE FROM dbDEMRENGLON WHERE ID = @ID", New SqlParameter("@ID", Id))
    End Sub

    ''' <summary>The configuration (ID, renglon, descripcion of the line, CLAVE_CONCEPTO, concepto, gravado_exento).</summary>
    Public Shared Function GetCatalogoDeclaracionConfiguracion() As DataTable
        Return Consulta("SELECT C.ID, C.renglon, R.descripcion, C.CLAVE_CONCEPTO, K.txt79 AS concepto, C.gravado_exento FROM dbDEMCONFIG C " &
                        "LEFT JOIN dbDEMRENGLON R ON R.renglon = C.renglon LEFT JOIN dbENC49 K ON K.cve93 = C.CLAVE_CONCEPTO ORDER BY C.renglon, C.CLAVE_CONCEPTO")
    End Function

    Public Shared Sub InsertDeclaracionConfiguracion(ByVal Renglon As Integer, ByVal Concepto As String, ByVal GravadoExento As String)
        Ejecuta("INSERT INTO dbDEMCONFIG (renglon, CLAVE_CONCEPTO, gravado_exento) VALUES (@RENGLON, @CLAVE_CONCEPTO, @GRAVADO_EXENTO)",
                New SqlParameter("@RENGLON", Renglon), New SqlParameter("@CLAVE_CONCEPTO", Concepto), New SqlParameter("@GRAVADO_EXENTO", GravadoExento))
    End Sub

    Public Shared Sub DeleteDeclaracionConfiguracion(ByVal Id As Integer)
        Ejecuta("DELETE FROM dbDEMCONFIG WHERE ID = @ID", New SqlParameter("@ID", Id))
    End Sub

    ''' <summary>
    ''' Sends the grid's styled columns, headers first, and its rows to a new Excel workbook, which
    ''' is left open for the user.
    ''' </summary>
    Public Shared Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Dim Columnas = Datos.TableStyles(0).GridColumnStyles
            Dim xlApp As Object = CreateObject("Excel.Application")
            xlApp.SheetsInNewWorkbook = 1
            xlApp.Workbooks.Add()
            xlApp.Worksheets(1).Select()
            For c = 0 To Columnas.Count - 1
                xlApp.Cells(1, c + 1).Value = Columnas(c).HeaderText
            Next
            Dim fila = 2
            For Each Registro As DataRow In CType(Datos.DataSource, DataTable).Rows
                For c = 0 To Columnas.Count - 1
                    xlApp.Cells(fila, c + 1).Value = Registro(Columnas(c).MappingName)
                Next
                fila += 1
            Next
            xlApp.Visible = True
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try
    End Sub

    Private Shared Function Consulta(ByVal Sql As String) As DataTable
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(Sql, gCONFIG.CONN_STRING_SIST)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Private Shared Sub Ejecuta(ByVal Sql As String, ByVal ParamArray Parametros() As SqlParameter)
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand(Sql, cn)
            cmd.Parameters.AddRange(Parametros)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
End Namespace
