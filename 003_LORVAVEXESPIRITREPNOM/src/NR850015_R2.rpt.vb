Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.LORVAVEX
''' <summary>Typed report over the embedded definition NR850015_R2.rpt: the payroll receipts with their copy.</summary>
Public Class NR850015_R2
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR850015_R2.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR850015_R2.rpt"
        End Get
        Set
        End Set
    End Property
End Class
End Namespace
