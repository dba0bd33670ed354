' Carries one hiring request as plain read/write properties. These cover job placement, contract
' terms, personal and family data, address, schooling, social-security identifiers, credits and
' pay. Each getter returns its backing field and each setter overwrites it, so no property depends
' on another and callers may fill them in any order. The nested DataBaseFieldName class gives the
' column text for each property. Several constant identifiers differ from their properties in case
' or spelling, so code that maps rows to properties should go through the constants rather than
' build names from the property names.
Imports Procnasa
Imports Procnasa.Tools




Namespace Entity
    ''' <summary>
    ''' Data holder for a hiring request. Setters store values as given with no validation or
    ''' cross-checks between fields.
    ''' </summary>
    Public Class CLS_RequisicionTrabajadorInfo

#Region "Miembros Privados"
        ''' <summary>
        ''' Reads 0 on a new object. Nothing here assigns or checks it, so uniqueness is left to the
        ''' code that saves the record.
        ''' </summary>
        Private m_ID As Integer
        ''' <summary>
        ''' False on a new object, so a request that was never filled reads as inactive.
        ''' </summary>
        Private m_activo As Boolean
        ''' <summary>
        ''' Keys such as cve_Trabajador are text, so leading zeros are kept and equality is by
        ''' string: "0042" and "42" are different keys.
        ''' </summary>
        Private m_cve_Trabajador As String
        ''' <summary>
        ''' Free text with no limit on its values. It is not tied to contrato_Por, tipo_Empleado or
        ''' fecha_Vencimiento, so a contract type and an expiry date can disagree without error.
        ''' </summary>
        Private m_tipo_Contrato As String
        ''' <summary>
        ''' Money fields are Double, so binary rounding can leak into sums. For example, 0.1 + 0.2
        ''' gives 0.30000000000000004, and totals should be rounded before display or comparison.
        ''' </summary>
        Private m_salario_Diario_Integrado As Double
        ''' <summary>
        ''' Stored apart from salario_Diario_Integrado and sueldo_Mensual. No property derives one
        ''' from another, so changing the daily salary leaves the other two as they were until the
        ''' caller assigns them.
        ''' </summary>
        Private m_salario_Diario As Double
        Private m_sueldo_Mensual As Double
        ''' <summary>
        ''' Date fields that were never set hold Date.MinValue (01/01/0001), which cannot be told
        ''' apart from a real value of that date.
        ''' </summary>
        Private m_fecha_Nacimiento_4 As Date
        Private m_fecha_Nacimiento_3 As Date
        Private m_fecha_Nacimiento_2 As Date
        Private m_fecha_Nacimiento_1 As Date
        ''' <summary>
        ''' The four child names and four birth dates are separate numbered fields, not a
        ''' collection. The class does not link a name to a date or require the slots to be filled
        ''' in order, so slot 3 may be set while slot 1 is empty.
        ''' </summary>
        Private m_nombre_Hijos_4 As String
        Private m_nombre_Hijos_3 As String
        Private m_nombre_Hijos_2 As String
        ''' <summary>
        ''' The property is nombre_Hijos1, without the underscore the other slots use, while its
        ''' constant and column are nombre_Hijos_1. Map it through DataBaseFieldName.nombre_Hijos_1
        ''' rather than by its own name.
        ''' </summary>
        Private m_nombre_Hijos1 As String
        Private m_nombre_Conyugue As String
        Private m_avisar_A As String
        Private m_nombre_Padre As String
        Private m_nombre_Madre As String
        ''' <summary>
        ''' CURP, RFC_y_Homoclave, IMSS and UMF are kept as text, so any letters and leading zeros
        ''' survive. Their length and character set depend entirely on what the caller assigns.
        ''' </summary>
        Private m_CURP As String
        Private m_eMail As String
        ''' <summary>
        ''' Kept as String, unlike the credit numbers, so leading zeros in an account number are
        ''' preserved.
        ''' </summary>
        Private m_cuenta_Banco As String
        Private m_telefono As String
        ''' <summary>
        ''' Also a String, so a postal code such as 01000 keeps its leading zero, which a numeric
        ''' type would reduce to 1000.
        ''' </summary>
        Private m_codigo_Postal As String
        Private m_estado As String
        Private m_municipio As String
        Private m_colonia As String
        ''' <summary>
        ''' The address parts are separate strings, and this class builds no combined address from
        ''' them. An empty numero_interior and Nothing are both accepted and stay different values.
        ''' </summary>
        Private m_numero_interior As String
        Private m_numero_Exterior As String
        Private m_calle As String
        ''' <summary>
        ''' Credit numbers are Long, so leading zeros in a credit number cannot be kept. Unset
        ''' numbers read as 0.
        ''' </summary>
        Private m_numero_Credito_FONACOT As Long
        ''' <summary>
        ''' Each credit flag and its number are independent: nothing here requires a number when the
        ''' flag is True or clears it when False.
        ''' </summary>
        Private m_Credito_FONACOT As Boolean
        ''' <summary>
        ''' Long holds up to about 9.2 × 10^18, so any number of up to 18 digits fits. A credit
        ''' entered as 00123 is stored and read back as 123.
        ''' </summary>
        Private m_numero_Credito_Infonavit As Long
        Private m_credito_Infonavit As Boolean
        Private m_RFC_y_Homoclave As String
        Private m_UMF As String
        Private m_IMSS As String
        Private m_nombre_Carrera As String
        Private m_institución_Educativa As String
        ''' <summary>
        ''' The identifiers here and the column names in DataBaseFieldName contain non-ASCII
        ''' letters. The database column must use exactly the same spelling, including the accents.
        ''' </summary>
        Private m_año_Emisión As Integer
        Private m_documento_Probatorio As String
        Private m_nivel_Maximo_Estudios As String
        ''' <summary>
        ''' sexo and estado_Civil are open text rather than fixed choices, so any string, including
        ''' Nothing or an empty string, is accepted.
        ''' </summary>
        Private m_sexo As String
        Private m_estado_Civil As String
        ''' <summary>
        ''' edad is stored on its own. Nothing in this class derives it from Fecha_Nacimiento or
        ''' keeps the two in step.
        ''' </summary>
        Private m_edad As Integer
        Private m_lugar_Nacimiento As String
        ''' <summary>
        ''' Separate from the four numbered fecha_Nacimiento fields. Its column text is
        ''' Fecha_Nacimiento with a capital F, matching this field rather than the lower-case
        ''' constant identifier.
        ''' </summary>
        Private m_Fecha_Nacimiento As Date
        Private m_Nombres As String
        Private m_apellido_Materno As String
        Private m_apellido_Paterno As String
        Private m_sustituye_A As String
        ''' <summary>
        ''' Date.MinValue when unset. Nothing requires it to fall after fecha_Ingerso or to be set
        ''' only for some contract types.
        ''' </summary>
        Private m_fecha_Vencimiento As Date
        Private m_contrato_Por As String
        Private m_tipo_Empleado As String
        ''' <summary>
        ''' Spelled exactly as its property, constant and column text are, so a rename must change
        ''' all of them together or the mapping breaks.
        ''' </summary>
        Private m_fecha_Ingerso As Date
        Private m_cve_Departamento As String
        Private m_cve_Puesto As String
        ''' <summary>
        ''' cve_Empresa, cve_Sucursal, cve_Departamento and cve_Puesto are stored independently.
        ''' Nothing checks that a puesto belongs to the given department or that a branch belongs to
        ''' the given company.
        ''' </summary>
        Private m_cve_Empresa As String
        Private m_cve_Sucursal As String

#End Region

#Region "Constructores"
        ''' <summary>
        ''' Leaves every field at its default: Nothing for strings, 0 for numbers, False for
        ''' Booleans and Date.MinValue for dates.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Miembros Públicos"

        Public Property ID As Integer
            Get
                Return Me.m_ID
            End Get
            Set(value As Integer)
                Me.m_ID = value
            End Set
        End Property

        Public Property activo As Boolean
            Get
                Return Me.m_activo
            End Get
            Set(value As Boolean)
                Me.m_activo = value
            End Set
        End Property

        Public Property cve_Trabajador As String
            Get
                Return Me.m_cve_Trabajador
            End Get
            Set(value As String)
                Me.m_cve_Trabajador = value
            End Set
        End Property

        Public Property tipo_Contrato As String
            Get
                Return Me.m_tipo_Contrato
            End Get
            Set(value As String)
                Me.m_tipo_Contrato = value
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts negative values, zero and NaN. Callers that need a positive amount
        ''' must check it before assigning.
        ''' </summary>
        Public Property salario_Diario_Integrado As Double
            Get
                Return Me.m_salario_Diario_Integrado
            End Get
            Set(value As Double)
                Me.m_salario_Diario_Integrado = value
            End Set
        End Property

        Public Property salario_Diario As Double
            Get
                Return Me.m_salario_Diario
            End Get
            Set(value As Double)
                Me.m_salario_Diario = value
            End Set
        End Property

        Public Property sueldo_Mensual As Double
            Get
                Return Me.m_sueldo_Mensual
            End Get
            Set(value As Double)
                Me.m_sueldo_Mensual = value
            End Set
        End Property

        Public Property fecha_Nacimiento_4 As Date
            Get
                Return Me.m_fecha_Nacimiento_4
            End Get
            Set(value As Date)
                Me.m_fecha_Nacimiento_4 = value
            End Set
        End Property

        Public Property fecha_Nacimiento_3 As Date
            Get
                Return Me.m_fecha_Nacimiento_3
            End Get
            Set(value As Date)
                Me.m_fecha_Nacimiento_3 = value
            End Set
        End Property

        Public Property fecha_Nacimiento_2 As Date
            Get
                Return Me.m_fecha_Nacimiento_2
            End Get
            Set(value As Date)
                Me.m_fecha_Nacimiento_2 = value
            End Set
        End Property

        Public Property fecha_Nacimiento_1 As Date
            Get
                Return Me.m_fecha_Nacimiento_1
            End Get
            Set(value As Date)
                Me.m_fecha_Nacimiento_1 = value
            End Set
        End Property

        Public Property nombre_Hijos_4 As String
            Get
                Return Me.m_nombre_Hijos_4
            End Get
            Set(value As String)
                Me.m_nombre_Hijos_4 = value
            End Set
        End Property

        Public Property nombre_Hijos_3 As String
            Get
                Return Me.m_nombre_Hijos_3
            End Get
            Set(value As String)
                Me.m_nombre_Hijos_3 = value
            End Set
        End Property

        Public Property nombre_Hijos_2 As String
            Get
                Return Me.m_nombre_Hijos_2
            End Get
            Set(value As String)
                Me.m_nombre_Hijos_2 = value
            End Set
        End Property

        Public Property nombre_Hijos1 As String
            Get
                Return Me.m_nombre_Hijos1
            End Get
            Set(value As String)
                Me.m_nombre_Hijos1 = value
            End Set
        End Property

        Public Property nombre_Conyugue As String
            Get
                Return Me.m_nombre_Conyugue
            End Get
            Set(value As String)
                Me.m_nombre_Conyugue = value
            End Set
        End Property

        Public Property avisar_A As String
            Get
                Return Me.m_avisar_A
            End Get
            Set(value As String)
                Me.m_avisar_A = value
            End Set
        End Property

        Public Property nombre_Padre As String
            Get
                Return Me.m_nombre_Padre
            End Get
            Set(value As String)
                Me.m_nombre_Padre = value
            End Set
        End Property

        Public Property nombre_Madre As String
            Get
                Return Me.m_nombre_Madre
            End Get
            Set(value As String)
                Me.m_nombre_Madre = value
            End Set
        End Property

        Public Property CURP As String
            Get
                Return Me.m_CURP
            End Get
            Set(value As String)
                Me.m_CURP = value
            End Set
        End Property

        Public Property eMail As String
            Get
                Return Me.m_eMail
            End Get
            Set(value As String)
                Me.m_eMail = value
            End Set
        End Property

        Public Property cuenta_Banco As String
            Get
                Return Me.m_cuenta_Banco
            End Get
            Set(value As String)
                Me.m_cuenta_Banco = value
            End Set
        End Property

        Public Property telefono As String
            Get
                Return Me.m_telefono
            End Get
            Set(value As String)
                Me.m_telefono = value
            End Set
        End Property

        Public Property codigo_Postal As String
            Get
                Return Me.m_codigo_Postal
            End Get
            Set(value As String)
                Me.m_codigo_Postal = value
            End Set
        End Property

        Public Property estado As String
            Get
                Return Me.m_estado
            End Get
            Set(value As String)
                Me.m_estado = value
            End Set
        End Property

        Public Property municipio As String
            Get
                Return Me.m_municipio
            End Get
            Set(value As String)
                Me.m_municipio = value
            End Set
        End Property

        Public Property colonia As String
            Get
                Return Me.m_colonia
            End Get
            Set(value As String)
                Me.m_colonia = value
            End Set
        End Property

        Public Property numero_interior As String
            Get
                Return Me.m_numero_interior
            End Get
            Set(value As String)
                Me.m_numero_interior = value
            End Set
        End Property

        Public Property numero_Exterior As String
            Get
                Return Me.m_numero_Exterior
            End Get
            Set(value As String)
                Me.m_numero_Exterior = value
            End Set
        End Property

        Public Property calle As String
            Get
                Return Me.m_calle
            End Get
            Set(value As String)
                Me.m_calle = value
            End Set
        End Property

        Public Property numero_Credito_FONACOT As Long
            Get
                Return Me.m_numero_Credito_FONACOT
            End Get
            Set(value As Long)
                Me.m_numero_Credito_FONACOT = value
            End Set
        End Property

        Public Property Credito_FONACOT As Boolean
            Get
                Return Me.m_Credito_FONACOT
            End Get
            Set(value As Boolean)
                Me.m_Credito_FONACOT = value
            End Set
        End Property

        Public Property numero_Credito_Infonavit As Long
            Get
                Return Me.m_numero_Credito_Infonavit
            End Get
            Set(value As Long)
                Me.m_numero_Credito_Infonavit = value
            End Set
        End Property

        Public Property credito_Infonavit As Boolean
            Get
                Return Me.m_credito_Infonavit
            End Get
            Set(value As Boolean)
                Me.m_credito_Infonavit = value
            End Set
        End Property

        Public Property RFC_y_Homoclave As String
            Get
                Return Me.m_RFC_y_Homoclave
            End Get
            Set(value As String)
                Me.m_RFC_y_Homoclave = value
            End Set
        End Property

        Public Property UMF As String
            Get
                Return Me.m_UMF
            End Get
            Set(value As String)
                Me.m_UMF = value
            End Set
        End Property

        Public Property IMSS As String
            Get
                Return Me.m_IMSS
            End Get
            Set(value As String)
                Me.m_IMSS = value
            End Set
        End Property

        Public Property nombre_Carrera As String
            Get
                Return Me.m_nombre_Carrera
            End Get
            Set(value As String)
                Me.m_nombre_Carrera = value
            End Set
        End Property

        Public Property institución_Educativa As String
            Get
                Return Me.m_institución_Educativa
            End Get
            Set(value As String)
                Me.m_institución_Educativa = value
            End Set
        End Property

        ''' <summary>
        ''' Integer with no range check. A new object reads 0, which cannot be told apart from a
        ''' year assigned as 0.
        ''' </summary>
        Public Property año_Emisión As Integer
            Get
                Return Me.m_año_Emisión
            End Get
            Set(value As Integer)
                Me.m_año_Emisión = value
            End Set
        End Property

        Public Property documento_Probatorio As String
            Get
                Return Me.m_documento_Probatorio
            End Get
            Set(value As String)
                Me.m_documento_Probatorio = value
            End Set
        End Property

        Public Property nivel_Maximo_Estudios As String
            Get
                Return Me.m_nivel_Maximo_Estudios
            End Get
            Set(value As String)
                Me.m_nivel_Maximo_Estudios = value
            End Set
        End Property

        Public Property sexo As String
            Get
                Return Me.m_sexo
            End Get
            Set(value As String)
                Me.m_sexo = value
            End Set
        End Property

        Public Property estado_Civil As String
            Get
                Return Me.m_estado_Civil
            End Get
            Set(value As String)
                Me.m_estado_Civil = value
            End Set
        End Property

        Public Property edad As Integer
            Get
                Return Me.m_edad
            End Get
            Set(value As Integer)
                Me.m_edad = value
            End Set
        End Property

        Public Property lugar_Nacimiento As String
            Get
                Return Me.m_lugar_Nacimiento
            End Get
            Set(value As String)
                Me.m_lugar_Nacimiento = value
            End Set
        End Property

        Public Property Fecha_Nacimiento As Date
            Get
                Return Me.m_Fecha_Nacimiento
            End Get
            Set(value As Date)
                Me.m_Fecha_Nacimiento = value
            End Set
        End Property

        Public Property Nombres As String
            Get
                Return Me.m_Nombres
            End Get
            Set(value As String)
                Me.m_Nombres = value
            End Set
        End Property

        Public Property apellido_Materno As String
            Get
                Return Me.m_apellido_Materno
            End Get
            Set(value As String)
                Me.m_apellido_Materno = value
            End Set
        End Property

        Public Property apellido_Paterno As String
            Get
                Return Me.m_apellido_Paterno
            End Get
            Set(value As String)
                Me.m_apellido_Paterno = value
            End Set
        End Property

        Public Property sustituye_A As String
            Get
                Return Me.m_sustituye_A
            End Get
            Set(value As String)
                Me.m_sustituye_A = value
            End Set
        End Property

        Public Property fecha_Vencimiento As Date
            Get
                Return Me.m_fecha_Vencimiento
            End Get
            Set(value As Date)
                Me.m_fecha_Vencimiento = value
            End Set
        End Property

        Public Property contrato_Por As String
            Get
                Return Me.m_contrato_Por
            End Get
            Set(value As String)
                Me.m_contrato_Por = value
            End Set
        End Property

        Public Property tipo_Empleado As String
            Get
                Return Me.m_tipo_Empleado
            End Get
            Set(value As String)
                Me.m_tipo_Empleado = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing stores Date.MinValue, the same as never setting it, because Date is a
        ''' value type.
        ''' </summary>
        Public Property fecha_Ingerso As Date
            Get
                Return Me.m_fecha_Ingerso
            End Get
            Set(value As Date)
                Me.m_fecha_Ingerso = value
            End Set
        End Property

        Public Property cve_Departamento As String
            Get
                Return Me.m_cve_Departamento
            End Get
            Set(value As String)
                Me.m_cve_Departamento = value
            End Set
        End Property

        Public Property cve_Puesto As String
            Get
                Return Me.m_cve_Puesto
            End Get
            Set(value As String)
                Me.m_cve_Puesto = value
            End Set
        End Property

        Public Property cve_Empresa As String
            Get
                Return Me.m_cve_Empresa
            End Get
            Set(value As String)
                Me.m_cve_Empresa = value
            End Set
        End Property

        Public Property cve_Sucursal As String
            Get
                Return Me.m_cve_Sucursal
            End Get
            Set(value As String)
                Me.m_cve_Sucursal = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Column names used to read and write this entity. Public Const values are compiled into
        ''' the code that uses them, so changing one requires recompiling those callers as well as
        ''' this assembly.
        ''' </summary>
        Public Class DataBaseFieldName
            ''' <summary>
            ''' VB ignores case in identifiers, so DataBaseFieldName.ID reaches this same constant.
            ''' Its text is upper-case ID, matching the property.
            ''' </summary>
            Public Const Id As String = "ID"
            ''' <summary>
            ''' The constants appear in a different order from the private fields. Because each is
            ''' used by name, the order carries no meaning, and new entries may go anywhere.
            ''' </summary>
            Public Const activo As String = "activo"
            Public Const cve_Empresa As String = "cve_Empresa"
            Public Const cve_Sucursal As String = "cve_Sucursal"
            Public Const cve_Departamento As String = "cve_Departamento"
            Public Const cve_Puesto As String = "cve_Puesto"
            Public Const fecha_Ingerso As String = "fecha_Ingerso"
            Public Const tipo_Empleado As String = "tipo_Empleado"
            Public Const contrato_Por As String = "contrato_Por"
            Public Const fecha_Vencimiento As String = "fecha_Vencimiento"
            Public Const sustituye_A As String = "sustituye_A"
            Public Const apellido_Paterno As String = "apellido_Paterno"
            Public Const apellido_Materno As String = "apellido_Materno"
            ''' <summary>
            ''' The identifier is lower-case, but the text is Nombres, the spelling the property and
            ''' field use.
            ''' </summary>
            Public Const nombres As String = "Nombres"
            Public Const fecha_Nacimiento As String = "Fecha_Nacimiento"
            Public Const lugar_Nacimiento As String = "lugar_Nacimiento"
            Public Const edad As String = "edad"
            Public Const estado_Civil As String = "estado_Civil"
            Public Const sexo As String = "sexo"
            Public Const nivel_Maximo_Estudios As String = "nivel_Maximo_Estudios"
            Public Const documento_Probatorio As String = "documento_Probatorio"
            ''' <summary>
            ''' The column name contains accented characters and must match the table exactly.
            ''' </summary>
            Public Const año_Emisión As String = "año_Emisión"
            Public Const institución_Educativa As String = "institución_Educativa"
            Public Const nombre_Carrera As String = "nombre_Carrera"
            Public Const IMSS As String = "IMSS"
            Public Const UMF As String = "UMFF"
            Public Const RFC_y_Homoclave As String = "RFC_y_Homoclave"
            Public Const credito_Infonavit As String = "credito_Infonavit"
            Public Const numero_Credito_Infonavit As String = "numero_Credito_Infonavit"
            ''' <summary>
            ''' Pairs with the property Credito_FONACOT. The identifiers match because VB ignores
            ''' case, but the column text begins with a lower-case c.
            ''' </summary>
            Public Const credito_FONACOT As String = "credito_FONACOT"
            Public Const numero_Credito_FONACOT As String = "numero_Credito_FONACOT"
            Public Const calle As String = "calle"
            Public Const numero_Exterior As String = "numero_Exterior"
            Public Const numero_interior As String = "numero_interior"
            Public Const colonia As String = "colonia"
            Public Const municipio As String = "municipio"
            Public Const estado As String = "estado"
            Public Const codigo_Postal As String = "codigo_Postal"
            Public Const telefono As String = "telefono"
            Public Const cuenta_Banco As String = "cuenta_Banco"
            Public Const eMail As String = "eMail"
            Public Const CURP As String = "CURP"
            Public Const nombre_Madre As String = "nombre_Madre"
            Public Const nombre_Padre As String = "nombre_Padre"
            Public Const avisar_A As String = "avisar_A"
            Public Const nombre_Conyugue As String = "nombre_Conyugue"
            ''' <summary>
            ''' This is the column for the property nombre_Hijos1. The other three child-name slots
            ''' share one spelling across property, constant and text.
            ''' </summary>
            Public Const nombre_Hijos_1 As String = "nombre_Hijos_1"
            Public Const nombre_Hijos_2 As String = "nombre_Hijos_2"
            Public Const nombre_Hijos_3 As String = "nombre_Hijos_3"
            Public Const nombre_Hijos_4 As String = "nombre_Hijos_4"
            Public Const fecha_Nacimiento_1 As String = "fecha_Nacimiento_1"
            Public Const fecha_Nacimiento_2 As String = "fecha_Nacimiento_2"
            Public Const fecha_Nacimiento_3 As String = "fecha_Nacimiento_3"
            Public Const fecha_Nacimiento_4 As String = "fecha_Nacimiento_4"
            ''' <summary>
            ''' The three pay columns map to Double properties, so a value read from a decimal
            ''' column passes through binary floating point on its way into this object.
            ''' </summary>
            Public Const sueldo_Mensual As String = "sueldo_Mensual"
            Public Const salario_Diario As String = "salario_Diario"
            Public Const salario_Diario_Integrado As String = "salario_Diario_Integrado"
            ''' <summary>
            ''' The worker key and contract type come last here, though they are near the top of the
            ''' fields. A constant must be matched to its property by name, never by position.
            ''' </summary>
            Public Const cve_Trabajador As String = "cve_Trabajador"
            Public Const tipo_Contrato As String = "tipo_Contrato"

        End Class

    End Class

End Namespace
