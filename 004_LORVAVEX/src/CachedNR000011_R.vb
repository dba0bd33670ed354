''' <summary>
''' Gives the Crystal Reports cache a factory for NR000011_R documents. The four ICachedReport
''' answers are hard-coded, so the report is cacheable, keeps its own database logon, and expires
''' after the library's default timeout.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
  Public Class CachedNR000011_R
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport

    Public Sub New()

    End Sub

    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport

      ' A new report object is built on each call, so callers never share one instance through
      ' this method.
      Dim rpt As New NR000011_R
      ' The report takes whatever site this component has, which is Nothing outside a designer or
      ' container.
      rpt.Site = MyBase.Site
      Return rpt

    End Function

    Public Overridable Function GetCustomizedCacheKey(request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey

          Return Nothing

    End Function

    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
      Get
        Return true
      End Get
      Set(value As Boolean)

      End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
      Get
        ' The constant False means logon details are not shared, and assigning the property has no
        ' effect.
        Return false
      End Get
      Set(value As Boolean)

      End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
      Get
        Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
      End Get
      Set(value As TimeSpan)

      End Set
    End Property
  End Class
