Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Each supervisor's subordinates. Its definition is the embedded ReporteSubordinados.rpt.
''' </summary>
Public Class ReporteSubordinados
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "ReporteSubordinados.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.ReporteSubordinados.rpt"
        End Get
        Set
        End Set
    End Property
End Class
