' Stands in for the Crystal Reports runtime (CrystalDecisions.Shared): a plain stand-in, not the
' product. Only the types and members that the project calls.

Namespace CrystalDecisions.[Shared]

    Public Enum OpenReportMethod
        OpenReportByDefault
        OpenReportByTempCopy
    End Enum

    ''' <summary>The kind of file ExportToDisk writes. The stand-in writes text for every kind.</summary>
    Public Enum ExportFormatType
        Excel
        WordForWindows
        PortableDocFormat
    End Enum

    ''' <summary>Named by the report classes' toolbox attribute only.</summary>
    Public Class ExportOptions
    End Class

    ''' <summary>The request a cached report is asked for.</summary>
    Public Class RequestContext
    End Class

    ''' <summary>The server, database and login a report's tables are read with.</summary>
    Public Class ConnectionInfo
        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property UserID As String
        Public Property Password As String
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

    Public Interface IParameterField
        ReadOnly Property Name As String
        ReadOnly Property ReportName As String
        ReadOnly Property Value As Object
    End Interface

    ''' <summary>A parameter value given to a report (ReportName is the subreport's, or empty).</summary>
    Public Class ParameterField
        Implements IParameterField

        Public Sub New(ByVal name As String, ByVal reportName As String)
            _Name = name
            _ReportName = reportName
        End Sub

        Public ReadOnly Property Name As String Implements IParameterField.Name
        Public ReadOnly Property ReportName As String Implements IParameterField.ReportName
        Public Property Value As Object Implements IParameterField.Value
    End Class

End Namespace
