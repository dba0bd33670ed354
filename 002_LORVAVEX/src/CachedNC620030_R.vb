<Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedNC620030_R
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport


#Region " ICachedReport Methods "

    ''' <summary>
    ''' Returns a new NC620030_R instance on each call; callers never share one.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = New NC620030_R
        ' Passes this component's site to the report so both live in the same container and see
        ' the same services.
        rpt.Site = Me.Site
        Return rpt
    End Function

    ''' <summary>
    ''' Always True; the setter ignores its value, so assigning False leaves caching on.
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
     ''' Always False, so the report does not share database logons; assignments are discarded.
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
        ''' Fixed at the library's default timeout; setting a value changes nothing.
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
