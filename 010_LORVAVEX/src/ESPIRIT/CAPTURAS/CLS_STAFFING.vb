' Carries one position's staffing keys and 21 occupancy counts, and moves them to and from the
' database through stored procedures. The shared readers return the staffing rows as a DataTable.
' The instance methods send the current property values to be inserted or updated, or delete a row
' by ID. Every call goes through Ejecuta, which opens its own connection, so the calls share no
' connection state.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS

''' <summary>
''' The staffing of a position: how many workers the position needs in a branch and department of
''' the company at each occupancy level (0 % to 100 %, by fives), as NC340011 and NC340012 capture it.
''' </summary>
Public Class CLS_STAFFING

    Public Property ClaveEmpresa As String
    Public Property ClaveSucursal As String
    Public Property ClaveDepartamento As String
    Public Property ClavePuesto As String
    Public Property Ocupacion0 As Integer
    Public Property Ocupacion5 As Integer
    Public Property Ocupacion10 As Integer
    Public Property Ocupacion15 As Integer
    Public Property Ocupacion20 As Integer
    Public Property Ocupacion25 As Integer
    Public Property Ocupacion30 As Integer
    Public Property Ocupacion35 As Integer
    Public Property Ocupacion40 As Integer
    Public Property Ocupacion45 As Integer
    Public Property Ocupacion50 As Integer
    Public Property Ocupacion55 As Integer
    Public Property Ocupacion60 As Integer
    Public Property Ocupacion65 As Integer
    Public Property Ocupacion70 As Integer
    Public Property Ocupacion75 As Integer
    Public Property Ocupacion80 As Integer
    Public Property Ocupacion85 As Integer
    Public Property Ocupacion90 As Integer
    Public Property Ocupacion95 As Integer
    Public Property Ocupacion100 As Integer

    ''' <summary>The staffing of every company (ID, clave_empresa, CLAVE_SUCURSAL, CLAVE_DEPTO, CLAVE_PUESTO, nombre_puesto, porc0 … porc100).</summary>
    Public Shared Function GetStaffing() As DataTable
        ' Calls the same procedure as GetStaffing2, but sends the company key as a database null
        ' instead of a value.
        Return Ejecuta("sp_CLS_STAFFING_GetStaffing_", New SqlParameter("@CLAVE_EMPRESA", DBNull.Value))
    End Function

    ''' <summary>The company's staffing, as GetStaffing.</summary>
    Public Shared Function GetStaffing2(ByVal Empresa As String) As DataTable
        Return Ejecuta("sp_CLS_STAFFING_GetStaffing_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    Public Sub InsertRegistro()
        ' The DataTable that Ejecuta returns is discarded here, because only the procedure's side
        ' effect is needed.
        Ejecuta("sp_CLS_STAFFING_InsertRegistro_", Parametros())
    End Sub

    ''' <summary>Replaces the figures of the position in the branch, department and company.</summary>
    Public Sub UpdateRegistro()
        Ejecuta("sp_CLS_STAFFING_UpdateRegistro_", Parametros())
    End Sub

    Public Sub DeleteRegistro(ByVal Id As Double)
        Ejecuta("sp_CLS_STAFFING_DeleteRegistro_", New SqlParameter("@ID", Id))
    End Sub

    Private Function Parametros() As SqlParameter()
        ' A Nothing company key becomes a database null. The other three keys are trimmed, so any
        ' of them being Nothing throws.
        Dim p As New List(Of SqlParameter) From {
            New SqlParameter("@CLAVE_EMPRESA", If(CObj(ClaveEmpresa), DBNull.Value)), New SqlParameter("@CLAVE_SUCURSAL", ClaveSucursal.Trim),
            New SqlParameter("@CLAVE_DEPTO", ClaveDepartamento.Trim), New SqlParameter("@CLAVE_PUESTO", ClavePuesto.Trim)}
        ' The order of this array sets the parameter names. Element i is sent as @PORC(i*5), so i
        ' = 7 gives @PORC35 carrying Ocupacion35. All 21 entries must stay in step with the loop
        ' bound of 20.
        Dim v() As Integer = {Ocupacion0, Ocupacion5, Ocupacion10, Ocupacion15, Ocupacion20, Ocupacion25, Ocupacion30, Ocupacion35, Ocupacion40, Ocupacion45, Ocupacion50,
                              Ocupacion55, Ocupacion60, Ocupacion65, Ocupacion70, Ocupacion75, Ocupacion80, Ocupacion85, Ocupacion90, Ocupacion95, Ocupacion100}
        For i As Integer = 0 To 20
            p.Add(New SqlParameter("@PORC" & (i * 5), v(i)))
        Next
        Return p.ToArray()
    End Function

    Private Shared Function Ejecuta(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
            cmd.Parameters.AddRange(Parametros)
            Using da As New SqlDataAdapter(cmd)
                ' Fill opens and closes the connection itself. A procedure that returns no result
                ' set leaves the table empty.
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
End Class
End Namespace
