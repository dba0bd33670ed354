Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' A branch's calculation parameters as the parameters capture (NC410012) and the employee capture
''' (NC100010) read and keep them: the parameters the engine reads (CLS_PARAMS02, a row PARAMETRO / VALOR
''' each in dbPARAMS02, by company and branch) and those of a fiscal year's projection (dbPARAMETROS_PROY).
''' </summary>
Partial Public Class CLS_PARAMETROS
    Inherits LORVAVEX.ESPIRIT.CLS_PARAMS02

    Public Property ClaveSucursal As String = ""
    Public Property TipoContrato As String = ""
    Public Property Ejercicio As Integer
    Public Property ValorIETU As Double
    Public Property PagoComplementoPTU As Integer
    Public Property ImporteComplementoPTU As Double
    Public Property Aplica_Vaca_C As String = "SI"
    Public Property Aplica_Vaca_S As String = "SI"
    Public Property Aplica_Integridad As String = "SI"
    Public Property Aplica_Consn As String = "NO"
    Public Property SalMin As Double
    Public Property Personal As String = ""
    Public Property AumentoSueldo As Double
    Public Property DiasPago As Integer = 1
    Public Property AplicaStaffing As String = "NO"
    Public Property ValorStaffing As Integer
    Public Property TipoNomina As String = ""
    Public Property AplicaUMA As String = "NO"
    Public Property AumentoUMA As Double
    Public Property FiniBaja As String = "NO"

    ''' <summary>The parameters of the company's branch (ClaveCompania, ClaveSucursal) that the engine reads.</summary>
    Public Sub LoadParametrosSistema2()
        Carga("sp_CLS_PARAMETROS_GetParametros_", New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim), New SqlParameter("@CLAVE_SUCURSAL", Convert.ToString(ClaveSucursal).Trim))
    End Sub

    ''' <summary>The parameters of the company's projection for the fiscal year (Ejercicio).</summary>
    Public Sub LoadParametrosSistemaProyeccion()
        Carga("sp_CLS_PARAMETROS_GetParametrosProyeccion_", New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim), New SqlParameter("@EJERCICIO", Ejercicio))
    End Sub

    ''' <summary>The parameters of the worker's company that were in force on the date.</summary>
    Public Sub LoadParametrosByTrabajadorByFecha(ByVal ClaveTrabajador As String, ByVal Fecha As Date)
        LoadParametrosByTrabajadorByEjercicio(ClaveTrabajador, Fecha.Year)
    End Sub

    ''' <summary>Keeps every parameter of the branch: those the engine reads (CLS_PARAMS02's) in its latest year, the capture's own beside them.</summary>
    Public Sub InsertParamtros2()
        Guarda("sp_CLS_PARAMETROS_InsertParametro_", "sp_CLS_PARAMETROS_InsertParametroCaptura_")
    End Sub

    ''' <summary>Keeps every parameter as the projection of the fiscal year (Ejercicio).</summary>
    Public Sub InsertParamtrosProyeccion()
        Guarda("sp_CLS_PARAMETROS_InsertParametroProyeccion_", "sp_CLS_PARAMETROS_InsertParametroProyeccion_")
    End Sub

    ''' <summary>The fiscal years with a projection (EJERCICIO), and the current one.</summary>
    Public Shared Function GetEjercicioParamsProy(ByVal Tipo As String, ByVal Ejercicio As Integer) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand("sp_CLS_PARAMETROS_GetEjercicioParamsProy_", cn) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddWithValue("@TIPO", Tipo)
            cmd.Parameters.AddWithValue("@EJERCICIO", Ejercicio)
            cmd.Parameters.AddWithValue("@ACTUAL", Now.Year)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>Each row (PARAMETRO, VALOR) sets the property of that name; a parameter with no row keeps its value.</summary>
    Private Sub Carga(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter)
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddRange(Parametros)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        For Each row As DataRow In dt.Rows
            If Not IsDBNull(row("VALOR")) AndAlso GetType(CLS_PARAMETROS).GetProperty(CStr(row("PARAMETRO")).Trim) IsNot Nothing Then
                CallByName(Me, CStr(row("PARAMETRO")).Trim, CallType.Let, row("VALOR"))
            End If
        Next
    End Sub

    ''' <summary>Sends each parameter (a text, number or flag property; the log's and the keys aside) as a row PARAMETRO / VALOR of the company and branch: CLS_PARAMS02's through the first procedure, the capture's own through the second.</summary>
    Private Sub Guarda(ByVal Procedimiento As String, ByVal ProcedimientoPropios As String)
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            For Each p As Reflection.PropertyInfo In GetType(CLS_PARAMETROS).GetProperties()
                If p.Name.StartsWith("Bita_") OrElse Not p.CanWrite OrElse p.PropertyType Is GetType(Date) OrElse {"ClaveSucursal", "TipoContrato", "Ejercicio"}.Contains(p.Name) Then Continue For
                Dim cmd As New SqlCommand(If(p.DeclaringType Is GetType(CLS_PARAMETROS), ProcedimientoPropios, Procedimiento), cn) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", ClaveCompania.Trim)
                cmd.Parameters.AddWithValue("@CLAVE_SUCURSAL", Convert.ToString(ClaveSucursal).Trim)
                cmd.Parameters.AddWithValue("@EJERCICIO", Ejercicio)
                cmd.Parameters.AddWithValue("@PARAMETRO", p.Name)
                cmd.Parameters.AddWithValue("@VALOR", Convert.ToString(p.GetValue(Me), Globalization.CultureInfo.InvariantCulture))
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub
End Class
End Namespace
