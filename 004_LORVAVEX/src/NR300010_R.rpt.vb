' Ties the typed report NR300010_R to its embedded definition, which ReportClass loads through the
' manifest name that FullResourceName returns.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition NR300010_R.rpt.</summary>
Public Class NR300010_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR300010_R.rpt"
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' The empty setter ignores assignments, so this name stays fixed.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR300010_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
