' Ties the typed report Vencimientos_de_Contratos_Reef to its embedded definition, which
' ReportClass loads through the manifest name that FullResourceName returns.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition Vencimientos_de_Contratos_Reef.rpt.</summary>
Public Class Vencimientos_de_Contratos_Reef
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Vencimientos_de_Contratos_Reef.rpt"
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' The empty setter ignores assignments, so the namespace-qualified name stays fixed.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.Vencimientos_de_Contratos_Reef.rpt"
        End Get
        Set
        End Set
    End Property
End Class
