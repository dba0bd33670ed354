' Gathers a large set of values that the capture screens exchange, each kept in a private field
' behind a pass-through property, together with four Shared functions that save, check, read and
' delete entries of one catalog through stored procedures. Each function is self-contained: it
' builds a SqlConnection from gCONFIG.CONN_STRING_SIST and sets up a stored-procedure command with
' named parameters. A SqlDataAdapter then runs the command and copies its result into a DataTable,
' and the command, adapter and connection are released in Finally. ValidaExisteUMA is keyed by
' date alone, BorraCatUMA and GetCatUMA by RegID alone, and ActualizaCatUMA takes both plus three
' amounts. No call order is enforced, so a screen that wants to check for an existing entry must
' call ValidaExisteUMA before ActualizaCatUMA itself.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' This partial class only carries values between the capture screens, and every property
    ''' stores whatever it is given without checks. Until a property is set, String properties are
    ''' Nothing, numeric ones are 0 and Boolean ones are False, so screens must not assume an empty
    ''' string. The Shared catalog methods at the end do not read any instance field.
    ''' </summary>
    Private _foto As String

#Region "VARIABLES"

    Private _Usuario As String
    ''' <summary>
    ''' _NumDigitos is an Integer, but its neighbours _RespetaAsig and _CerosIzq are Strings, so
    ''' those two carry flag text exactly as a screen writes it. Nothing here converts that text to
    ''' Boolean, so "1" and "True" are stored as two different values.
    ''' </summary>
    Private _NumDigitos As Integer
    Private _RespetaAsig As String
    Private _CerosIzq As String
    ''' <summary>
    ''' Every Cve field from here down to _CveDivision is a String, which keeps leading zeros and
    ''' letters in a key. No setter trims it, so " 01" and "01" are stored as two different keys and
    ''' compare unequal.
    ''' </summary>
    Private _CveEmpresa As String
    Private _CveRegPatronal As String
    Private _CveSucursal As String
    Private _CveCentroCosto As String
    Private _CveDepartamento As String
    Private _CveDeptoOrigen As String
    Private _CvePuesto As String
    Private _CvePerfil As String
    Private _CveAusentismo As String
    Private _CveMotivo As String
    Private _CveTipoBaja As String
    Private _CveClasificacionBaja As String
    Private _CveLogin As String
    Private _CveMaterial As String
    Private _CveEntidad As String
    Private _CveNivelEsco As String
    Private _CveGradoEsco As String
    Private _CveInstituto As String
    Private _CveGrupo As String
    Private _CveDivision As String
    Private _SubCveEmresa As String
    Private _Descripcion As String
    Private _Actividad As String
    ''' <summary>
    ''' _Rfc and the address fields below are plain strings with no length or format limit applied
    ''' here, so any such limit must come from the screen or from whatever receives the values.
    ''' </summary>
    Private _Rfc As String
    Private _Calle As String
    Private _Colonia As String
    Private _Poblacion As String
    Private _Municipio As String
    Private _Estado As String
    Private _Cp As String
    ''' <summary>
    ''' The three telephone fields are independent slots. Nothing shifts a value from _Telefono2
    ''' into _Telefono1 when the first is empty, so a screen may find a number only in the second or
    ''' third slot.
    ''' </summary>
    Private _Telefono1 As String
    Private _Telefono2 As String
    Private _Telefono3 As String
    ''' <summary>
    ''' _Representante2 and _Ocupacion2 are separate fields, not a list, so setting the second pair
    ''' never changes the first, and there is room for exactly two.
    ''' </summary>
    Private _Representante As String
    Private _Ocupacion As String
    Private _Representante2 As String
    Private _Ocupacion2 As String
    ''' <summary>
    ''' The four registration values from here on are kept as text, so any punctuation or leading
    ''' zeros typed on a screen survive unchanged.
    ''' </summary>
    Private _RegFonacot As String
    Private _RegInfonavit As String
    Private _RegSiem As String
    Private _RegEstatal As String
    Private _Guia As String
    Private _Zona As String
    ''' <summary>
    ''' If _Clase or _Riesgo hold digits, ordering them as text goes character by character, so "10"
    ''' sorts before "9" unless a caller converts them to numbers first.
    ''' </summary>
    Private _Clase As String
    Private _Riesgo As String
    Private _Numero As String
    Private _NomComercial As String
    Private _Gerente As String
    Private _Cuenta As String
    Private _TipoFactor As String
    ''' <summary>
    ''' _SueldoBase and _Plazas are Strings, so this class does no arithmetic on them. A caller that
    ''' sums or compares them must parse them first, and the result depends on the culture's
    ''' separators. For example, "1,500" reads as 1500 where the comma groups thousands, but as 1.5
    ''' where the comma is the decimal separator.
    ''' </summary>
    Private _SueldoBase As String
    Private _Plazas As String
    Private _Actividad1 As String
    Private _Actividad2 As String
    Private _CveTrabajador As String
    Private _ClaveTurno As String
    Private _ClaveJefe As String

    '----HORARIO-----
    Private _Descanso1 As String
    ''' <summary>
    ''' _Descanso2 is independent of _Descanso1. Nothing stops both from holding the same text, so
    ''' the same value can be stored in each.
    ''' </summary>
    Private _Descanso2 As String


    ''' <summary>
    ''' The Booleans on this line and the next five can only be True or False. An unset flag
    ''' therefore cannot be told apart from one a screen deliberately set to False, so a screen that
    ''' must know whether the user chose a value has to track that itself.
    ''' </summary>
    Private _PermitirChecar As Boolean
    Private _RequiereChecar As Boolean
    Private _HorasExtras As Boolean
    Private _HorarioFlexible As Boolean
    Private _PrimaDominical As Boolean
    Private _FestivosTrabajados As Boolean
    ''' <summary>
    ''' _GoceSueldo, _ModSupervisor and _AplicaRel are Strings, unlike the Booleans just above. Any
    ''' text is accepted, and case and spaces are kept exactly as given.
    ''' </summary>
    Private _GoceSueldo As String
    Private _ModSupervisor As String
    Private _AplicaRel As String
    Private _ClaveAnterior As String
    ''' <summary>
    ''' _CveBanco and _CveBancoBanco are two separate strings. No setter copies one into the other,
    ''' so a screen that fills only one leaves the other as it was.
    ''' </summary>
    Private _CveBanco As String
    Private _CveBancoBanco As String
    Private _NombreBanco As String
    Private _CveSucursalBanco As String
    Private _CveOficinaGestora As String
    Private _NumContratoBanco As String
    Private _NumClienteBanco As String
    ''' <summary>
    ''' _NumCuentaBanco, like the other bank numbers here, is text, which keeps leading zeros; for
    ''' example, "0012" stays "0012" instead of becoming 12.
    ''' </summary>
    Private _NumCuentaBanco As String
    Private _CveProdVales As String
    Private _CveProdNomina As String
    Private _SucursalKit As String
    Private _ReferenciaSAT As String
    ''' <summary>
    ''' _Costo is a binary Double, so decimal fractions are approximate. For example, 0.1 + 0.2
    ''' gives 0.30000000000000004, so an exact equality test against 0.3 fails unless both sides are
    ''' rounded first.
    ''' </summary>
    Private _Costo As Double
    Private _Abreviacion As String
    ''' <summary>
    ''' Nothing here fixes the scale of _Porcentaje, so 15 and 0.15 are both accepted. Applied to
    ''' 200, one gives 3000 and the other 30, so the code that writes this value and the code that
    ''' reads it must use the same convention.
    ''' </summary>
    Private _Porcentaje As Double
    Private _CuotaSindical As Double
    ''' <summary>
    ''' _Rubro is an Integer, so any value a screen parses into it must fit the 32-bit range, up to
    ''' 2,147,483,647. A larger number fails in the caller's conversion before it ever reaches this
    ''' field.
    ''' </summary>
    Private _Rubro As Integer
    Private _DarPreferencia As String
    Private _CveFideicomiso As String
    Private _CveConceptos As String
    Private _CtaConcentradora As String
    Private _CtaIva As String
    ''' <summary>
    ''' _Iva has the same open scale as _Porcentaje, and storing it never touches _CtaIva or
    ''' _CtaConcentradora.
    ''' </summary>
    Private _Iva As Double
    ''' <summary>
    ''' _CveBancoFA, _ContratoFA and _SubContratoFA are three separate strings. None is derived from
    ''' another, so each must be set on its own.
    ''' </summary>
    Private _CveBancoFA As String

    Private _ContratoFA As String
    Private _SubContratoFA As String
    ''' <summary>
    ''' _ReqAcceso and _ReqModificar are stored as text and never checked by this class, so holding
    ''' them here neither grants nor denies anything by itself.
    ''' </summary>
    Private _ReqAcceso As String
    Private _ReqModificar As String
    Private _NombreCorto As String
    Private _Prefijo As String
    Private _ReplicaCat As String
    Private _FactorSD As String
    Private _TurnoActual As String
    ''' <summary>
    ''' _AplicaCC, _AplicaDiaSig and _AplicaFinSem are three separate flags. Setting one never
    ''' clears the others, so all three can be True at once.
    ''' </summary>
    Private _AplicaCC As Boolean
    Private _AplicaDiaSig As Boolean
    Private _AplicaFinSem As Boolean

    ''' <summary>
    ''' These are seven independent flags, from LunCC to DomCC. Nothing here requires any of them to
    ''' be set, or ties them to AplicaCC, AplicaDiaSig or AplicaFinSem, so any combination,
    ''' including all False, is accepted.
    ''' </summary>
    Private _LunCC As Boolean
    Private _MarCC As Boolean
    Private _MieCC As Boolean
    Private _JueCC As Boolean
    Private _VieCC As Boolean
    Private _SabCC As Boolean
    Private _DomCC As Boolean

    ''' <summary>
    ''' Both times are held as free text with no format enforced here. A start later than the end,
    ''' or an unparsable value, is stored as given, and validating it is left to the screens.
    ''' </summary>
    Private _HoraInicio As String
    Private _HoraFinal As String

    ''' <summary>
    ''' _ClaveAutomatica only stores the flag; no code in this class generates a key when it is
    ''' True.
    ''' </summary>
    Private _ClaveAutomatica As Boolean
    Private _AplicaVar As String
    Private _AplicaPtu As String
    Private _CveOcupacionSTPS As String
    Private _OrigenRecurso As String

    ''' <summary>
    ''' _Aplica_CRP, _Aplica_PsFiscal and _Aplica_Uma are Strings rather than Booleans, so their
    ''' properties accept any text, including an empty string distinct from Nothing.
    ''' </summary>
    Private _RegimenFiscal As String
    Private _Aplica_CRP As String
    Private _Aplica_PsFiscal As String
    Private _Aplica_Uma As String
    Private _Serie_Timbrado As String
    '-----------------------------

    Private _IdProyRn As Double
    ''' <summary>
    ''' The five Proy_ amounts are independent Doubles. This class does not total them or derive one
    ''' from another, so changing one leaves the rest untouched.
    ''' </summary>
    Private _Proy_Importe As Double
    Private _Proy_Dias As Double
    Private _Proy_Horas As Double
    Private _Proy_Pdom As Double
    Private _Proy_Cextra As Double

    Private _CvePuestoJerarquico As String
    ''' <summary>
    ''' Unlike the String Cve fields, _CveTipo is an Integer, so leading zeros are lost before the
    ''' value arrives; for example, "007" becomes 7 and cannot be told apart from "7".
    ''' </summary>
    Private _CveTipo As Integer

    Private _CveSTPS As String
    Private _Segmento As String
    Private _Aplica_Empleados As String

    'BLQ VALES
    Private _Vales_Frec As Integer
    ''' <summary>
    ''' _Vales_dias, like _Vales_Frec above and _vales_tipo below, accepts 0 or negative numbers,
    ''' because nothing here limits them.
    ''' </summary>
    Private _Vales_dias As Integer
    Private _vales_tipo As Integer
    ''' <summary>
    ''' _vales_importe is the only Double in this group, so it can hold fractions while the three
    ''' Integer values beside it cannot.
    ''' </summary>
    Private _vales_importe As Double

    ''' <summary>
    ''' _Activo is text, not a Boolean, so this class accepts any string in it and never compares it
    ''' to anything.
    ''' </summary>
    Private _Activo As String

    Private _CveCategoriaDepto As String

    Private _AplicaDevISR As String
    Private _AplicaCobroSUBS As String

    ''' <summary>
    ''' _CvePantalla, _DesPantalla and _BlqPantalla are three unrelated strings here. Setting the
    ''' key does not look up or fill in the other two.
    ''' </summary>
    Private _CvePantalla As String
    Private _DesPantalla As String
    Private _BlqPantalla As String
    ''' <summary>
    ''' _IdReciboNet, _IdAuditaNet and _IdGuardata are separate Integers. Nothing here checks that
    ''' an id is positive, so 0 and negative values are stored as given.
    ''' </summary>
    Private _IdReciboNet As Integer
    Private _IdAuditaNet As Integer
    Private _IdGuardata As Integer


    Private _ComMan As Double
    Private _BloqBaja As String

    ''' <summary>
    ''' _Tope_SM is a Double with no bound checked here, so a zero or negative limit is stored as
    ''' given.
    ''' </summary>
    Private _Tope_SM As Double

    Private _CausaIMSS As String
#End Region

#Region "PROPIEDADES"
    ''' <summary>
    ''' AplicaCobroSUBS and AplicaDevISR further down are backed by separate fields, so setting one
    ''' never changes the other.
    ''' </summary>
    Public Property AplicaCobroSUBS As String
        Get
            Return _AplicaCobroSUBS
        End Get
        Set(ByVal value As String)
            _AplicaCobroSUBS = value
        End Set
    End Property
    Public Property CausaIMSS As String
        Get
            Return _CausaIMSS
        End Get
        Set(ByVal value As String)
            _CausaIMSS = value
        End Set
    End Property
    Public Property BloqBaja As String
        Get
            Return _BloqBaja
        End Get
        Set(ByVal value As String)
            _BloqBaja = value
        End Set
    End Property


    Public Property Tope_SM As Double
        Get
            Return _Tope_SM
        End Get
        Set(ByVal value As Double)
            _Tope_SM = value
        End Set
    End Property
    Public Property ComMan As Double
        Get
            Return _ComMan
        End Get
        Set(ByVal value As Double)
            _ComMan = value
        End Set
    End Property
    Public Property IdGuardata As Integer
        Get
            Return _IdGuardata
        End Get
        Set(ByVal value As Integer)
            _IdGuardata = value
        End Set
    End Property
    Public Property IdAuditaNet As Integer
        Get
            Return _IdAuditaNet
        End Get
        Set(ByVal value As Integer)
            _IdAuditaNet = value
        End Set
    End Property
    Public Property IdReciboNet As Integer
        Get
            Return _IdReciboNet
        End Get
        Set(ByVal value As Integer)
            _IdReciboNet = value
        End Set
    End Property

    ''' <summary>
    ''' NumDigitos accepts any Integer, including 0 or a negative number. Nothing here clamps it or
    ''' relates it to CerosIzq.
    ''' </summary>
    Public Property NumDigitos() As Integer
        Get
            Return _NumDigitos
        End Get
        Set(ByVal Value As Integer)
            _NumDigitos = Value
        End Set
    End Property

    Public Property CerosIzq() As String
        Get
            Return _CerosIzq
        End Get
        Set(ByVal Value As String)
            _CerosIzq = Value
        End Set
    End Property
    Public Property RespetaAsig() As String
        Get
            Return _RespetaAsig
        End Get
        Set(ByVal Value As String)
            _RespetaAsig = Value
        End Set
    End Property

    Public Property BlqPantalla As String
        Get
            Return _BlqPantalla
        End Get
        Set(ByVal value As String)
            _BlqPantalla = value
        End Set
    End Property
    Public Property DesPantalla As String
        Get
            Return _DesPantalla
        End Get
        Set(ByVal value As String)
            _DesPantalla = value
        End Set
    End Property

    Public Property CvePantalla As String
        Get
            Return _CvePantalla
        End Get
        Set(ByVal value As String)
            _CvePantalla = value
        End Set
    End Property


    Public Property AplicaDevISR As String
        Get
            Return _AplicaDevISR
        End Get
        Set(ByVal value As String)
            _AplicaDevISR = value
        End Set
    End Property

    Public Property CveCategoriaDepto As String
        Get
            Return _CveCategoriaDepto
        End Get
        Set(ByVal value As String)
            _CveCategoriaDepto = value
        End Set
    End Property

    Public Property Activo As String
        Get
            Return _Activo
        End Get
        Set(ByVal value As String)
            _Activo = value
        End Set
    End Property

    'BLQ VALES
    Public Property Vales_Frec() As Integer
        Get
            Return _Vales_Frec
        End Get
        Set(ByVal value As Integer)
            _Vales_Frec = value
        End Set
    End Property
    Public Property Vales_dias() As Integer
        Get
            Return _Vales_dias
        End Get
        Set(ByVal value As Integer)
            _Vales_dias = value
        End Set
    End Property
    Public Property vales_tipo() As Integer
        Get
            Return _vales_tipo
        End Get
        Set(ByVal value As Integer)
            _vales_tipo = value
        End Set
    End Property
    Public Property vales_importe() As Double
        Get
            Return _vales_importe
        End Get
        Set(ByVal value As Double)
            _vales_importe = value
        End Set
    End Property

    ''' <summary>
    ''' AplicaEmpleados is backed by _Aplica_Empleados. The underscore between the words appears
    ''' only in the field name.
    ''' </summary>
    Public Property AplicaEmpleados() As String
        Get
            Return _Aplica_Empleados
        End Get
        Set(ByVal value As String)
            _Aplica_Empleados = value
        End Set
    End Property
    Public Property Segmento() As String
        Get
            Return _Segmento
        End Get
        Set(ByVal value As String)
            _Segmento = value
        End Set
    End Property
    Public Property CveSTPS() As String
        Get
            Return _CveSTPS
        End Get
        Set(ByVal value As String)
            _CveSTPS = value
        End Set
    End Property

    Public Property Proy_Cextra() As Double
        Get
            Return _Proy_Cextra
        End Get
        Set(ByVal Value As Double)
            _Proy_Cextra = Value
        End Set
    End Property
    Public Property Proy_Pdom() As Double
        Get
            Return _Proy_Pdom
        End Get
        Set(ByVal Value As Double)
            _Proy_Pdom = Value
        End Set
    End Property
    Public Property Proy_Horas() As Double
        Get
            Return _Proy_Horas
        End Get
        Set(ByVal Value As Double)
            _Proy_Horas = Value
        End Set
    End Property
    Public Property Proy_Dias() As Double
        Get
            Return _Proy_Dias
        End Get
        Set(ByVal Value As Double)
            _Proy_Dias = Value
        End Set
    End Property
    Public Property Proy_Importe() As Double
        Get
            Return _Proy_Importe
        End Get
        Set(ByVal Value As Double)
            _Proy_Importe = Value
        End Set
    End Property
    Public Property IdProyRn() As Double
        Get
            Return _IdProyRn
        End Get
        Set(ByVal Value As Double)
            _IdProyRn = Value
        End Set
    End Property

    Public Property Serie_Timbrado() As String
        Get
            Return _Serie_Timbrado
        End Get
        Set(ByVal value As String)
            _Serie_Timbrado = value
        End Set
    End Property
    Public Property Aplica_Uma() As String
        Get
            Return _Aplica_Uma
        End Get
        Set(ByVal value As String)
            _Aplica_Uma = value
        End Set
    End Property

    Public Property Aplica_PsFiscal() As String
        Get
            Return _Aplica_PsFiscal
        End Get
        Set(ByVal value As String)
            _Aplica_PsFiscal = value
        End Set
    End Property

    Public Property Aplica_CRP() As String
        Get
            Return _Aplica_CRP
        End Get
        Set(ByVal value As String)
            _Aplica_CRP = value
        End Set
    End Property


    Public Property RegimenFiscal() As String
        Get
            Return _RegimenFiscal
        End Get
        Set(ByVal Value As String)
            _RegimenFiscal = Value
        End Set
    End Property
    Public Property OrigenRecurso() As String
        Get
            Return _OrigenRecurso
        End Get
        Set(ByVal Value As String)
            _OrigenRecurso = Value
        End Set
    End Property

    Public Property AplicaPtu() As String
        Get
            Return _AplicaPtu
        End Get
        Set(ByVal Value As String)
            _AplicaPtu = Value
        End Set
    End Property

    Public Property AplicaVar() As String
        Get
            Return _AplicaVar
        End Get
        Set(ByVal Value As String)
            _AplicaVar = Value
        End Set
    End Property

    Public Property ClaveAutomatica() As Boolean
        Get
            Return _ClaveAutomatica
        End Get
        Set(ByVal Value As Boolean)
            _ClaveAutomatica = Value
        End Set
    End Property

    Public Property AplicaCC() As Boolean
        Get
            Return _AplicaCC
        End Get
        Set(ByVal Value As Boolean)
            _AplicaCC = Value
        End Set
    End Property
    Public Property AplicaDiaSig() As Boolean
        Get
            Return _AplicaDiaSig
        End Get
        Set(ByVal Value As Boolean)
            _AplicaDiaSig = Value
        End Set
    End Property
    Public Property AplicaFinSem() As Boolean
        Get
            Return _AplicaFinSem
        End Get
        Set(ByVal Value As Boolean)
            _AplicaFinSem = Value
        End Set
    End Property
    'Lun - Dom
    Public Property LunCC() As Boolean
        Get
            Return _LunCC
        End Get
        Set(ByVal Value As Boolean)
            _LunCC = Value
        End Set
    End Property
    Public Property MarCC() As Boolean
        Get
            Return _MarCC
        End Get
        Set(ByVal Value As Boolean)
            _MarCC = Value
        End Set
    End Property
    Public Property MieCC() As Boolean
        Get
            Return _MieCC
        End Get
        Set(ByVal Value As Boolean)
            _MieCC = Value
        End Set
    End Property
    Public Property JueCC() As Boolean
        Get
            Return _JueCC
        End Get
        Set(ByVal Value As Boolean)
            _JueCC = Value
        End Set
    End Property
    Public Property VieCC() As Boolean
        Get
            Return _VieCC
        End Get
        Set(ByVal Value As Boolean)
            _VieCC = Value
        End Set
    End Property
    Public Property SabCC() As Boolean
        Get
            Return _SabCC
        End Get
        Set(ByVal Value As Boolean)
            _SabCC = Value
        End Set
    End Property
    Public Property DomCC() As Boolean
        Get
            Return _DomCC
        End Get
        Set(ByVal Value As Boolean)
            _DomCC = Value
        End Set
    End Property
    'Hora Inicio - Hora Final
    Public Property HoraInicio() As String
        Get
            Return _HoraInicio
        End Get
        Set(ByVal Value As String)
            _HoraInicio = Value
        End Set
    End Property
    Public Property HoraFinal() As String
        Get
            Return _HoraFinal
        End Get
        Set(ByVal Value As String)
            _HoraFinal = Value
        End Set
    End Property

    ''' <summary>
    ''' CveDeptoOrigen is independent of CveDepartamento. Setting either one leaves the other as it
    ''' was, so both can hold the same key.
    ''' </summary>
    Public Property CveDeptoOrigen() As String
        Get
            Return _CveDeptoOrigen
        End Get
        Set(ByVal Value As String)
            _CveDeptoOrigen = Value
        End Set
    End Property

    Public Property CveOcupacionSTPS() As String
        Get
            Return _CveOcupacionSTPS
        End Get
        Set(ByVal Value As String)
            _CveOcupacionSTPS = Value
        End Set
    End Property
    Public Property TurnoActual() As String
        Get
            Return _TurnoActual
        End Get
        Set(ByVal Value As String)
            _TurnoActual = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field _FactorSD is declared As String, so every set turns the Double into text
    ''' and every get parses that text back into a Double. This only compiles with Option Strict
    ''' Off. Both conversions use the current culture's number format, so a culture change between a
    ''' set and a get affects what is read back.
    ''' </summary>
    Public Property FactorSD() As Double
        Get
            Return _FactorSD
        End Get
        Set(ByVal Value As Double)
            _FactorSD = Value
        End Set
    End Property

    Public Property ReplicaCat() As String
        Get
            Return _ReplicaCat
        End Get
        Set(ByVal Value As String)
            _ReplicaCat = Value
        End Set
    End Property

    Public Property Prefijo() As String
        Get
            Return _Prefijo
        End Get
        Set(ByVal Value As String)
            _Prefijo = Value
        End Set
    End Property

    Public Property NombreCorto() As String
        Get
            Return _NombreCorto
        End Get
        Set(ByVal Value As String)
            _NombreCorto = Value
        End Set
    End Property

    Public Property ReqModificar() As String
        Get
            Return _ReqModificar
        End Get
        Set(ByVal Value As String)
            _ReqModificar = Value
        End Set
    End Property

    Public Property ReqAcceso() As String
        Get
            Return _ReqAcceso
        End Get
        Set(ByVal Value As String)
            _ReqAcceso = Value
        End Set
    End Property

    Public Property SubContratoFA() As String
        Get
            Return _SubContratoFA
        End Get
        Set(ByVal Value As String)
            _SubContratoFA = Value
        End Set
    End Property

    Public Property ContratoFA() As String
        Get
            Return _ContratoFA
        End Get
        Set(ByVal Value As String)
            _ContratoFA = Value
        End Set
    End Property

    Public Property CveBancoFA() As String
        Get
            Return _CveBancoFA
        End Get
        Set(ByVal Value As String)
            _CveBancoFA = Value
        End Set
    End Property

    Public Property Iva() As Double
        Get
            Return _Iva
        End Get
        Set(ByVal Value As Double)
            _Iva = Value
        End Set
    End Property

    Public Property CtaIva() As String
        Get
            Return _CtaIva
        End Get
        Set(ByVal Value As String)
            _CtaIva = Value
        End Set
    End Property

    Public Property CtaConcentradora() As String
        Get
            Return _CtaConcentradora
        End Get
        Set(ByVal Value As String)
            _CtaConcentradora = Value
        End Set
    End Property


    Public Property CveConceptos() As String
        Get
            Return _CveConceptos
        End Get
        Set(ByVal Value As String)
            _CveConceptos = Value
        End Set
    End Property
    Public Property DarPreferencia() As String
        Get
            Return _DarPreferencia
        End Get
        Set(ByVal Value As String)
            _DarPreferencia = Value
        End Set
    End Property

    Public Property ReferenciaSAT() As String
        Get
            Return _ReferenciaSAT
        End Get
        Set(ByVal Value As String)
            _ReferenciaSAT = Value
        End Set
    End Property

    Public Property CveDivision() As String
        Get
            Return _CveDivision
        End Get
        Set(ByVal Value As String)
            _CveDivision = Value
        End Set
    End Property

    Public Property CuotaSindical() As Double
        Get
            Return _CuotaSindical
        End Get
        Set(ByVal Value As Double)
            _CuotaSindical = Value
        End Set
    End Property

    Public Property CveGrupo() As String
        Get
            Return _CveGrupo
        End Get
        Set(ByVal Value As String)
            _CveGrupo = Value
        End Set
    End Property


    Public Property SucursalKit() As String
        Get
            Return _SucursalKit
        End Get
        Set(ByVal Value As String)
            _SucursalKit = Value
        End Set
    End Property

    Public Property CveProdNomina() As String
        Get
            Return _CveProdNomina
        End Get
        Set(ByVal Value As String)
            _CveProdNomina = Value
        End Set
    End Property

    Public Property CveProdVales() As String
        Get
            Return _CveProdVales
        End Get
        Set(ByVal Value As String)
            _CveProdVales = Value
        End Set
    End Property

    Public Property CveOficinaGestora() As String
        Get
            Return _CveOficinaGestora
        End Get
        Set(ByVal Value As String)
            _CveOficinaGestora = Value
        End Set
    End Property

    Public Property CveInstituto() As String
        Get
            Return _CveInstituto
        End Get
        Set(ByVal Value As String)
            _CveInstituto = Value
        End Set
    End Property

    Public Property CveTipo() As Integer
        Get
            Return _CveTipo
        End Get
        Set(ByVal Value As Integer)
            _CveTipo = Value
        End Set
    End Property

    Public Property CveGradoEsco() As String
        Get
            Return _CveGradoEsco
        End Get
        Set(ByVal Value As String)
            _CveGradoEsco = Value
        End Set
    End Property
    Public Property CveNivelEsco() As String
        Get
            Return _CveNivelEsco
        End Get
        Set(ByVal Value As String)
            _CveNivelEsco = Value
        End Set
    End Property

    Public Property Porcentaje() As Double
        Get
            Return _Porcentaje
        End Get
        Set(ByVal Value As Double)
            _Porcentaje = Value
        End Set
    End Property

    Public Property Abreviacion() As String
        Get
            Return _Abreviacion
        End Get
        Set(ByVal Value As String)
            _Abreviacion = Value
        End Set
    End Property

    Public Property CveEntidad() As String
        Get
            Return _CveEntidad
        End Get
        Set(ByVal Value As String)
            _CveEntidad = Value
        End Set
    End Property
    Public Property SubCveEmresa() As String
        Get
            Return _SubCveEmresa
        End Get
        Set(ByVal Value As String)
            _SubCveEmresa = Value
        End Set
    End Property

    Public Property Rubro() As Integer
        Get
            Return _Rubro
        End Get
        Set(ByVal Value As Integer)
            _Rubro = Value
        End Set
    End Property

    Public Property Costo() As Double
        Get
            Return _Costo

        End Get
        Set(ByVal Value As Double)
            _Costo = Value

        End Set
    End Property

    Public Property CveClasificacionBaja() As String
        Get
            Return _CveClasificacionBaja
        End Get
        Set(ByVal Value As String)
            _CveClasificacionBaja = Value
        End Set
    End Property


    Public Property NumCuentaBanco() As String
        Get
            Return _NumCuentaBanco
        End Get
        Set(ByVal Value As String)
            _NumCuentaBanco = Value
        End Set
    End Property


    Public Property NumClienteBanco() As String
        Get
            Return _NumClienteBanco
        End Get
        Set(ByVal Value As String)
            _NumClienteBanco = Value
        End Set
    End Property

    Public Property NumContratoBanco() As String
        Get
            Return _NumContratoBanco
        End Get
        Set(ByVal Value As String)
            _NumContratoBanco = Value
        End Set
    End Property

    Public Property CveSucursalBanco() As String
        Get
            Return _CveSucursalBanco
        End Get
        Set(ByVal Value As String)
            _CveSucursalBanco = Value
        End Set
    End Property

    Public Property CveBancoBanco() As String
        Get
            Return _CveBancoBanco
        End Get
        Set(ByVal Value As String)
            _CveBancoBanco = Value
        End Set
    End Property
    Public Property CveMaterial() As String
        Get
            Return _CveMaterial
        End Get
        Set(ByVal Value As String)
            _CveMaterial = Value
        End Set
    End Property

    Public Property CveBanco() As String
        Get
            Return _CveBanco
        End Get
        Set(ByVal Value As String)
            _CveBanco = Value
        End Set
    End Property
    ''' <summary>
    ''' NombreBanco is not looked up from CveBanco, so a screen that changes the key must also set
    ''' the name, or the two can disagree.
    ''' </summary>
    Public Property NombreBanco() As String
        Get
            Return _NombreBanco
        End Get
        Set(ByVal Value As String)
            _NombreBanco = Value
        End Set
    End Property

    Public Property CveTipoBaja() As String
        Get
            Return _CveTipoBaja
        End Get
        Set(ByVal Value As String)
            _CveTipoBaja = Value
        End Set
    End Property
    Public Property CveMotivo() As String
        Get
            Return _CveMotivo
        End Get
        Set(ByVal Value As String)
            _CveMotivo = Value
        End Set
    End Property

    ''' <summary>
    ''' ClaveAnterior is only stored; nothing here fills it from CveTrabajador or from any other
    ''' key.
    ''' </summary>
    Public Property ClaveAnterior() As String
        Get
            Return _ClaveAnterior
        End Get
        Set(ByVal Value As String)
            _ClaveAnterior = Value
        End Set
    End Property

    Public Property AplicaRel() As String
        Get
            Return _AplicaRel
        End Get
        Set(ByVal Value As String)
            _AplicaRel = Value
        End Set
    End Property

    Public Property ModSupervisor() As String
        Get
            Return _ModSupervisor
        End Get
        Set(ByVal Value As String)
            _ModSupervisor = Value
        End Set
    End Property


    Public Property GoceSueldo() As String
        Get
            Return _GoceSueldo
        End Get
        Set(ByVal Value As String)
            _GoceSueldo = Value
        End Set
    End Property


    Public Property CveAusentismo() As String
        Get
            Return _CveAusentismo
        End Get
        Set(ByVal Value As String)
            _CveAusentismo = Value
        End Set
    End Property

    Public Property CveTrabajador() As String
        Get
            Return _CveTrabajador
        End Get
        Set(ByVal Value As String)
            _CveTrabajador = Value
        End Set
    End Property

    ''' <summary>
    ''' Fotografia is stored in _foto. The property and field names differ, so trace this value
    ''' through _foto rather than a field named after the property.
    ''' </summary>
    Public Property Fotografia() As String
        Get
            Return _foto
        End Get
        Set(ByVal Value As String)
            _foto = Value
        End Set
    End Property

    Public Property CveLogin() As String
        Get
            Return _CveLogin
        End Get
        Set(ByVal Value As String)
            _CveLogin = Value
        End Set
    End Property

    Public Property CvePerfil() As String
        Get
            Return _CvePerfil
        End Get
        Set(ByVal Value As String)
            _CvePerfil = Value
        End Set
    End Property

    Public Property Actividad1() As String
        Get
            Return _Actividad1
        End Get
        Set(ByVal Value As String)
            _Actividad1 = Value
        End Set
    End Property
    Public Property Actividad2() As String
        Get
            Return _Actividad2
        End Get
        Set(ByVal Value As String)
            _Actividad2 = Value
        End Set
    End Property
    Public Property Plazas() As String
        Get
            Return _Plazas
        End Get
        Set(ByVal Value As String)
            _Plazas = Value
        End Set
    End Property
    Public Property Cuenta() As String
        Get
            Return _Cuenta
        End Get
        Set(ByVal Value As String)
            _Cuenta = Value
        End Set
    End Property
    Public Property SueldoBase() As String
        Get
            Return _SueldoBase
        End Get
        Set(ByVal Value As String)
            _SueldoBase = Value
        End Set
    End Property
    Public Property Gerente() As String
        Get
            Return _Gerente
        End Get
        Set(ByVal Value As String)
            _Gerente = Value
        End Set
    End Property
    Public Property NomComercial() As String
        Get
            Return _NomComercial
        End Get
        Set(ByVal Value As String)
            _NomComercial = Value
        End Set
    End Property
    ''' <summary>
    ''' Numero is a String, so a value with letters or dashes is accepted; nothing here requires
    ''' digits.
    ''' </summary>
    Public Property Numero() As String
        Get
            Return _Numero
        End Get
        Set(ByVal Value As String)
            _Numero = Value
        End Set
    End Property
    ''' <summary>
    ''' The catalog methods below never read Usuario. ActualizaCatUMA records gUSUARIO.Login as the
    ''' user instead, so setting this property has no effect on what they save.
    ''' </summary>
    Public Property Usuario() As String
        Get
            Return _Usuario
        End Get
        Set(ByVal Value As String)
            _Usuario = Value
        End Set
    End Property
    Public Property Riesgo() As String
        Get
            Return _Riesgo
        End Get
        Set(ByVal Value As String)
            _Riesgo = Value
        End Set
    End Property
    Public Property Guia() As String
        Get
            Return _Guia
        End Get
        Set(ByVal Value As String)
            _Guia = Value
        End Set
    End Property
    Public Property Clase() As String
        Get
            Return _Clase
        End Get
        Set(ByVal Value As String)
            _Clase = Value
        End Set
    End Property
    Public Property Zona() As String
        Get
            Return _Zona
        End Get
        Set(ByVal Value As String)
            _Zona = Value
        End Set
    End Property
    Public Property Actividad() As String
        Get
            Return _Actividad
        End Get
        Set(ByVal Value As String)
            _Actividad = Value
        End Set
    End Property
    Public Property TipoFactor() As String
        Get
            Return _TipoFactor
        End Get
        Set(ByVal Value As String)
            _TipoFactor = Value
        End Set
    End Property
    Public Property CveCentroCosto() As String
        Get
            Return _CveCentroCosto
        End Get
        Set(ByVal Value As String)
            _CveCentroCosto = Value
        End Set
    End Property
    ''' <summary>
    ''' CveEmpresa and SubCveEmresa are separate fields, so a screen that sets only CveEmpresa
    ''' leaves SubCveEmresa as it was.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Public Property CveFideicomiso() As String
        Get
            Return _CveFideicomiso
        End Get
        Set(ByVal Value As String)
            _CveFideicomiso = Value
        End Set
    End Property

    ''' <summary>
    ''' CveSucursal and CveSucursalBanco are separate fields, and setting one leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property CveSucursal() As String
        Get
            Return _CveSucursal
        End Get
        Set(ByVal Value As String)
            _CveSucursal = Value
        End Set
    End Property
    Public Property CvePuesto() As String
        Get
            Return _CvePuesto
        End Get
        Set(ByVal Value As String)
            _CvePuesto = Value
        End Set
    End Property
    Public Property CveDepartamento() As String
        Get
            Return _CveDepartamento
        End Get
        Set(ByVal Value As String)
            _CveDepartamento = Value
        End Set
    End Property
    Public Property CveRegPatronal() As String
        Get
            Return _CveRegPatronal
        End Get
        Set(ByVal Value As String)
            _CveRegPatronal = Value
        End Set
    End Property
    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Value As String)
            _Descripcion = Value
        End Set
    End Property
    Public Property Rfc() As String
        Get
            Return _Rfc
        End Get
        Set(ByVal Value As String)
            _Rfc = Value
        End Set
    End Property
    Public Property Calle() As String
        Get
            Return _Calle
        End Get
        Set(ByVal Value As String)
            _Calle = Value
        End Set
    End Property
    Public Property Colonia() As String
        Get
            Return _Colonia
        End Get
        Set(ByVal Value As String)
            _Colonia = Value
        End Set
    End Property
    Public Property Poblacion() As String
        Get
            Return _Poblacion
        End Get
        Set(ByVal Value As String)
            _Poblacion = Value
        End Set
    End Property
    Public Property Municipio() As String
        Get
            Return _Municipio
        End Get
        Set(ByVal Value As String)
            _Municipio = Value
        End Set
    End Property
    Public Property Estado() As String
        Get
            Return _Estado
        End Get
        Set(ByVal Value As String)
            _Estado = Value
        End Set
    End Property
    ''' <summary>
    ''' As a String, the value keeps its leading zeros; stored as a number, "01000" would become
    ''' 1000.
    ''' </summary>
    Public Property Cp() As String
        Get
            Return _Cp
        End Get
        Set(ByVal Value As String)
            _Cp = Value
        End Set
    End Property
    Public Property Telefono1() As String
        Get
            Return _Telefono1
        End Get
        Set(ByVal Value As String)
            _Telefono1 = Value
        End Set
    End Property
    Public Property Telefono2() As String
        Get
            Return _Telefono2
        End Get
        Set(ByVal Value As String)
            _Telefono2 = Value
        End Set
    End Property
    Public Property Telefono3() As String
        Get
            Return _Telefono3
        End Get
        Set(ByVal Value As String)
            _Telefono3 = Value
        End Set
    End Property
    Public Property Representante() As String
        Get
            Return _Representante
        End Get
        Set(ByVal Value As String)
            _Representante = Value
        End Set
    End Property
    Public Property Ocupacion() As String
        Get
            Return _Ocupacion
        End Get
        Set(ByVal Value As String)
            _Ocupacion = Value
        End Set
    End Property
    Public Property Representante2() As String
        Get
            Return _Representante2
        End Get
        Set(ByVal Value As String)
            _Representante2 = Value
        End Set
    End Property
    Public Property Ocupacion2() As String
        Get
            Return _Ocupacion2
        End Get
        Set(ByVal Value As String)
            _Ocupacion2 = Value
        End Set
    End Property
    Public Property RegFonacot() As String
        Get
            Return _RegFonacot
        End Get
        Set(ByVal Value As String)
            _RegFonacot = Value
        End Set
    End Property
    Public Property RegInfonavit() As String
        Get
            Return _RegInfonavit
        End Get
        Set(ByVal Value As String)
            _RegInfonavit = Value
        End Set
    End Property
    Public Property RegSiem() As String
        Get
            Return _RegSiem
        End Get
        Set(ByVal Value As String)
            _RegSiem = Value
        End Set
    End Property
    Public Property RegEstatal() As String
        Get
            Return _RegEstatal
        End Get
        Set(ByVal Value As String)
            _RegEstatal = Value
        End Set
    End Property

    ''' <summary>
    ''' ClaveTurno and TurnoActual are separate strings, and setting one never updates the other.
    ''' </summary>
    Public Property ClaveTurno() As String
        Get
            Return _ClaveTurno
        End Get
        Set(ByVal Value As String)
            _ClaveTurno = Value
        End Set
    End Property
    Public Property ClaveJefe() As String
        Get
            Return _ClaveJefe
        End Get
        Set(ByVal Value As String)
            _ClaveJefe = Value
        End Set
    End Property
    '----HORARIO-----
    Public Property Descanso1() As String
        Get
            Return _Descanso1
        End Get
        Set(ByVal Value As String)
            _Descanso1 = Value
        End Set
    End Property
    Public Property Descanso2() As String
        Get
            Return _Descanso2
        End Get
        Set(ByVal Value As String)
            _Descanso2 = Value
        End Set
    End Property
    '----DEF DE HORA-----------

    Public Property PermitirChecar() As Boolean
        Get
            Return _PermitirChecar
        End Get
        Set(ByVal Value As Boolean)
            _PermitirChecar = Value
        End Set
    End Property
    ''' <summary>
    ''' RequiereChecar and PermitirChecar are not linked, so RequiereChecar can be True while
    ''' PermitirChecar is False. Any rule between them is left to the screens.
    ''' </summary>
    Public Property RequiereChecar() As Boolean
        Get
            Return _RequiereChecar
        End Get
        Set(ByVal Value As Boolean)
            _RequiereChecar = Value
        End Set
    End Property
    Public Property HorasExtras() As Boolean
        Get
            Return _HorasExtras
        End Get
        Set(ByVal Value As Boolean)
            _HorasExtras = Value
        End Set
    End Property
    Public Property HorarioFlexible() As Boolean
        Get
            Return _HorarioFlexible
        End Get
        Set(ByVal Value As Boolean)
            _HorarioFlexible = Value
        End Set
    End Property
    ''' <summary>
    ''' PrimaDominical is separate from DomCC and FestivosTrabajados, and no setter links them.
    ''' </summary>
    Public Property PrimaDominical() As Boolean
        Get
            Return _PrimaDominical
        End Get
        Set(ByVal Value As Boolean)
            _PrimaDominical = Value
        End Set
    End Property
    Public Property FestivosTrabajados() As Boolean
        Get
            Return _FestivosTrabajados
        End Get
        Set(ByVal Value As Boolean)
            _FestivosTrabajados = Value
        End Set
    End Property

    Public Property CvePuestoJerarquico() As String
        Get
            Return _CvePuestoJerarquico
        End Get
        Set(ByVal Value As String)
            _CvePuestoJerarquico = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes the catalog entry with the given RegID through sp_CONS_BorraCatUMA_. The returned
    ''' table holds whatever the procedure selects. If the call fails, a message is shown and the
    ''' result is Nothing.
    ''' </summary>
    Public Shared Function BorraCatUMA(ByVal RegID As Integer) As DataTable

        ' DT is created before the Try so the Finally can dispose it without a null test. The
        ' other three objects start as Nothing so the Finally can tell which of them were actually
        ' created; for example, if Open throws, sp and da are still Nothing and their Dispose
        ' calls are skipped.
        Dim DT As New DataTable
        Dim CTAPRO As SqlConnection = Nothing
        Dim sp As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Try

            ' Each call opens its own connection from the global system connection string, and
            ' nothing is kept open between calls. This lets any of these Shared methods be called
            ' on its own, without an instance of the class.
            CTAPRO = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Open sits inside the Try, as does the constructor above. A malformed connection
            ' string, thrown by the constructor, and an unreachable server, thrown here, therefore
            ' both end in the message box instead of reaching the caller.
            CTAPRO.Open()
            sp = New SqlClient.SqlCommand
            sp.Connection = CTAPRO
            ' CommandTimeout is counted in seconds. 30000 s is 500 minutes, about 8 h 20 min, so a
            ' blocked procedure can keep this call waiting that long before a timeout reaches the
            ' Catch.
            sp.CommandTimeout = 30000
            ' With CommandType set to StoredProcedure, CommandText is taken as a procedure name
            ' rather than a SQL batch, and the parameters are bound by name.
            sp.CommandType = CommandType.StoredProcedure
            sp.CommandText = "sp_CONS_BorraCatUMA_"
            ' Parameters.Add with a name and a value infers the SQL type from the value's runtime
            ' type, so RegID goes out as an int. The name must match a parameter of the procedure,
            ' or the server rejects the call and the Catch reports it.
            sp.Parameters.Add("@REGID", RegID)
            ' The adapter uses sp as its SelectCommand, and Fill runs it and copies the first
            ' result set into DT. If the procedure returns no result set, Fill adds nothing, and
            ' DT is returned with no columns and no rows.
            da = New SqlClient.SqlDataAdapter(sp)
            ' The connection is already open here, so Fill leaves it open afterwards; the Finally
            ' block is what closes and disposes it.
            da.Fill(DT)

            ' The function result is assigned only after Fill succeeds. If Open or Fill throws,
            ' this line is skipped and the result stays Nothing.
            BorraCatUMA = DT
        Catch ex As Exception
            ' The exception is not rethrown. The caller only sees a Nothing result, and the user
            ' sees this message, prefixed with the class and method name.
            MessageBox.Show("CLS_GENERAL.BorraCatUMA : " & ex.Message)
        Finally
            ' Close runs even when Open itself threw. Closing a connection that never opened does
            ' nothing, so the cleanup does not raise a second exception on top of the one already
            ' reported.
            If CTAPRO IsNot Nothing Then CTAPRO.Close()
            If sp IsNot Nothing Then sp.Dispose()
            DT.Dispose()
            If da IsNot Nothing Then da.Dispose()
            ' Dispose on a connection already closed at the start of this block only releases it.
            ' The null test covers the case where the constructor itself threw, leaving CTAPRO as
            ' Nothing.
            If CTAPRO IsNot Nothing Then CTAPRO.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Saves one entry of the reference-unit catalog through sp_CAP_ActualizaCatUMA_ and returns
    ''' whatever table the procedure yields. On any failure it shows a message and returns Nothing,
    ''' so callers must test for Nothing before reading rows.
    ''' </summary>
    Public Shared Function ActualizaCatUMA(ByVal RegID As Integer, ByVal Fecha As DateTime, ByVal Diario As Double, ByVal Mensual As Double, ByVal Anual As Double) As DataTable

        ' This uses the same setup as BorraCatUMA: DT exists before the Try, and the other three
        ' objects start as Nothing for the Finally.
        Dim DT As New DataTable
        Dim CTAPRO As SqlConnection = Nothing
        Dim sp As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Try

            CTAPRO = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CTAPRO.Open()
            sp = New SqlClient.SqlCommand
            sp.Connection = CTAPRO
            sp.CommandTimeout = 30000
            sp.CommandType = CommandType.StoredProcedure
            ' sp_CAP_ActualizaCatUMA_ is called with six named parameters. The names below must
            ' match the procedure's, and a misspelled one or a required one left out makes the
            ' server reject the call.
            sp.CommandText = "sp_CAP_ActualizaCatUMA_"
            ' RegID is passed unchanged. This method does not check for 0 or negative values, so
            ' what such an id means is decided by the procedure.
            sp.Parameters.Add("@REGID", RegID)
            ' .Date drops the time of day. For example, a value of 14:35 on some day is sent as
            ' 00:00 of that same day, so whatever time the caller passes never reaches the
            ' procedure.
            sp.Parameters.Add("@FECHA", Fecha.Date)
            ' The daily, monthly and yearly amounts are sent exactly as passed. Nothing here
            ' derives one from another or checks that they agree, so a caller that changes one
            ' must supply the others itself.
            sp.Parameters.Add("@IMPORTE_DIARIO", Diario)
            ' Double values are sent as the SQL float type, so an amount like 123.45 reaches the
            ' server as the nearest binary double, not as an exact decimal.
            sp.Parameters.Add("@IMPORTE_MENSUAL", Mensual)
            sp.Parameters.Add("@IMPORTE_ANUAL", Anual)
            ' The audit user comes from the global gUSUARIO login with surrounding spaces trimmed,
            ' not from this class's Usuario property. If gUSUARIO or its Login is Nothing, this
            ' line throws, and the failure is reported through the Catch like any other error.
            sp.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            da = New SqlClient.SqlDataAdapter(sp)
            ' There is no separate ExecuteNonQuery. The write happens when Fill runs the
            ' procedure, and the table keeps whatever the procedure selects afterwards, which may
            ' be nothing at all.
            da.Fill(DT)

            ActualizaCatUMA = DT
        Catch ex As Exception
            ' This method opens no transaction of its own, so undoing any part that the procedure
            ' wrote before the error is left to the procedure.
            MessageBox.Show("CLS_GENERAL.ActualizaCatUMA : " & ex.Message)
        Finally
            If CTAPRO IsNot Nothing Then CTAPRO.Close()
            If sp IsNot Nothing Then sp.Dispose()
            DT.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If CTAPRO IsNot Nothing Then CTAPRO.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the first result row has an EXISTE value that converts to True. All
    ''' of these return False: no rows, an exception in the call, or an EXISTE value that cannot
    ''' convert to Boolean. The last two also show a message box first. So False does not prove that
    ''' no entry exists for that date.
    ''' </summary>
    Public Shared Function ValidaExisteUMA(ByVal Fecha As DateTime) As Boolean

        Dim DT As New DataTable
        Dim CTAPRO As SqlConnection = Nothing
        Dim sp As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        ' Existe starts False, so when the procedure returns no rows the function still reaches
        ' its assignment and returns False without showing any message.
        Dim Existe As Boolean = False
        Try

            CTAPRO = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CTAPRO.Open()
            sp = New SqlClient.SqlCommand
            sp.Connection = CTAPRO
            sp.CommandTimeout = 30000
            sp.CommandType = CommandType.StoredProcedure
            sp.CommandText = "sp_ValidaExisteUMA_"
            ' This uses the same date-only rule as ActualizaCatUMA, so a check and a save given
            ' the same DateTime send the same date value.
            sp.Parameters.Add("@FECHA", Fecha.Date)
            da = New SqlClient.SqlDataAdapter(sp)
            da.Fill(DT)
            If Not DT Is Nothing Then
                ' With more than one row, every row after the first is ignored, so several entries
                ' for the same date still yield only the first row's EXISTE.
                If DT.Rows.Count > 0 Then
                    ' Only row 0 is read. If EXISTE is DBNull, the implicit conversion to Boolean
                    ' throws, and the Catch below handles it, leaving the result False.
                    Existe = DT.Rows(0).Item("EXISTE")
                End If
            End If
            ValidaExisteUMA = Existe
        Catch ex As Exception
            ' Unlike the other three methods, the message prefix here omits the class name, so it
            ' reads "ValidaExisteUMA : " followed by the error text.
            MessageBox.Show("ValidaExisteUMA : " & ex.Message)
        Finally
            If CTAPRO IsNot Nothing Then CTAPRO.Close()
            If sp IsNot Nothing Then sp.Dispose()
            DT.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If CTAPRO IsNot Nothing Then CTAPRO.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the catalog entry with the given RegID through sp_CAP_GetCatUMA_. The result is
    ''' Nothing only when an exception occurs. Otherwise it is the table the procedure filled, which
    ''' may have no rows, so callers should check both cases.
    ''' </summary>
    Public Shared Function GetCatUMA(ByVal RegID As Integer) As DataTable

        ' GetCatUMA takes the same single @REGID argument as BorraCatUMA, so a caller can read an
        ' entry by the same id before deleting it. Otherwise its setup and cleanup match the other
        ' methods.
        Dim DT As New DataTable
        Dim CTAPRO As SqlConnection = Nothing
        Dim sp As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Try

            CTAPRO = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CTAPRO.Open()
            sp = New SqlClient.SqlCommand
            sp.Connection = CTAPRO
            sp.CommandTimeout = 30000
            sp.CommandType = CommandType.StoredProcedure
            sp.CommandText = "sp_CAP_GetCatUMA_"
            sp.Parameters.Add("@REGID", RegID)
            da = New SqlClient.SqlDataAdapter(sp)
            ' Fill copies every row the procedure selects. If it returns more than one row for an
            ' id, the caller gets them all and must pick one.
            da.Fill(DT)

            GetCatUMA = DT
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatUMA : " & ex.Message)
        Finally
            ' The connection is closed on every path, success or error, so repeated calls do not
            ' leave connections open between them.
            If CTAPRO IsNot Nothing Then CTAPRO.Close()
            If sp IsNot Nothing Then sp.Dispose()
            DT.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If CTAPRO IsNot Nothing Then CTAPRO.Dispose()
        End Try

    End Function
#End Region

End Class
End Namespace
