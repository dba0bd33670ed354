Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>What the incapacity, vacation, incidence and contract screens of CAPTURAS_INVERT read of a worker.</summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker's absences in the company, a row a day (fecha_ausentismo, tipo_ausentismo, clasificacion, duracion).</summary>
        Public Function GetAusentismosReloj(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetAusentismosReloj_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function
    End Class
End Namespace
