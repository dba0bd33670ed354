Option Strict Off
Option Explicit On

'''<summary>
'''A custom-generated class containing information
'''on how to instantiate and optimize access to a ReportDocument.
'''</summary>
<Global.System.Drawing.ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNR120010_R : Inherits System.ComponentModel.Component : Implements CrystalDecisions.ReportSource.ICachedReport
    ''' <summary>
    '''DO NOT MODIFY THIS FIELD!
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            ' Always True; assigning this property has no effect because the setter is empty.
            Return True
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    '''Indicates whether or not the internal ReportDocument instance should be disposed
    '''after being cloned.  For example, if ShareDBLogonInfo is set to False, this
    '''should be set to False as well (and vice versa).  This should be set before
    '''being passed to the CrystalReportViewer.  This property has no effect on viewing
    '''reports with the Windows FormsViewer.
    '''</summary>
    '''<remarks>
    '''DO NOT MODIFY THIS FIELD!!
    '''</remarks>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' Always False; the empty setter ignores assignments, so database logon info is never
            ' shared.
            Return False
        End Get
        Set
        End Set
    End Property


    ''' <summary>
    '''The default cache timeout is determined by CachedReportConstants.DEFAULT_TIMEOUT.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' The setter is empty, so the timeout cannot move off the library default.
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    '''Method used by the CrystalReportViewer control to obtain the instance of the ReportDocument.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim tempReport As NR120010_R = New NR120010_R
        ' Each call builds a new report that takes this component's Site, which is Nothing when
        ' this component is not sited.
        CType(tempReport, CrystalDecisions.CrystalReports.Engine.ReportDocument).Site = Me.Site
        Return tempReport
    End Function

    ''' <summary>
    ''' Returning Nothing supplies no custom cache key, so the request argument is never read.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
End Class
