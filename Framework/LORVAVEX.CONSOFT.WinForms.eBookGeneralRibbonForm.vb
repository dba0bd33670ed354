Namespace LORVAVEX.CONSOFT.WinForms
    ''' <summary>The ribbon screens' base under the name that CONSOFT screens inherit.</summary>
    Public Class eBookGeneralRibbonForm
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    End Class
End Namespace
