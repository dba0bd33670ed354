' Lets a Crystal Reports cache manager obtain new copies of one report and read its caching rules
' from constant property answers. CreateReport builds each document. GetCustomizedCacheKey
' supplies no custom key. The three properties always report cacheable, no shared logon info, and
' the library default timeout, whatever is assigned to them.
Imports System.ComponentModel

<Global.System.Drawing.ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedreciboESTOriginalFiniquitos
  Inherits Component
  Implements CrystalDecisions.ReportSource.ICachedReport

  Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
    Dim Report As reciboESTOriginalFiniquitos = New reciboESTOriginalFiniquitos
    ' The Site set here is this component's own, so designer or container lookups made by the
    ' report resolve through the same host.
    CType(Report, CrystalDecisions.CrystalReports.Engine.ReportDocument).Site = Me.Site
    Return Report
  End Function

  Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
    ' Returning Nothing adds nothing from the request to the cache key.
    Return Nothing
  End Function

  Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
    Get
      Return True
    End Get
    Set(ByVal Value As Boolean)

    End Set
  End Property

  Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
    Get
      Return False
    End Get
    Set(ByVal Value As Boolean)

    End Set
  End Property

  Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
    Get
      Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
    End Get
    Set(ByVal Value As System.TimeSpan)

    End Set
  End Property
End Class
