' Reads and writes saved reports in dbREPORTS and their questions in dbREPORTQUESTIONS, and runs a
' report whose text names a stored procedure. Every query goes through Execute, which binds values
' by position as @p0, @p1 and so on, with one connection per statement. Save writes the report row
' first and then rebuilds its question rows under the report's id.
Imports System.Data.SqlClient
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects

Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
    ''' <summary>The saved reports (dbREPORTS) and their questions (dbREPORTQUESTIONS).</summary>
    Public Class CLS_ReportBAL
        ''' <summary>
        ''' Nothing when CONFIG is Nothing, because of the null-conditional access.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG?.SystemConnectionString

        Private Function Execute(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    ' The position in Values sets the name, so the third value binds @p2. Nothing
                    ' is sent as DBNull and becomes SQL NULL.
                    cm.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cm)
                    ' Fill opens and closes the connection itself. A statement with no result set
                    ' leaves dt empty.
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        ''' <summary>The report of that name, or Nothing.</summary>
        Public Function GetReport(ByVal Name As String) As CLS_ReportInfo
            Dim dt As DataTable = Execute("SELECT Id, Name, Description, ReportType, SQLStatement, ActualizarPorChk FROM dbREPORTS WHERE Name = @p0", Name)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim r As DataRow = dt.Rows(0)
            ' Convert.ToString turns a NULL Description or SQLStatement into an empty string, but
            ' CStr on a NULL Name throws.
            Return New CLS_ReportInfo With {.Id = CInt(r("Id")), .Name = CStr(r("Name")), .Description = Convert.ToString(r("Description")),
                                            .ReportType = CType(CInt(r("ReportType")), CLS_ReportInfo.eReportType), .SQLStatement = Convert.ToString(r("SQLStatement")),
                                            .ActualizarPorChk = Convert.ToBoolean(r("ActualizarPorChk"))}
        End Function

        ''' <summary>Saves the report and replaces its questions; returns its id.</summary>
        Public Function Save(ByVal Report As CLS_ReportInfo, ByVal Questions As List(Of CLS_ReportQuestionInfo)) As Integer
            If Report.Id <= 0 Then
                Dim last As DataTable = Execute("SELECT MAX(Id) FROM dbREPORTS")
                ' On an empty table MAX gives NULL, so the first report gets 1. With a largest id
                ' of 7 the new one gets 8. The id is written back into Report.
                Report.Id = If(IsDBNull(last.Rows(0)(0)), 0, CInt(last.Rows(0)(0))) + 1
                Execute("INSERT INTO dbREPORTS (Id, Name, Description, ReportType, SQLStatement, ActualizarPorChk) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                        Report.Id, Report.Name, Report.Description, CInt(Report.ReportType), Report.SQLStatement, Report.ActualizarPorChk)
            Else
                ' The values keep the INSERT's order, so Id is @p0 here too.
                Execute("UPDATE dbREPORTS SET Name = @p1, Description = @p2, ReportType = @p3, SQLStatement = @p4, ActualizarPorChk = @p5 WHERE Id = @p0",
                        Report.Id, Report.Name, Report.Description, CInt(Report.ReportType), Report.SQLStatement, Report.ActualizarPorChk)
            End If
            ' All old questions go before the list is written, so an empty list leaves the report
            ' with none. Questions must not be Nothing.
            Execute("DELETE FROM dbREPORTQUESTIONS WHERE ReportId = @p0", Report.Id)
            For Each q As CLS_ReportQuestionInfo In Questions
                Execute("INSERT INTO dbREPORTQUESTIONS (ReportId, FilterName, FilterPrompt, FieldType, CompareOperator, Obligatorio, HelpId) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                        Report.Id, q.FilterName, q.FilterPrompt, q.FieldType, q.CompareOperator, q.Obligatorio, q.HelpId)
            Next
            Return Report.Id
        End Function
        ''' <summary>Runs the report's stored procedure (the name in its SQLStatement) with these parameters.</summary>
        Public Function GetReportTableFromStoredProcedure(ByVal Report As CLS_ReportInfo, ByVal ParameterValues As Hashtable) As DataTable
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetTableFromStoredProcedure(Report.SQLStatement, ParameterValues, ConnectionString)
        End Function
    End Class
End Namespace
