Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker's contract type (TipoContratacion) from the worker's IMSS record, PERMANENTE where it has none.</summary>
        Public Sub GetTrabajadorDatosContrato()
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetDatosContrato_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
            TipoContratacion = If(dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("tipo_contrato")), "PERMANENTE", CStr(dt.Rows(0)("tipo_contrato")))
        End Sub
    End Class
End Namespace
