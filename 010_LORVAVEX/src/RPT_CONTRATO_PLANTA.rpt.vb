' Exposes one embedded Crystal Reports definition as a typed ReportClass by naming the resource it
' loads from.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition RPT_CONTRATO_PLANTA.rpt.</summary>
Public Class RPT_CONTRATO_PLANTA
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "RPT_CONTRATO_PLANTA.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The name under which the embedded .rpt is found in the assembly, prefixed by
            ' LORVAVEX. The empty setter ignores assigned values.
            Return "LORVAVEX.RPT_CONTRATO_PLANTA.rpt"
        End Get
        Set
        End Set
    End Property
End Class
