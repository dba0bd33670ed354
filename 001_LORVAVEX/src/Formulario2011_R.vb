Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The declaration form: for each worker and line, the payroll totals of the line's concepts, gravado and exento. Its definition is the embedded Formulario2011_R.rpt.
''' </summary>
Public Class Formulario2011_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Formulario2011_R.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.Formulario2011_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
