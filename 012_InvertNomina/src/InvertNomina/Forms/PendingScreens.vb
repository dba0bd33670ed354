' TODO #16: shells of the screens that CLS_MenuOption.PerformOption (and xINC220010) open and that no
' file holds yet, with only the members their callers set, so that the menu compiles; each opens an
' empty screen. Issue 16 writes each screen in its own file and takes its shell out of here.

Namespace InvertNomina.Forms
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

    ''' <summary>Key xINC220010's Ver Detalle SAT.</summary>
    Public Class xINC240010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
        Public Property RFC As String
        Public Property Proceso As String
        Public Property Clave As String
    End Class

    ''' <summary>Key AAR.</summary>
    Public Class xINC260010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AEA.</summary>
    Public Class xINC320010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

    ''' <summary>Key AEE.</summary>
    Public Class xINC360010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class

End Namespace

' CLS_MenuOption names these two without .Forms, so they stand in the namespace InvertNomina.
Namespace InvertNomina
End Namespace
