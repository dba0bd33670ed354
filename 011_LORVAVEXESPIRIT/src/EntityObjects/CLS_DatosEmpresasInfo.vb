Namespace EntityObjects
    ''' <summary>A company of the book Datos de Empresas (dbENC102): key cve153, name txt204, RFC txt205.</summary>
    Public Class CLS_DatosEmpresasInfo
        Public Property Clave As String
        Public Property Nombre As String
        Public Property RFC As String
    End Class
End Namespace
