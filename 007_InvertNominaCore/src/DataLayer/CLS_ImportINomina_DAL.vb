Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>
    ''' The staging books of a payroll import (ReciboNomina, ComplementoNomina, DeduccionesNomina,
    ''' PercepcionesNomina, OtrosPagosNomina, IncapacidadesNomina, NominaXml, dbLogsErrorNomina),
    ''' the imported tables (the same names with _INV), the yearly totals staging book
    ''' (TrabAcumuladosNomina) and the procedures that move them (db/procedures).
    ''' </summary>
    Public Class CLS_ImportINomina_DAL
        Public Shared ReadOnly Books As String() = {"ReciboNomina", "ComplementoNomina", "DeduccionesNomina", "PercepcionesNomina", "OtrosPagosNomina", "IncapacidadesNomina", "NominaXml", "dbLogsErrorNomina"}

        Private ReadOnly Property ConnectionString As String
            Get
                Return CONFIG.SystemConnectionString
            End Get
        End Property

        Private Sub Execute(ByVal ParamArray Statements() As String)
            For Each s As String In Statements
                SqlHelper.ExecuteNonQuery(s, ConnectionString)
            Next
        End Sub

        ''' <summary>Empties the staging books.</summary>
        Public Sub TrucateBooks()
            Execute(Books.Select(Function(b) "DELETE FROM " & b).ToArray)
        End Sub

        ''' <summary>Leaves out of the staging receipts those whose UUID was imported before.</summary>
        Public Sub ValidaReciboUNICO()
            Execute("DELETE FROM ReciboNomina WHERE UUID IN (SELECT UUID FROM ReciboNomina_INV)")
        End Sub

        ''' <summary>Keeps one staging receipt per UUID, the first, and none already imported.</summary>
        Public Sub DropDuplicates()
            Execute("DELETE FROM ReciboNomina WHERE NUM_DOC NOT IN (SELECT MIN(NUM_DOC) FROM ReciboNomina GROUP BY UUID)")
            ValidaReciboUNICO()
        End Sub

        ' The import procedures ship with the database (db/procedures): there is nothing to create.
        Public Sub CreateProcedureImport()
        End Sub

        Public Sub CreateProcedureImportAcumuladosNomina()
        End Sub

        Public Sub CreateProcedureImportAcumuladosNominaTMP()
        End Sub

        Public Sub CreateStoreSustituirAcum()
        End Sub

        Public Sub CreateProcedureCancelAcum()
        End Sub

        ''' <summary>Adds the Tipo column to the yearly totals staging book where it lacks it.</summary>
        Public Sub AddColumnTipo()
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM TrabAcumuladosNomina WHERE 1 = 0", ConnectionString)
            If Not dt.Columns.Contains("Tipo") Then Execute("ALTER TABLE TrabAcumuladosNomina ADD Tipo NVARCHAR(10) NULL")
        End Sub

        ''' <summary>
        ''' Receipts, workers and totals per payment date: of the staging books when TypeReporte is
        ''' set, else of the imported tables.
        ''' </summary>
        Public Function GetSummaryDetails(ByVal TypeReporte As Boolean) As DataTable
            Dim suffix As String = If(TypeReporte, String.Empty, "_INV")
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT C.FechaPago, COUNT(*) AS Recibos, COUNT(DISTINCT R.ReceptorRFC) AS Empleados, " &
                                                            "SUM(C.TotalPercepciones) AS TotalPercepciones, SUM(C.TotalDeducciones) AS TotalDeducciones, SUM(C.TotalOtrosPagos) AS TotalOtrosPagos " &
                                                            "FROM ReciboNomina{0} R INNER JOIN ComplementoNomina{0} C ON C.IdReciboNomina = R.NUM_DOC GROUP BY C.FechaPago ORDER BY C.FechaPago", suffix), ConnectionString)
        End Function

        ''' <summary>Entry 0: the workers (Empleado), entry 1: the receipts (Recibos) of the staging books.</summary>
        Public Function GetTotals() As List(Of DictionaryEntry)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT COUNT(DISTINCT ReceptorRFC) AS Empleados, COUNT(*) AS Recibos FROM ReciboNomina", ConnectionString)
            Return New List(Of DictionaryEntry) From {New DictionaryEntry("Empleado", CInt(dt.Rows(0)("Empleados"))), New DictionaryEntry("Recibos", CInt(dt.Rows(0)("Recibos")))}
        End Function

        ''' <summary>Deletes the imported receipts.</summary>
        Public Sub LimpiaTablas()
            Execute(Books.Select(Function(b) "DELETE FROM " & b & "_INV").ToArray)
        End Sub

        ''' <summary>Deletes the import log the monitor shows.</summary>
        Public Sub ReiniciarMonitor()
            Execute("DELETE FROM BitacoraImportacion")
        End Sub

        ''' <summary>Deletes the concepts loaded for the SAT viewer.</summary>
        Public Sub LimpiarVisorSAT()
            Execute("DELETE FROM ConceptosVisorSat")
        End Sub

        ''' <summary>Deletes the imported yearly totals.</summary>
        Public Sub LimpiarAcumuladosNomina()
            Execute("DELETE FROM AcumuladosNomina")
        End Sub

        ''' <summary>Deletes the imported XML texts.</summary>
        Public Sub LimpiarTablasXML()
            Execute("DELETE FROM NominaXml_INV")
        End Sub

        ''' <summary>Empties the yearly totals staging book.</summary>
        Public Sub TrucateBooksAcumuladosNOMINA()
            Execute("DELETE FROM TrabAcumuladosNomina")
        End Sub

        ''' <summary>The staged yearly totals that can't be imported, with the cause.</summary>
        Public Function ValidaAcumuladosNomina(ByVal ByRFC As Boolean) As DataTable
            Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_VALIDAACUMULADOSNOMINA", New Hashtable From {{"@ByRFC", If(ByRFC, 1, 0)}}, ConnectionString, 9999)
        End Function

        ''' <summary>"Res" 1 when the staged totals may replace the imported ones.</summary>
        Public Function GetValidaRevertAcum() As DataTable
            Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_SUSTITUIRACUMULADOSNOMINA", Nothing, ConnectionString, 9999)
        End Function

        Public Function GetValidaRevertAcumByMonth(ByVal Params As Hashtable) As DataTable
            Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_SUSTITUIRACUMULADOSNOMINA_BYMONTH", Params, ConnectionString, 9999)
        End Function

        Public Function GetYears() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT DISTINCT ANIO FROM AcumuladosNomina ORDER BY ANIO", ConnectionString)
        End Function

        Public Function GetMonths() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT DISTINCT MES FROM AcumuladosNomina ORDER BY MES", ConnectionString)
        End Function
    End Class
End Namespace
