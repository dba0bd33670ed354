Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.LORVAVEX
''' <summary>Typed report over the embedded definition NR710011_R.rpt: the control figures, each concept's totals in the previous and current periods.</summary>
Public Class NR710011_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR710011_R.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR710011_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
End Namespace
