' Holds one severance request header as plain fields behind read/write properties, plus a
' reference to a list of its concept lines. Each getter returns its backing field and each setter
' overwrites it, with no conversion, check or side effect. Callers may therefore fill an instance
' in any order and read back exactly what they stored. No property depends on another, so related
' figures such as the salaries, factor and dates must be kept consistent by the code that assigns
' them. The nested DataBaseFieldName class supplies the column-name text that data-access code can
' use to move values between rows and these properties.
Imports Procnasa
Imports Procnasa.Tools




Namespace Entity
    ''' <summary>
    ''' Data holder for a severance request header. Its concept lines are carried in
    ''' zReqResFiniquito.
    ''' </summary>
    Public Class CLS_RequisicionFiniquitoInfo

#Region "Miembros Privados"
        ''' <summary>
        ''' Not created by the constructor. The list is Nothing until a caller assigns one, so check
        ''' or assign it before calling Add.
        ''' </summary>
        Private m_zReqResFiniquito As List(Of CLS_RequisicionResFiniquitoInfo)
        ''' <summary>
        ''' Reads 0 on a new instance until assigned. Nothing here generates or checks it, so
        ''' keeping it unique is up to whatever loads or saves the record.
        ''' </summary>
        Private m_ID As Integer
        ''' <summary>
        ''' The CLAVE_ fields hold keys as text, so leading zeros and padding are kept. Equality
        ''' between two keys is a string comparison, where "07" and "7" differ.
        ''' </summary>
        Private m_CLAVE_TRABAJADOR As String
        Private m_NOMBRE As String
        ''' <summary>
        ''' Stored without trimming, case change or format check, so any normalisation must happen
        ''' before assignment.
        ''' </summary>
        Private m_RFC As String
        Private m_CLAVE_COMPANIA As String
        Private m_CLAVE_SUCURSAL As String
        Private m_CLAVE_CENTRO As String
        Private m_CLAVE_DEPTO As String
        Private m_CLAVE_PUESTO As String
        ''' <summary>
        ''' Kept beside FACTOR_INTEGRACION but not linked to it, so setting one leaves the other
        ''' untouched.
        ''' </summary>
        Private m_TIPO_FACTOR As String
        ''' <summary>
        ''' FACTOR_INTEGRACION, salaries and amounts are Double, so sums may carry binary rounding
        ''' residue. Round them before storing or comparing.
        ''' </summary>
        Private m_FACTOR_INTEGRACION As Double
        Private m_SALARIO_DIARIO As Double
        ''' <summary>
        ''' Stored apart from SALARIO_DIARIO and FACTOR_INTEGRACION, and nothing here multiplies or
        ''' otherwise relates them. Changing the daily salary or the factor therefore does not
        ''' update this value; the caller must assign it again.
        ''' </summary>
        Private m_SALARIO_INTEGRADO As Double
        Private m_PERCEPCION_MES As Double
        ''' <summary>
        ''' A separate amount from PERCEPCION_MES. No net figure is derived from the two in this
        ''' class.
        ''' </summary>
        Private m_ISPT_MES As Double
        ''' <summary>
        ''' Unset dates read as Date.MinValue, so a missing FECHA_BAJA or FECHA_APLICACION is not
        ''' Nothing.
        ''' </summary>
        Private m_FECHA_INGRESO As Date
        ''' <summary>
        ''' No order is enforced among FECHA_INGRESO, FECHA_BAJA and FECHA_APLICACION, so a
        ''' FECHA_BAJA earlier than FECHA_INGRESO is stored as given.
        ''' </summary>
        Private m_FECHA_BAJA As Date
        Private m_FECHA_APLICACION As Date
        Private m_CLAVE_FINIQUITO As String
        Private m_CLAVE_CAUSA As String
        ''' <summary>
        ''' Reads 0 when unset, so an unassigned CHEQUE and a real zero amount cannot be told apart
        ''' here.
        ''' </summary>
        Private m_CHEQUE As Double
        ''' <summary>
        ''' CONSIDERA_NOMINA and ACTIVO are Boolean, while LIQUIDA_SALDOS, CALCULADO and
        ''' HISTORIAL_VIG are free text. This class does not limit which strings those three may
        ''' hold.
        ''' </summary>
        Private m_CONSIDERA_NOMINA As Boolean
        Private m_ACTIVO As Boolean
        Private m_LIQUIDA_SALDOS As String
        Private m_CALCULADO As String
        Private m_HISTORIAL_VIG As String
        ''' <summary>
        ''' OPERACION and MODO are plain text that is Nothing until set. This class passes them
        ''' through unchanged, so any meaning they carry comes only from the callers that set and
        ''' read them.
        ''' </summary>
        Private m_OPERACION As String
        Private m_MODO As String
        ''' <summary>
        ''' Unrelated to SALARIO_DIARIO or SALARIO_INTEGRADO inside this class, and reads 0 on a new
        ''' instance.
        ''' </summary>
        Private m_SUELDO_VAR As Double

#End Region

#Region "Constructores"
        ''' <summary>
        ''' All fields, including the list, keep their defaults until set.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Miembros Públicos"

        ''' <summary>
        ''' Setting this replaces the whole list reference. The caller's list is shared with this
        ''' object, not copied, so later changes by either side are seen by both.
        ''' </summary>
        Public Property zReqResFiniquito As List(Of CLS_RequisicionResFiniquitoInfo)
            Get
                ' Returns the stored reference itself. It gives Nothing if no list was ever
                ' assigned, and anything a caller adds to or removes from the returned list
                ' changes this object's lines.
                Return Me.m_zReqResFiniquito
            End Get
            Set(value As List(Of CLS_RequisicionResFiniquitoInfo))
                Me.m_zReqResFiniquito = value
            End Set
        End Property

        Public Property ID As Integer
            Get
                Return Me.m_ID
            End Get
            Set(value As Integer)
                Me.m_ID = value
            End Set
        End Property

        Public Property CLAVE_TRABAJADOR As String
            Get
                Return Me.m_CLAVE_TRABAJADOR
            End Get
            Set(value As String)
                Me.m_CLAVE_TRABAJADOR = value
            End Set
        End Property

        Public Property NOMBRE As String
            Get
                Return Me.m_NOMBRE
            End Get
            Set(value As String)
                Me.m_NOMBRE = value
            End Set
        End Property

        Public Property RFC As String
            Get
                Return Me.m_RFC
            End Get
            Set(value As String)
                Me.m_RFC = value
            End Set
        End Property

        Public Property CLAVE_COMPANIA As String
            Get
                Return Me.m_CLAVE_COMPANIA
            End Get
            Set(value As String)
                Me.m_CLAVE_COMPANIA = value
            End Set
        End Property

        Public Property CLAVE_SUCURSAL As String
            Get
                Return Me.m_CLAVE_SUCURSAL
            End Get
            Set(value As String)
                Me.m_CLAVE_SUCURSAL = value
            End Set
        End Property

        Public Property CLAVE_CENTRO As String
            Get
                Return Me.m_CLAVE_CENTRO
            End Get
            Set(value As String)
                Me.m_CLAVE_CENTRO = value
            End Set
        End Property

        Public Property CLAVE_DEPTO As String
            Get
                Return Me.m_CLAVE_DEPTO
            End Get
            Set(value As String)
                Me.m_CLAVE_DEPTO = value
            End Set
        End Property

        Public Property CLAVE_PUESTO As String
            Get
                Return Me.m_CLAVE_PUESTO
            End Get
            Set(value As String)
                Me.m_CLAVE_PUESTO = value
            End Set
        End Property

        Public Property TIPO_FACTOR As String
            Get
                Return Me.m_TIPO_FACTOR
            End Get
            Set(value As String)
                Me.m_TIPO_FACTOR = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts any Double, including 0, negative values and NaN, without complaint.
        ''' </summary>
        Public Property FACTOR_INTEGRACION As Double
            Get
                Return Me.m_FACTOR_INTEGRACION
            End Get
            Set(value As Double)
                Me.m_FACTOR_INTEGRACION = value
            End Set
        End Property

        Public Property SALARIO_DIARIO As Double
            Get
                Return Me.m_SALARIO_DIARIO
            End Get
            Set(value As Double)
                Me.m_SALARIO_DIARIO = value
            End Set
        End Property

        Public Property SALARIO_INTEGRADO As Double
            Get
                Return Me.m_SALARIO_INTEGRADO
            End Get
            Set(value As Double)
                Me.m_SALARIO_INTEGRADO = value
            End Set
        End Property

        Public Property PERCEPCION_MES As Double
            Get
                Return Me.m_PERCEPCION_MES
            End Get
            Set(value As Double)
                Me.m_PERCEPCION_MES = value
            End Set
        End Property

        Public Property ISPT_MES As Double
            Get
                Return Me.m_ISPT_MES
            End Get
            Set(value As Double)
                Me.m_ISPT_MES = value
            End Set
        End Property

        Public Property FECHA_INGRESO As Date
            Get
                Return Me.m_FECHA_INGRESO
            End Get
            Set(value As Date)
                Me.m_FECHA_INGRESO = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing here stores Date.MinValue, the same value a never-set date holds,
        ''' because Date is a value type.
        ''' </summary>
        Public Property FECHA_BAJA As Date
            Get
                Return Me.m_FECHA_BAJA
            End Get
            Set(value As Date)
                Me.m_FECHA_BAJA = value
            End Set
        End Property

        Public Property FECHA_APLICACION As Date
            Get
                Return Me.m_FECHA_APLICACION
            End Get
            Set(value As Date)
                Me.m_FECHA_APLICACION = value
            End Set
        End Property

        Public Property CLAVE_FINIQUITO As String
            Get
                Return Me.m_CLAVE_FINIQUITO
            End Get
            Set(value As String)
                Me.m_CLAVE_FINIQUITO = value
            End Set
        End Property

        Public Property CLAVE_CAUSA As String
            Get
                Return Me.m_CLAVE_CAUSA
            End Get
            Set(value As String)
                Me.m_CLAVE_CAUSA = value
            End Set
        End Property

        Public Property CHEQUE As Double
            Get
                Return Me.m_CHEQUE
            End Get
            Set(value As Double)
                Me.m_CHEQUE = value
            End Set
        End Property

        ''' <summary>
        ''' Reads False until set, so an instance that was never filled behaves as if the flag had
        ''' been turned off on purpose. The same holds for ACTIVO.
        ''' </summary>
        Public Property CONSIDERA_NOMINA As Boolean
            Get
                Return Me.m_CONSIDERA_NOMINA
            End Get
            Set(value As Boolean)
                Me.m_CONSIDERA_NOMINA = value
            End Set
        End Property

        Public Property ACTIVO As Boolean
            Get
                Return Me.m_ACTIVO
            End Get
            Set(value As Boolean)
                Me.m_ACTIVO = value
            End Set
        End Property

        Public Property LIQUIDA_SALDOS As String
            Get
                Return Me.m_LIQUIDA_SALDOS
            End Get
            Set(value As String)
                Me.m_LIQUIDA_SALDOS = value
            End Set
        End Property

        Public Property CALCULADO As String
            Get
                Return Me.m_CALCULADO
            End Get
            Set(value As String)
                Me.m_CALCULADO = value
            End Set
        End Property

        Public Property HISTORIAL_VIG As String
            Get
                Return Me.m_HISTORIAL_VIG
            End Get
            Set(value As String)
                Me.m_HISTORIAL_VIG = value
            End Set
        End Property

        Public Property OPERACION As String
            Get
                Return Me.m_OPERACION
            End Get
            Set(value As String)
                Me.m_OPERACION = value
            End Set
        End Property

        Public Property MODO As String
            Get
                Return Me.m_MODO
            End Get
            Set(value As String)
                Me.m_MODO = value
            End Set
        End Property

        Public Property SUELDO_VAR As Double
            Get
                Return Me.m_SUELDO_VAR
            End Get
            Set(value As Double)
                Me.m_SUELDO_VAR = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Column names for this entity. Each constant's text equals its property name. As
        ''' compile-time constants they are inlined into callers, so a rename needs those callers
        ''' rebuilt.
        ''' </summary>
        Public Class DataBaseFieldName
            ''' <summary>
            ''' There is no constant for zReqResFiniquito, so the concept list is not among these
            ''' columns and is filled separately from the fields mapped here.
            ''' </summary>
            Public Const ID As String = "ID"
            Public Const CLAVE_TRABAJADOR As String = "CLAVE_TRABAJADOR"
            Public Const NOMBRE As String = "NOMBRE"
            Public Const RFC As String = "RFC"
            Public Const CLAVE_COMPANIA As String = "CLAVE_COMPANIA"
            Public Const CLAVE_SUCURSAL As String = "CLAVE_SUCURSAL"
            Public Const CLAVE_CENTRO As String = "CLAVE_CENTRO"
            Public Const CLAVE_DEPTO As String = "CLAVE_DEPTO"
            Public Const CLAVE_PUESTO As String = "CLAVE_PUESTO"
            Public Const TIPO_FACTOR As String = "TIPO_FACTOR"
            Public Const FACTOR_INTEGRACION As String = "FACTOR_INTEGRACION"
            Public Const SALARIO_DIARIO As String = "SALARIO_DIARIO"
            Public Const SALARIO_INTEGRADO As String = "SALARIO_INTEGRADO"
            Public Const PERCEPCION_MES As String = "PERCEPCION_MES"
            Public Const ISPT_MES As String = "ISPT_MES"
            Public Const FECHA_INGRESO As String = "FECHA_INGRESO"
            Public Const FECHA_BAJA As String = "FECHA_BAJA"
            Public Const FECHA_APLICACION As String = "FECHA_APLICACION"
            Public Const CLAVE_FINIQUITO As String = "CLAVE_FINIQUITO"
            Public Const CLAVE_CAUSA As String = "CLAVE_CAUSA"
            Public Const CHEQUE As String = "CHEQUE"
            Public Const CONSIDERA_NOMINA As String = "CONSIDERA_NOMINA"
            Public Const ACTIVO As String = "ACTIVO"
            Public Const LIQUIDA_SALDOS As String = "LIQUIDA_SALDOS"
            Public Const CALCULADO As String = "CALCULADO"
            Public Const HISTORIAL_VIG As String = "HISTORIAL_VIG"
            Public Const OPERACION As String = "OPERACION"
            Public Const MODO As String = "MODO"
            ''' <summary>
            ''' Each constant is referenced by name, so the order of this list carries no meaning.
            ''' </summary>
            Public Const SUELDO_VAR As String = "SUELDO_VAR"

        End Class

    End Class

End Namespace
