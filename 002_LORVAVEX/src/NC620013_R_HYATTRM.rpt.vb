' ReportClass loads this layout through the overridden names, so callers only need to construct
' the class.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition NC620013_R_HYATTRM.rpt.</summary>
Public Class NC620013_R_HYATTRM
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620013_R_HYATTRM.rpt"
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
            Return "LORVAVEX.NC620013_R_HYATTRM.rpt"
        End Get
        Set
        End Set
    End Property
End Class
