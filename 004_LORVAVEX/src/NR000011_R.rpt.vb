' Ties the typed report NR000011_R to its embedded definition, which ReportClass loads through the
' manifest name that FullResourceName returns.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition NR000011_R.rpt.</summary>
Public Class NR000011_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR000011_R.rpt"
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' The empty setter ignores assignments, so this name stays fixed.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR000011_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
