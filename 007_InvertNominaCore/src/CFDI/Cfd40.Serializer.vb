' Turns CFDI 4.0 XML, given as a file path or as a string, into a Comprobante. Both methods use
' one XmlSerializer built once for that type.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports CFDlibSerializer.Entities.Cfd40

Namespace Global.CFDlibSerializer.Serializer
    ''' <summary>Reads CFDI 4.0 documents into CFDlibSerializer.Entities.Cfd40.Comprobante.</summary>
    Public NotInheritable Class V40
        ''' <summary>
        ''' Building an XmlSerializer is costly, so a single shared instance serves every call.
        ''' </summary>
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(Comprobante))

        Public Shared Function DeserializeFromFile(ByVal FileName As String) As Comprobante
            ' The Using closes the file after reading. A root element other than the 4.0
            ' Comprobante makes Deserialize throw InvalidOperationException.
            Using reader As XmlReader = XmlReader.Create(FileName)
                Return CType(Serializer.Deserialize(reader), Comprobante)
            End Using
        End Function

        Public Shared Function Deserialize(ByVal Xml As String) As Comprobante
            Using reader As New StringReader(Xml)
                Return CType(Serializer.Deserialize(reader), Comprobante)
            End Using
        End Function
    End Class
End Namespace
