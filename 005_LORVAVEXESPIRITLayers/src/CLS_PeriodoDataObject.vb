' Reads the current period for one payroll type and maps the first matching row into a
' CLS_PeriodoInfo. The query joins the period header, its detail row for that period key, and an
' optional parameter record. Only header and detail fields are copied into the result. When the
' query yields no table or no rows, the method returns Nothing. Any error is rethrown as a new
' exception that carries only the original message.
Imports System.Data.SqlClient
Public Class CLS_PeriodoDataObject
    Inherits CLS_BaseDataLayer

    Private R02_NOM_PRIMA_VACACIONAL As Boolean = False

    Public Function GetPeriodoActual(ByVal TipoNomina As String) As CLS_PeriodoInfo
        Try
            ' The inner join requires both num_doc and the period key to match, so a header
            ' without its detail row is excluded. The left join keeps periods that have no
            ' parameter record, and those columns then come back null.
            Dim Instruction As String = "select " & _
                                        "per.num_doc as ID, " & _
                                        "per.cve63 as tipo_nomina, " & _
                                        "per.txt60 as descripcion, " & _
                                        "per.txt61 as CLAVE_PERIODO, " & _
                                        "det.fha64 as fecha_inicial, " & _
                                        "det.fha65 as fecha_final, " & _
                                        "det.fha538 as fecha_admonInicial, " & _
                                        "det.fha539 as fecha_admonFinal, " & _
                                        "det.txt388 as estatus, " & _
                                        "par.cve65 as mes_inicial, " & _
                                        "par.cve66 as mes_final, " & _
                                        "par.cve69 as bim_inicial, " & _
                                        "par.cve70 as bim_final, " & _
                                        "par.cve67 as anio_inicial, " & _
                                        "par.cve68 as anio_final, " & _
                                        "par.cve71 as especial1, " & _
                                        "par.cve72 as especial2, " & _
                                        "par.cve73 as mes_acumula " & _
                                        "from dbENC46 per " & _
                                        "inner join dbDET46 det " & _
                                        "on (per.num_doc=det.num_doc)and(per.txt61=det.cve64) " & _
                                        "left join dbENC45 par on (det.num49=par.num_doc) " & _
                                        "where (per.num_doc>0)and(per.cve63=@CLAVE_NOMINA)"

            ' Parameter names and values are paired by position, so @CLAVE_NOMINA receives
            ' TipoNomina.
            Dim Parameters() As String = {"@CLAVE_NOMINA"}
            Dim Values() As Object = {TipoNomina}

            Dim Table As DataTable = Me.ExecuteDatatable(Instruction, Parameters, Values)

            If Not Table Is Nothing Then
                If Table.Rows.Count > 0 Then
                    ' Only the first row is used, and with no ORDER BY the database decides which
                    ' row comes first when several match.
                    Dim Row As DataRow = Table.Rows(0)
                    Dim Periodo As New CLS_PeriodoInfo
                    Periodo.Id = CInt(Row.Item("ID"))
                    Periodo.TipoNomina = CInt(Row.Item("tipo_nomina"))
                    Periodo.Descripcion = CStr(Row.Item("descripcion"))
                    Periodo.Clave = CStr(Row.Item("CLAVE_PERIODO"))
                    ' CDate and CStr throw on DBNull, so a null date or status in the row surfaces
                    ' as an exception through the catch below.
                    Periodo.FechaInicial = CDate(Row.Item("fecha_inicial"))
                    Periodo.FechaFinal = CDate(Row.Item("fecha_final"))
                    Periodo.FechaCorteInicial = CDate(Row.Item("fecha_admonInicial"))
                    Periodo.FechaCorteFinal = CDate(Row.Item("fecha_admonFinal"))
                    Periodo.Estatus = CStr(Row.Item("estatus"))

                    Return Periodo
                End If
            End If

            ' Reached when the table is Nothing or empty, so callers must check for Nothing before
            ' using the result.
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

End Class
