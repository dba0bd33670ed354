' Lets a Crystal Reports cache treat one report class as an ICachedReport. The cache obtains new
' documents from CreateReport and reads the caching settings from the properties, whose getters
' return constants (cacheable, no shared logon, default timeout) and whose setters ignore their
' values.
Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

<System.Drawing.ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedNC620023_R
    Inherits Component
    Implements ICachedReport

    ''' <summary>
    ''' Creates a new report per call and copies this component's Site onto it, so it shares the
    ''' same container.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As New NC620023_R()
        rpt.Site = Me.Site

        Return rpt

    End Function

    ''' <summary>
    ''' Nothing is returned for every request, so no per-request key is given.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing

    End Function

    ''' <summary>
    ''' Fixed at True; the setter ignores its argument.
    ''' </summary>
    Public Overridable Property [IsCacheable]() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get

        Set(ByVal value As Boolean)
        End Set

    End Property

    ''' <summary>
    ''' Fixed at False, so logon info is not shared.
    ''' </summary>
    Public Overridable Property [ShareDBLogonInfo]() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get

        Set(ByVal value As Boolean)
        End Set

    End Property

    ''' <summary>
    ''' The timeout is the shared default, and assignments are discarded.
    ''' </summary>
    Public Overridable Property [CacheTimeOut]() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get

        Set(ByVal value As System.TimeSpan)
        End Set

    End Property

End Class
