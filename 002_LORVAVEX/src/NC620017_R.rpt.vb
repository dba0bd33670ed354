' ReportClass loads the layout through these overridden names, so callers only need to construct
' the class.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition NC620017_R.rpt.</summary>
Public Class NC620017_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620017_R.rpt"
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' The qualified name under which the .rpt is embedded; the empty setter discards any
    ''' assignment.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620017_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
