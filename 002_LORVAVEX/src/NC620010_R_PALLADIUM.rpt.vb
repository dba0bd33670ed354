' ReportClass loads this layout through the overridden names, so callers only need to construct
' the class and use it.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition NC620010_R_PALLADIUM.rpt.</summary>
Public Class NC620010_R_PALLADIUM
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620010_R_PALLADIUM.rpt"
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' The qualified name under which the .rpt is embedded; the empty setter discards any
    ''' assignment.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620010_R_PALLADIUM.rpt"
        End Get
        Set
        End Set
    End Property
End Class
