' RecibosFiniquitos constructs this class, sets @ID_FINIQUITO and shows it; ReportClass loads the
' layout through these overridden names.
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>Typed report over the embedded definition reciboESTOriginalFiniquitos.rpt.</summary>
Public Class reciboESTOriginalFiniquitos
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "reciboESTOriginalFiniquitos.rpt"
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
            Return "LORVAVEX.reciboESTOriginalFiniquitos.rpt"
        End Get
        Set
        End Set
    End Property
End Class
