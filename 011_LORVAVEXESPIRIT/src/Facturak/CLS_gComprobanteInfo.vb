' Holds a stamped receipt's header fields as independent auto-properties. The issuer's address is
' spread over six Emisor fields, while the receiver has only RFC and name.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.Entity
    ''' <summary>
    ''' A stamped receipt (CFDI): its issuer, receiver, folio, stamp and total.
    ''' </summary>
    Public Class CLS_gComprobanteInfo
        Public Property EmisorCalle As String
        Public Property EmisorCodigoPostal As String
        Public Property EmisorColonia As String
        Public Property EmisorEstado As String
        Public Property EmisorMunicipio As String
        Public Property EmisorNoExterior As String
        Public Property EmisorRFC As String
        Public Property EmisorRazonSocial As String
        Public Property FechaTimbrado As Date
        Public Property Folio As String
        Public Property ReceptorRFC As String
        Public Property ReceptorRazonSocial As String
        Public Property Serie As String
        Public Property Total As Decimal
        ''' <summary>
        ''' UUID is text, the same form in which CLS_GruposComprobantesBAL takes receipt UUIDs (a
        ''' List(Of String)).
        ''' </summary>
        Public Property UUID As String
    End Class
End Namespace
