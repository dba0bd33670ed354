Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.LORVAVEX
''' <summary>Typed report over the embedded definition PreNomina_Unico.rpt: the payroll detail: the user's chosen workers' lines of the period, with their company's signatures of the format (@OPERACION) when @MostrarFirmas is SI.</summary>
Public Class PreNomina_Unico
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "PreNomina_Unico.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.PreNomina_Unico.rpt"
        End Get
        Set
        End Set
    End Property
End Class
End Namespace
