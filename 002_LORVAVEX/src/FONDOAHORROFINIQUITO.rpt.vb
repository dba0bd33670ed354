' ReportClass loads the layout through these overridden names, so callers only need to construct
' the class and use it. The empty setters keep both names fixed.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition FONDOAHORROFINIQUITO.rpt.</summary>
Public Class FONDOAHORROFINIQUITO
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "FONDOAHORROFINIQUITO.rpt"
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
            Return "LORVAVEX.FONDOAHORROFINIQUITO.rpt"
        End Get
        Set
        End Set
    End Property
End Class
