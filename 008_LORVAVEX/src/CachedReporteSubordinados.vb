Imports CrystalDecisions.[Shared]
Imports CrystalDecisions.ReportSource
Imports System.CodeDom
Imports System.ComponentModel
''' <summary>
''' Cache wrapper for ReporteSubordinados. Every setting here is fixed in code.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedReporteSubordinados
    Inherits Component
    Implements ICachedReport

    Public Overridable Property IsCacheable() As System.Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            '
            'This IsCacheable property is read-only property and all requests to 
            'set this property will be ignored. Please, see Item Help topic for 
            'more details
            '
        End Set
    End Property


    Public Overridable Property ShareDBLogonInfo() As System.Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' This is fixed at False, and the setter ignores assignments, so callers cannot turn
            ' logon sharing on.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            '
            'This ShareDBLogonInfo property is read-only property and all requests to 
            'set this property will be ignored. Please, see Item Help topic for 
            'more details
            '
        End Set
    End Property


    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
            ' Assignments are discarded, so the timeout always stays at DEFAULT_TIMEOUT. Change
            ' the getter to alter it.
            Exit Property
        End Set
    End Property


    ''' <summary>
    ''' Each call builds a new ReporteSubordinados. Copying this component's Site gives the new
    ''' report the same container services as the wrapper, or none when the wrapper is unsited.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim vReport As ReporteSubordinados = New ReporteSubordinados()
        vReport.Site = Me.Site
        Return vReport
    End Function


    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.[Shared].RequestContext) As System.String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        '
        ' The key for caching is based on the standard parameters to the report.  
        ' returning null from GetCustomizedCachedKey means use standard cacheKey
        '
        Return Nothing
    End Function

End Class
