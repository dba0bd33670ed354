Namespace InvertNomina.Forms
    ''' <summary>Key AAU, Reporte Conceptos Nomina / SAT: the screen that VeltaRix.Forms.xINC310020 holds.</summary>
    Public Class xINC310010
        Inherits VeltaRix.Forms.xINC310020
    End Class
End Namespace
