<Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedNC620028_R
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport


#Region " ICachedReport Methods "

    ''' <summary>
    ''' Each call creates a separate NC620028_R; no instance is cached or reused here.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = New NC620028_R
        ' Hands the report this component's site, so it belongs to the same container and uses the
        ' same services.
        rpt.Site = Me.Site
        Return rpt
    End Function

    ''' <summary>
    ''' Always True; the setter drops its value, so caching stays on whatever is assigned.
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
     ''' Always False, so this report keeps its own database logon; setting it does nothing.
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
        ''' Returns the library's default timeout; an assigned value is thrown away.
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
