' TODO #16: shells of the screens that CLS_MenuOption.PerformOption (and xINC220010) open and that no
' file holds yet, with only the members their callers set, so that the menu compiles; each opens an
' empty screen. Issue 16 writes each screen in its own file and takes its shell out of here.

Namespace InvertNomina.Forms
    ''' <summary>Key AAA.</summary>
    Public Class xINC100010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAF.</summary>
    Public Class xINC100011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAB, AABAV.</summary>
    Public Class xINC120010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property RowsPerPage As Integer
    End Class

    ''' <summary>Key AABTEST.</summary>
    Public Class xINC120010back
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AABAV.</summary>
    Public Class xINC300011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAE.</summary>
    Public Class xINC140010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property ByRFC As Boolean = True
    End Class

    ''' <summary>Key AAE2.</summary>
    Public Class xINC140011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property ByRFC As Boolean = True
    End Class

    ''' <summary>Key AAE3.</summary>
    Public Class xINC140012
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property ByRFC As Boolean = True
    End Class

    ''' <summary>Key AAG.</summary>
    Public Class xINC150010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAI.</summary>
    Public Class xINC170010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property Origen As Integer
    End Class

    ''' <summary>Key AAJ.</summary>
    Public Class xINC180010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAK.</summary>
    Public Class xINC190010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAL.</summary>
    Public Class xINC200010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAM.</summary>
    Public Class xINC210010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAO.</summary>
    Public Class xINC230010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key xINC220010's Ver Detalle SAT.</summary>
    Public Class xINC240010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property RFC As String
        Public Property Proceso As String
        Public Property Clave As String
    End Class

    ''' <summary>Key AAP.</summary>
    Public Class xINC250010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAR.</summary>
    Public Class xINC260010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAQ.</summary>
    Public Class xINC270010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAS.</summary>
    Public Class xINC290010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAU.</summary>
    Public Class xINC310010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AEA.</summary>
    Public Class xINC320010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AEB.</summary>
    Public Class xINC340010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AED.</summary>
    Public Class xINC350010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AEE.</summary>
    Public Class xINC360010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAX.</summary>
    Public Class NC610010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

End Namespace

' CLS_MenuOption names these two without .Forms, so they stand in the namespace InvertNomina.
Namespace InvertNomina
    ''' <summary>Key AAV.</summary>
    Public Class xINC370010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AAW.</summary>
    Public Class xINC380011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

End Namespace
