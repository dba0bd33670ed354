Imports InvertNominaCore.DataLayer
Imports InvertNominaCore.EntityObjects

Namespace BusinessLayer
    ''' <summary>The import log (table BitacoraImportacion) the import monitor shows and extends.</summary>
    Public Class CLS_BitacoraImportacion_BAL
        ''' <summary>The log entries of the origin and project, the latest first.</summary>
        Public Function GetMonthsBitacora(ByVal Origen As String, ByVal IdProyecto As Integer) As DataTable
            Return Execute("SELECT * FROM BitacoraImportacion WHERE OrigenDato = @p0 AND IdProyecto = @p1 ORDER BY NUM_DOC DESC", Origen, IdProyecto)
        End Function

        Public Function GetBitacoraALL() As DataTable
            Return Execute("SELECT * FROM BitacoraImportacion ORDER BY NUM_DOC DESC")
        End Function

        ''' <summary>True once an initial load (CI) stands in the log: later imports add to it (CO).</summary>
        Public Function GetBitacoraCI() As Boolean
            Return Execute("SELECT NUM_DOC FROM BitacoraImportacion WHERE TipoImportacion = 'CI'").Rows.Count > 0
        End Function

        ''' <summary>Takes the initial load out of the log, so that the next import is an initial load again.</summary>
        Public Sub ActiveCargaInit()
            Execute("DELETE FROM BitacoraImportacion WHERE TipoImportacion = 'CI'")
        End Sub

        ''' <summary>Writes the entry (a new one when its Id is 0) and returns its Id.</summary>
        Public Function Save(ByVal Info As CLS_BitacoraImportacion_INFO) As Integer
            If Info.Id = 0 Then
                Dim last As Object = Execute("SELECT MAX(NUM_DOC) FROM BitacoraImportacion").Rows(0)(0)
                Info.Id = If(IsDBNull(last), 0, CInt(last)) + 1
                Execute("INSERT INTO BitacoraImportacion (NUM_DOC) VALUES (@p0)", Info.Id)
            End If
            With Info
                Execute("UPDATE BitacoraImportacion SET Fecha = @p1, TipoImportacion = @p2, OrigenDato = @p3, UsuarioLogin = @p4, IdProyecto = @p5, Estatus = @p6, " &
                        "Meses = @p7, anio = @p8, Proceso = @p9, Progreso = @p10, TotalComprobantes = @p11, TotalTrabajadores = @p12, DiasImportacion = @p13 WHERE NUM_DOC = @p0",
                        .Id, .Fecha, .TipoImportacion, .Origen, .UsuarioLogin, .Idproyecto, .Estatus, .Meses, .Anio, .Proceso, .Progreso, .TotalComprobantes, .TotalTrabajadores, .DiaImportMesActual)
            End With
            Return Info.Id
        End Function
    End Class
End Namespace
