<Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNC620031_R
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport


#Region " ICachedReport Methods "

    ''' <summary>
    ''' Creates a fresh NC620031_R each time it is called, so no report instance is reused
    ''' between callers.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument = New NC620031_R
        ' Copies this component's site onto the report, so it sits in the same container and
        ' reaches the same services as this component.
        rpt.Site = Me.Site
        Return rpt
    End Function

    ''' <summary>
    ''' Always True; the setter discards its value, so caching cannot be switched off from
    ''' outside.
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
    ''' Always False, so database logon details stay with this report; setting the property has
    ''' no effect.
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
    ''' Returns the library's default timeout; any assigned value is ignored.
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
