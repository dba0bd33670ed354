Namespace ESPIRIT.CAPTURAS
Partial Class NC560011
    Inherits System.Windows.Forms.Form

End Class
End Namespace
