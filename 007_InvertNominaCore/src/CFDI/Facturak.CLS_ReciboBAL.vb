' Pulls the payroll complements out of an already deserialized version 3.3 receipt. Each raw
' complement element with the nomina12 name and namespace goes to a shared XmlSerializer and
' becomes a NominaEntity, and every other complement is skipped.
Imports System.Xml
Imports System.Xml.Serialization
Imports CFDLib.Entities.Complementos.Nomina12
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_3

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.Business
    ''' <summary>The payroll receipts of a CFDI.</summary>
    Public Class CLS_ReciboBAL
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(NominaEntity))

        ''' <summary>The payroll complements (nomina12) of a version 3.3 receipt, in document order.</summary>
        Public Function CreateNomina12Object3_3_List(ByVal Document As DataSet, ByVal Comprobante As Comprobante) As List(Of NominaEntity)
            Dim list As New List(Of NominaEntity)
            ' No complement or no child elements gives an empty list, never Nothing.
            If Comprobante.Complemento Is Nothing OrElse Comprobante.Complemento.Any Is Nothing Then Return list
            For Each element As XmlElement In Comprobante.Complemento.Any
                If element.LocalName = "Nomina" AndAlso element.NamespaceURI = NominaEntity.Namespace Then
                    list.Add(CType(Serializer.Deserialize(New XmlNodeReader(element)), NominaEntity))
                End If
            Next
            Return list
        End Function
    End Class
End Namespace
