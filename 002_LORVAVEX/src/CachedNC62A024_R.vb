' Wraps one report type so a Crystal Reports caching host can create copies on demand and decide
' how to cache them. The host calls CreateReport for each document it needs. The property values
' are fixed: the report may be cached, logon info is not shared, and the library's default timeout
' applies.
Imports System.ComponentModel

<Global.System.Drawing.ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedNC62A024_R
  Inherits Component
  Implements CrystalDecisions.ReportSource.ICachedReport

  Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
    Dim Report As NC62A024_R = New NC62A024_R
    ' Passing on this component's Site gives the new document the same container services; every
    ' call builds a fresh instance.
    CType(Report, CrystalDecisions.CrystalReports.Engine.ReportDocument).Site = Me.Site
    Return Report
  End Function

  Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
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
