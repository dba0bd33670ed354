Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.LORVAVEX
''' <summary>Typed report over the embedded definition NR850016_R.rpt: the payroll receipts: each chosen worker's perceptions and deductions of the period.</summary>
Public Class NR850016_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR850016_R.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR850016_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
End Namespace
