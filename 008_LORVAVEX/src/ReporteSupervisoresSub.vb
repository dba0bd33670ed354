Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The supervisors (REL_CLAVE_SUPERVISOR of the workers' payroll data) and how many subordinates each has. Its definition is the embedded ReporteSupervisoresSub.rpt.
''' </summary>
Public Class ReporteSupervisoresSub
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "ReporteSupervisoresSub.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.ReporteSupervisoresSub.rpt"
        End Get
        Set
        End Set
    End Property
End Class
