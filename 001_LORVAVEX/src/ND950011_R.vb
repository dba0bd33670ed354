Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The declaration's configuration: each line with the concepts it adds up, gravado (G) or exento (E). Its definition is the embedded ND950011_R.rpt.
''' </summary>
Public Class ND950011_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "ND950011_R.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.ND950011_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
