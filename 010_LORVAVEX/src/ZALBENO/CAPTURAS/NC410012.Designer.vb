Namespace ZALBENO.CAPTURAS
Partial Class NC410012
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents txtPremioPunt As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsis As System.Windows.Forms.TextBox
End Class
End Namespace
