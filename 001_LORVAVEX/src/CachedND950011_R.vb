' Hands Crystal Reports new ND950011_R documents through ICachedReport, so that a caching report
' source can build and reuse them. The three properties tell the engine whether to cache and for
' how long. CreateReport supplies each fresh instance. Because every getter returns a constant and
' every setter is empty, the caching behavior cannot be changed at runtime.
Imports CrystalDecisions.CrystalReports.Engine
''' <summary>
''' Summary description for CachedND950011_R.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedND950011_R
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    ''' <summary>
    ''' Constant True, because writes fall into an empty setter.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Constant False; the setter ignores its argument.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' The library's default timeout constant is returned on every read.
    ''' </summary>
    Public Overridable Property CacheTimeOut As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(value As TimeSpan)

        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As New ND950011_R()

        ' The report takes over this component's Site, so both sit in one container context.
        rpt.Site = Me.Site

        Return rpt
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        '
        ' The default cache key from RequestContext is sufficient;
        ' just return null.
        ' If you need to customize the cache key, this is the
        ' place to do it.
        '
        Return Nothing
    End Function
End Class
