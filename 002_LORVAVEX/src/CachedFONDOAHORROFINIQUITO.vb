<Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedFONDOAHORROFINIQUITO
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport

#Region " ICachedReport Methods "

    ''' <summary>
    ''' Every call builds a new FONDOAHORROFINIQUITO, so two callers never receive the same
    ''' report object.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = New FONDOAHORROFINIQUITO
        ' Copies this component's site to the report, so it shares this component's container
        ' and services when created from a designer.
        rpt.Site = Me.Site
        Return rpt
    End Function

    ''' <summary>
    ''' Always True; the setter discards the value, so assigning False does not stop the report
    ''' from being cached.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            '// do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always False, so this report's database logon is never shared with others; assignments
    ''' are ignored.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            '// do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always the library's default timeout; the setter drops any value given.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            '// do nothing
        End Set
    End Property

    '// GetCustomizedCacheKey enables you to specify how the Report Page Viewer finds a cache. 
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        '// The key used for caching is the ReportSource (e.g. Filename) and the parameters.
        '// Default is fine in many cases.  If you don't want default behavior, put custom logic here.
        Return Nothing
    End Function

#End Region
End Class
