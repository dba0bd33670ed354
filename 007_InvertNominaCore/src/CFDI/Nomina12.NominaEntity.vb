' Describes the nomina12 payroll complement as classes for XmlSerializer. NominaEntity holds the
' period dates and totals and nests the employer, worker, perception, deduction, other-payment and
' disability parts. The Namespace constant is shared with CLS_ReciboBAL, which checks element
' namespaces against it before deserializing, so the root mapping and that filter always agree.
Imports System.Xml.Serialization

Namespace Global.CFDLib.Entities.Complementos.Nomina12
    ''' <summary>The payroll complement 1.2 (namespace http://www.sat.gob.mx/nomina12), read with XmlSerializer.</summary>
    <XmlRoot("Nomina", [Namespace]:=NominaEntity.Namespace)>
    Public Class NominaEntity
        ''' <summary>
        ''' Changing this changes both the XmlRoot mapping and the element filter in
        ''' CreateNomina12Object3_3_List.
        ''' </summary>
        Public Const [Namespace] As String = "http://www.sat.gob.mx/nomina12"
        <XmlAttribute> Public Property Version As String
        <XmlAttribute> Public Property TipoNomina As String
        ''' <summary>
        ''' DataType date reads xs:date text such as 2019-01-15; a missing attribute leaves Date's
        ''' default value.
        ''' </summary>
        <XmlAttribute(DataType:="date")> Public Property FechaPago As Date
        <XmlAttribute(DataType:="date")> Public Property FechaInicialPago As Date
        <XmlAttribute(DataType:="date")> Public Property FechaFinalPago As Date
        ''' <summary>
        ''' Decimal, so fractional days such as 15.5 are kept; absent totals read as 0.
        ''' </summary>
        <XmlAttribute> Public Property NumDiasPagados As Decimal
        <XmlAttribute> Public Property TotalPercepciones As Decimal
        <XmlAttribute> Public Property TotalDeducciones As Decimal
        <XmlAttribute> Public Property TotalOtrosPagos As Decimal
        Public Property Emisor As EmisorEntity
        Public Property Receptor As ReceptorEntity
        Public Property Percepciones As PercepcionesEntity
        Public Property Deducciones As DeduccionesEntity
        ''' <summary>
        ''' Wrapped list: an OtrosPagos element holding OtroPago children, unlike Percepcion and
        ''' Deduccion, which repeat directly inside their parent.
        ''' </summary>
        <XmlArrayItem("OtroPago")> Public Property OtrosPagos As List(Of OtroPagoEntity)
        <XmlArrayItem("Incapacidad")> Public Property Incapacidades As List(Of IncapacidadEntity)
    End Class

    Public Class EmisorEntity
        <XmlAttribute> Public Property RegistroPatronal As String
    End Class

    Public Class ReceptorEntity
        <XmlAttribute> Public Property Curp As String
        <XmlAttribute> Public Property NumSeguridadSocial As String
        <XmlAttribute(DataType:="date")> Public Property FechaInicioRelLaboral As Date
        ''' <summary>
        ''' The attribute name is spelled out with its accent because it must match the document
        ''' exactly; the value is kept as text.
        ''' </summary>
        <XmlAttribute("Antigüedad")> Public Property Antigüedad As String
        <XmlAttribute> Public Property TipoContrato As String
        <XmlAttribute> Public Property Sindicalizado As String
        <XmlAttribute> Public Property TipoJornada As String
        <XmlAttribute> Public Property TipoRegimen As String
        <XmlAttribute> Public Property NumEmpleado As String
        <XmlAttribute> Public Property Departamento As String
        <XmlAttribute> Public Property Puesto As String
        <XmlAttribute> Public Property RiesgoPuesto As String
        <XmlAttribute> Public Property PeriodicidadPago As String
        <XmlAttribute> Public Property Banco As String
        <XmlAttribute> Public Property CuentaBancaria As String
        ''' <summary>
        ''' Salary amounts are parsed invariantly, so "350.25" works but a comma decimal separator
        ''' makes the whole deserialization fail.
        ''' </summary>
        <XmlAttribute> Public Property SalarioBaseCotApor As Decimal
        <XmlAttribute> Public Property SalarioDiarioIntegrado As Decimal
        <XmlAttribute> Public Property ClaveEntFed As String
    End Class

    Public Class PercepcionesEntity
        <XmlAttribute> Public Property TotalSueldos As Decimal
        <XmlAttribute> Public Property TotalGravado As Decimal
        <XmlAttribute> Public Property TotalExento As Decimal
        ''' <summary>
        ''' Unwrapped list: each Percepcion element sits directly inside Percepciones.
        ''' </summary>
        <XmlElement("Percepcion")> Public Property Percepciones As List(Of PercepcionEntity)
    End Class

    Public Class PercepcionEntity
        <XmlAttribute> Public Property TipoPercepcion As String
        <XmlAttribute> Public Property Clave As String
        <XmlAttribute> Public Property Concepto As String
        <XmlAttribute> Public Property ImporteGravado As Decimal
        <XmlAttribute> Public Property ImporteExento As Decimal
    End Class

    Public Class DeduccionesEntity
        <XmlAttribute> Public Property TotalOtrasDeducciones As Decimal
        <XmlAttribute> Public Property TotalImpuestosRetenidos As Decimal
        ''' <summary>
        ''' Same unwrapped layout as Percepciones: Deduccion elements repeat directly inside
        ''' Deducciones.
        ''' </summary>
        <XmlElement("Deduccion")> Public Property Deducciones As List(Of DeduccionEntity)
    End Class

    Public Class DeduccionEntity
        <XmlAttribute> Public Property TipoDeduccion As String
        <XmlAttribute> Public Property Clave As String
        <XmlAttribute> Public Property Concepto As String
        <XmlAttribute> Public Property Importe As Decimal
    End Class

    Public Class OtroPagoEntity
        <XmlAttribute> Public Property TipoOtroPago As String
        <XmlAttribute> Public Property Clave As String
        <XmlAttribute> Public Property Concepto As String
        <XmlAttribute> Public Property Importe As Decimal
        Public Property SubsidioAlEmpleo As SubsidioAlEmpleoEntity
    End Class

    Public Class SubsidioAlEmpleoEntity
        <XmlAttribute> Public Property SubsidioCausado As Decimal
    End Class

    Public Class IncapacidadEntity
        ''' <summary>
        ''' Integer, so a fractional or empty DiasIncapacidad makes the deserialization fail.
        ''' </summary>
        <XmlAttribute> Public Property DiasIncapacidad As Integer
        <XmlAttribute> Public Property TipoIncapacidad As String
        <XmlAttribute> Public Property ImporteMonetario As Decimal
    End Class
End Namespace
