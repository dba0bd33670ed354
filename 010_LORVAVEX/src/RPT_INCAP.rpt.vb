' Exposes one embedded Crystal Reports definition as a typed ReportClass by naming its resource.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition RPT_INCAP.rpt.</summary>
Public Class RPT_INCAP
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "RPT_INCAP.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The embedded .rpt is found by this LORVAVEX-prefixed name. Since the setter is
            ' empty, assigned values are ignored.
            Return "LORVAVEX.RPT_INCAP.rpt"
        End Get
        Set
        End Set
    End Property
End Class
