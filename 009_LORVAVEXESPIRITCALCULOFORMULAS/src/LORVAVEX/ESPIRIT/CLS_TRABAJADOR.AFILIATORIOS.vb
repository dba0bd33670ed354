' Reads, adds, corrects and deletes a worker's affiliation movements through stored procedures.
' Reads and inserts key on the worker's trimmed Clave. Updates and deletes address a movement by
' its ID alone, so the caller must already hold the ID from a read.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' The worker's affiliation movements as the movements tab (CTRL_AFILIATORIOS) reads and
    ''' corrects them: a row a movement, by its ID.
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker's movements (Clave), newest first.</summary>
        Public Function GetMovimientosAfiliatorios() As DataTable
            ' The worker key is trimmed here, as in every Clave-based call in this file.
            Return Consulta("sp_CLS_TRABAJADOR_GetMovimientosAfiliatorios_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>The worker's movement on the date (its id), or Nothing.</summary>
        Public Function GetExisteMovimientoAfilByFecha(ByVal Fecha As Date) As DataRow
            ' The date is passed as a Date parameter, so no string formatting is involved.
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetExisteMovimientoAfilByFecha_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FECHA", Fecha))
            ' Callers must test for Nothing before reading the row.
            If dt.Rows.Count = 0 Then Return Nothing
            ' Only the first row is returned, so if several movements share the date, the others
            ' are not seen.
            Return dt.Rows(0)
        End Function

        ''' <summary>
        ''' GenIdse is sent only on insert. UpdateMovimientoAfiliatorio has no such parameter, so a
        ''' correction through this class leaves it as inserted.
        ''' </summary>
        Public Sub InsertMovimientoAfiliatorio(ByVal ClaveEmpresa As String, ByVal Fecha As Date, ByVal FechaImss As Date, ByVal Tipo As String, ByVal SalarioDiario As Double, ByVal SalarioVariable As Double,
                                               ByVal SalarioIntegrado As Double, ByVal SalarioInfonavit As Double, ByVal TipoSueldo As String, ByVal RegPatronal As String, ByVal GenIdse As String)
            ' ClaveEmpresa goes untrimmed, while the worker key is trimmed.
            Consulta("sp_CLS_TRABAJADOR_InsertMovimientoAfiliatorio_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", ClaveEmpresa),
                     New SqlParameter("@FECHA", Fecha), New SqlParameter("@FECHA_IMSS", FechaImss), New SqlParameter("@TIPO", Tipo), New SqlParameter("@SALARIO_DIARIO", SalarioDiario),
                     New SqlParameter("@SALARIO_VARIABLE", SalarioVariable), New SqlParameter("@SALARIO_INTEGRADO", SalarioIntegrado), New SqlParameter("@SALARIO_INFONAVIT", SalarioInfonavit),
                     New SqlParameter("@TIPO_SUELDO", TipoSueldo), New SqlParameter("@REG_PAT", RegPatronal), New SqlParameter("@GEN_IDSE", GenIdse))
        End Sub

        ''' <summary>
        ''' Neither worker nor company is passed, so an update can't move a movement to another
        ''' worker or company.
        ''' </summary>
        Public Sub UpdateMovimientoAfiliatorio(ByVal ID As Integer, ByVal Fecha As Date, ByVal FechaImss As Date, ByVal Tipo As String, ByVal SalarioDiario As Double, ByVal SalarioVariable As Double,
                                               ByVal SalarioIntegrado As Double, ByVal SalarioInfonavit As Double, ByVal TipoSueldo As String, ByVal RegPatronal As String)
            ' Every field but the ID is rewritten, so callers pass the current values of fields
            ' they don't change.
            Consulta("sp_CLS_TRABAJADOR_UpdateMovimientoAfiliatorio_", New SqlParameter("@ID", ID), New SqlParameter("@FECHA", Fecha), New SqlParameter("@FECHA_IMSS", FechaImss),
                     New SqlParameter("@TIPO", Tipo), New SqlParameter("@SALARIO_DIARIO", SalarioDiario), New SqlParameter("@SALARIO_VARIABLE", SalarioVariable),
                     New SqlParameter("@SALARIO_INTEGRADO", SalarioIntegrado), New SqlParameter("@SALARIO_INFONAVIT", SalarioInfonavit), New SqlParameter("@TIPO_SUELDO", TipoSueldo),
                     New SqlParameter("@REG_PAT", RegPatronal))
        End Sub

        ''' <summary>Deletes the movement by its ID (the date only names it to the caller's audit entry).</summary>
        Public Sub DeleteMovimientoAfiliatorio(ByVal ID As Integer, ByVal Fecha As Date)
            ' Only the ID reaches the procedure; Fecha is not sent.
            Consulta("sp_CLS_TRABAJADOR_DeleteMovimientoAfiliatorio_", New SqlParameter("@ID", ID))
        End Sub
    End Class
End Namespace
