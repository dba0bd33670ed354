Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' What the settlement screen (FINIQUITOS_INVERT) reads of a worker: the seniority date, the
    ''' month's totals, the worker's open settlements and the one-user hold on a settlement.
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The date seniority counts from: the one the employee capture sets (a change for reason AA), else the entry date (fha90), where it is kept.</summary>
        Public Property FechaAntiguedad As Date
            Get
                Return If(_FechaAntiguedad = Nothing, FechaIngreso, _FechaAntiguedad)
            End Get
            Set(ByVal value As Date)
                _FechaAntiguedad = value
            End Set
        End Property
        Private _FechaAntiguedad As Date

        ''' <summary>Whether the employment subsidy is paid to the worker (the payroll data's APLICA_PAGO_SUBS).</summary>
        Public ReadOnly Property AplicaPagoSubs As Boolean
            Get
                Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetAplicaPagoSubs_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
                Return dt.Rows.Count > 0 AndAlso Convert.ToString(dt.Rows(0)(0)).Trim = "SI"
            End Get
        End Property

        ''' <summary>The worker's totals of the month, a row a concept (CLAVE_CONCEPTO, acumulado).</summary>
        Public Function GetAcumuladosByMes(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetAcumuladosByMes_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@ANIO", Anio), New SqlParameter("@MES", Mes))
        End Function

        ''' <summary>The worker's settlements not yet closed.</summary>
        Public Shared Function ValidaExisteFiniquito(ByVal ClaveTrabajador As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_ValidaExisteFiniquito_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
        End Function

        ''' <summary>
        ''' Holds the settlement for the user and the option, unless another user holds it: the row
        ''' names who holds it (CLAVE_TRABAJADOR, USUARIO, OPCION) and ENLINEA is true when that is
        ''' someone else.
        ''' </summary>
        Public Shared Function GetFiniquitoenLinea(ByVal IdFiniquito As Integer, ByVal ClaveTrabajador As String, ByVal Usuario As String, ByVal Opcion As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetFiniquitoenLinea_", New SqlParameter("@ID_FINIQUITO", IdFiniquito), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador),
                            New SqlParameter("@USUARIO", Usuario), New SqlParameter("@OPCION", Opcion))
        End Function

        ''' <summary>Releases the user's hold on the settlement.</summary>
        Public Shared Sub ExitFiniquitoenLinea(ByVal IdFiniquito As Integer, ByVal ClaveTrabajador As String, ByVal Usuario As String, ByVal Opcion As String)
            Consulta("sp_CLS_TRABAJADOR_ExitFiniquitoenLinea_", New SqlParameter("@ID_FINIQUITO", IdFiniquito), New SqlParameter("@USUARIO", Usuario))
        End Sub
    End Class
End Namespace
