' Maps a CFDI 4.0 XML document onto classes that XmlSerializer fills. Comprobante holds the root's
' attributes and its child elements. Each nested class holds the attributes of one element. The
' complements under Complemento are kept as raw XmlElement nodes, to be read later.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Global.CFDlibSerializer.Entities.Cfd40
    ''' <summary>A CFDI of version 4.0 (namespace http://www.sat.gob.mx/cfd/4), read with XmlSerializer.</summary>
    <XmlRoot("Comprobante", [Namespace]:="http://www.sat.gob.mx/cfd/4")>
    Public Class Comprobante
        <XmlAttribute> Public Property Version As String
        <XmlAttribute> Public Property Serie As String
        <XmlAttribute> Public Property Folio As String
        <XmlAttribute> Public Property Fecha As String
        <XmlAttribute> Public Property NoCertificado As String
        ''' <summary>
        ''' An attribute missing from the document leaves its Decimal property at 0. Descuento and
        ''' TipoCambio, for example, read 0 when the document has none.
        ''' </summary>
        <XmlAttribute> Public Property SubTotal As Decimal
        <XmlAttribute> Public Property Descuento As Decimal
        <XmlAttribute> Public Property Moneda As String
        <XmlAttribute> Public Property TipoCambio As Decimal
        <XmlAttribute> Public Property Total As Decimal
        <XmlAttribute> Public Property TipoDeComprobante As String
        <XmlAttribute> Public Property MetodoPago As String
        <XmlAttribute> Public Property LugarExpedicion As String
        Public Property CfdiRelacionados As ComprobanteCfdiRelacionados
        Public Property Emisor As ComprobanteEmisor
        Public Property Receptor As ComprobanteReceptor
        ''' <summary>
        ''' XmlArrayItem makes Conceptos a wrapper element whose Concepto children become the
        ''' array's items.
        ''' </summary>
        <XmlArrayItem("Concepto")> Public Property Conceptos As ComprobanteConcepto()
        Public Property Complemento As ComprobanteComplemento
    End Class

    Public Class ComprobanteCfdiRelacionados
        <XmlAttribute> Public Property TipoRelacion As String
        ''' <summary>
        ''' XmlElement on the array means repeated CfdiRelacionado elements sit directly under
        ''' CfdiRelacionados, with no wrapper element.
        ''' </summary>
        <XmlElement("CfdiRelacionado")> Public Property CfdiRelacionado As ComprobanteCfdiRelacionadosCfdiRelacionado()
    End Class

    Public Class ComprobanteCfdiRelacionadosCfdiRelacionado
        <XmlAttribute> Public Property UUID As String
    End Class

    Public Class ComprobanteEmisor
        <XmlAttribute> Public Property Rfc As String
        <XmlAttribute> Public Property Nombre As String
        <XmlAttribute> Public Property RegimenFiscal As String
    End Class

    Public Class ComprobanteReceptor
        <XmlAttribute> Public Property Rfc As String
        <XmlAttribute> Public Property Nombre As String
        <XmlAttribute> Public Property UsoCFDI As String
    End Class

    ''' <summary>
    ''' Only these attributes are read. The serializer ignores any other attribute on a Concepto
    ''' element.
    ''' </summary>
    Public Class ComprobanteConcepto
        <XmlAttribute> Public Property ClaveProdServ As String
        <XmlAttribute> Public Property Cantidad As Decimal
        <XmlAttribute> Public Property ClaveUnidad As String
        <XmlAttribute> Public Property Descripcion As String
        <XmlAttribute> Public Property ValorUnitario As Decimal
        <XmlAttribute> Public Property Importe As Decimal
    End Class

    ''' <summary>The complements (payroll, stamp) as they stand in the document.</summary>
    Public Class ComprobanteComplemento
        ''' <summary>
        ''' XmlAnyElement gathers every child element of Complemento whatever its name or namespace,
        ''' so each complement arrives as its own XmlElement.
        ''' </summary>
        <XmlAnyElement> Public Property Any As XmlElement()
    End Class
End Namespace
