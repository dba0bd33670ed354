' Declares a public class in the Layers.Interfases namespace that has no members.
Namespace Layers.Interfases
    Public Class CLS_TrabajadorInfo

    End Class
End Namespace
