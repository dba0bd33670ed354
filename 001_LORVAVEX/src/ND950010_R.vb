Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The declaration's lines (renglon, descripcion). Its definition is the embedded ND950010_R.rpt.
''' </summary>
Public Class ND950010_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "ND950010_R.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.ND950010_R.rpt"
        End Get
        Set
        End Set
    End Property
End Class
