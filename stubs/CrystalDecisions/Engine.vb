' Stands in for the Crystal Reports runtime (CrystalDecisions.CrystalReports.Engine): a plain
' stand-in, not the product and no renderer. A report keeps the parameter values and data source it
' is given; its definition (the file Load names, or a ReportClass's embedded resource) is read as
' plain text: the SQL that returns its rows, run with its @parameters on the logon that
' ApplyLogOnInfo gave, and those its RecordSelectionFormula selects. Exporting writes the report's
' name, parameters and rows as text.

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports CrystalDecisions.[Shared]

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        Private ReadOnly mParameters As New List(Of ParameterField)
        Private mFileName As String = ""
        Private mDefinition As String
        Private mDataSource As DataTable
        Private mRows As DataTable

        Public ReadOnly Property Database As New Database
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataDefinition As New DataDefinition(mParameters)
        Public ReadOnly Property PrintOptions As New PrintOptions
        ''' <summary>Selects the rows (fields {TABLE.FIELD}, and, or, not, =, &lt;&gt;, literals); written with the parameters.</summary>
        Public Property RecordSelectionFormula As String = ""

        ''' <summary>Reads the definition in the file.</summary>
        Public Sub Load(ByVal filename As String, Optional ByVal openMethod As OpenReportMethod = OpenReportMethod.OpenReportByDefault)
            mDefinition = File.ReadAllText(filename)
            mFileName = filename.Split("\"c, "/"c).Last()
            mRows = Nothing
        End Sub

        Friend Overridable ReadOnly Property ReportName As String
            Get
                Return mFileName
            End Get
        End Property

        ''' <summary>The SQL that returns the rows, or Nothing.</summary>
        Protected Overridable Function ReadDefinition() As String
            Return mDefinition
        End Function

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            SetDataSource(dataSet.Tables(0))
        End Sub

        Public Sub SetDataSource(ByVal dataTable As DataTable)
            mDataSource = dataTable
            mRows = Nothing
        End Sub

        ''' <summary>Sets the parameter of the main report, or of the subreport named.</summary>
        Public Sub SetParameterValue(ByVal name As String, ByVal val As Object, Optional ByVal subreport As String = "")
            Dim field = mParameters.Find(Function(p) p.Name = name AndAlso p.ReportName = subreport)
            If field Is Nothing Then
                field = New ParameterField(name, subreport)
                mParameters.Add(field)
            End If
            field.Value = val
            mRows = Nothing
        End Sub

        ''' <summary>The data source given, else the rows the definition's SQL returns; those the selection formula selects.</summary>
        Friend Function GetRows() As DataTable
            If mRows Is Nothing Then mRows = If(mDataSource, Query())
            If RecordSelectionFormula = "" Then Return mRows
            ' The formula as a DataView filter: {TABLE.FIELD} is the row's column; one that nothing compares is a boolean.
            Dim filtro = Regex.Replace(RecordSelectionFormula, "(?<![=<>]\s*)\{(?:[^}.]*\.)?([^}.]+)\}(?!\s*[=<>])", "Convert([$1], 'System.Boolean')")
            Return New DataView(mRows, Regex.Replace(filtro, "\{(?:[^}.]*\.)?([^}.]+)\}", "[$1]"), "", DataViewRowState.CurrentRows).ToTable()
        End Function

        Private Function Query() As DataTable
            Dim rows As New DataTable(ReportName)
            Dim sql = ReadDefinition()
            If String.IsNullOrEmpty(sql) Then Return rows
            Dim info = Database.Tables(0).LogOnInfo.ConnectionInfo
            Dim cs As New SqlConnectionStringBuilder With {.DataSource = If(info.ServerName, ""), .InitialCatalog = If(info.DatabaseName, ""),
                                                          .UserID = If(info.UserID, ""), .Password = If(info.Password, "")}
            Try
                Using cn As New SqlConnection(cs.ConnectionString), cm As New SqlCommand(sql, cn), da As New SqlDataAdapter(cm)
                    For Each p In mParameters.Where(Function(f) f.ReportName = "")
                        cm.Parameters.AddWithValue(p.Name, If(p.Value, DBNull.Value))
                    Next
                    da.Fill(rows)
                End Using
            Catch ex As SqlException
                Throw New DataSourceException(ReportName & ": " & ex.Message, ex)
            End Try
            Return rows
        End Function

        ''' <summary>The report as text: its name, the parameters, then the rows, tab-separated.</summary>
        Friend Function ToText() As String
            Dim rows = GetRows()
            Dim sb As New StringBuilder
            sb.AppendLine(ReportName)
            For Each p In mParameters
                sb.AppendLine(If(p.ReportName = "", "", p.ReportName & ": ") & p.Name & " = " & Convert.ToString(p.Value, CultureInfo.InvariantCulture))
            Next
            If RecordSelectionFormula <> "" Then sb.AppendLine("RecordSelectionFormula = " & RecordSelectionFormula)
            sb.AppendLine()
            sb.AppendLine(String.Join(vbTab, rows.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each r As DataRow In rows.Rows
                sb.AppendLine(String.Join(vbTab, r.ItemArray.Select(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture))))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Writes the report as text to the file, whatever the format.</summary>
        Public Sub ExportToDisk(ByVal formatType As ExportFormatType, ByVal fileName As String)
            File.WriteAllText(fileName, ToText())
        End Sub

        Public Sub Close()
            mRows = Nothing
        End Sub
    End Class

    ''' <summary>A typed report: its definition is the embedded resource FullResourceName.</summary>
    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String

        Friend Overrides ReadOnly Property ReportName As String
            Get
                Return ResourceName
            End Get
        End Property

        Protected Overrides Function ReadDefinition() As String
            Using s = Me.GetType().Assembly.GetManifestResourceStream(FullResourceName)
                If s Is Nothing Then Throw New DataSourceException("The report definition " & FullResourceName & " is not in " & Me.GetType().Assembly.GetName().Name & ".")
                Using r As New StreamReader(s)
                    Return r.ReadToEnd()
                End Using
            End Using
        End Function
    End Class

    ''' <summary>The report's one table: the result of its definition, read with its logon.</summary>
    Public Class Table
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property LogOnInfo As New TableLogOnInfo

        Public Sub ApplyLogOnInfo(ByVal info As TableLogOnInfo)
            LogOnInfo.ConnectionInfo = info.ConnectionInfo
        End Sub
    End Class

    Public Class Tables
        Inherits System.Collections.ObjectModel.Collection(Of Table)
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables From {New Table("Command")}
    End Class

    Public Class Section
        Public Property Name As String
    End Class

    ''' <summary>The stand-in reads no layout, so a report has no sections.</summary>
    Public Class ReportDefinition
        Public ReadOnly Property Sections As New List(Of Section)
    End Class

    Public Class DataDefinition
        Public Sub New(ByVal parameters As List(Of ParameterField))
            ParameterFields = parameters
        End Sub

        ''' <summary>The parameters the report was given, in the order they were first set.</summary>
        Public ReadOnly Property ParameterFields As List(Of ParameterField)
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String = ""
    End Class

    Public Class DataSourceException
        Inherits Exception

        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
