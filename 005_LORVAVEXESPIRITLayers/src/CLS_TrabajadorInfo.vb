''' <summary>
''' Holds one employee record. Setters store what they receive with no range or format check.
''' Only the three name setters and four of the organisation key setters do extra work. The
''' fields are Protected, so derived classes can write them directly, which bypasses that extra
''' work.
''' </summary>
Public Class CLS_TrabajadorInfo

    '###################################################################################################
    '     CMM_TRABAJADORES
    '###################################################################################################

#Region "CMM_TRABAJADORES"
    ''' <summary>
    ''' Starts at 0 because New sets it. Id stores any Integer, including 0 or a negative value, and
    ''' nothing here checks that it is unique among records.
    ''' </summary>
    Protected _ID As Integer
    ''' <summary>
    ''' Holds the employee key as text, starting at "" from New. Clave returns it unchanged, and
    ''' ClaveToNumber reads it through Val, so a fresh record yields 0 from both Val("") and
    ''' ClaveToNumber.
    ''' </summary>
    Protected _CLAVE_TRABAJADOR As String
    Protected _nombre As String
    Protected _paterno As String
    Protected _materno As String
    ''' <summary>
    ''' Written only by New, which stores "" directly, and by SetFullName. New does not call
    ''' SetFullName here because the join would give two spaces ("  ") instead of an empty string.
    ''' </summary>
    Protected _nombre_completo As String
    ''' <summary>
    ''' The registration date and the entry date are separate fields. Setting one never copies into
    ''' or checks against the other, so either may fall before the other.
    ''' </summary>
    Protected _fecha_alta As Date
    ''' <summary>
    ''' New sets this to Nothing, which for a Date is Date.MinValue. It stays at that value until
    ''' FechaIngreso is assigned.
    ''' </summary>
    Protected _fecha_ingreso As Date
    ''' <summary>
    ''' No property reads or writes this Date. In the shown code only New touches it, storing
    ''' Date.MinValue, and derived classes can reach it because it is Protected.
    ''' </summary>
    Protected _planta As Date
    ''' <summary>
    ''' Holds text and is independent of _imagen. Setting Fotografia neither loads nor clears
    ''' Imagen, and setting Imagen leaves Fotografia unchanged.
    ''' </summary>
    Protected _foto As String
    ''' <summary>
    ''' The property returns and stores this same array reference without copying. Changes made
    ''' through one reference are visible through the other.
    ''' </summary>
    Protected _imagen As Byte()

    '###################################################################################################
    '     CMM_CONTRATOS
    '###################################################################################################
    Protected _CLAVE_COMPANIA As String
    ''' <summary>
    ''' Read by the ClaveSucursal setter into _old_sucursal just before the new value overwrites it.
    ''' Writing this field directly from a derived class skips that copy.
    ''' </summary>
    Protected _CLAVE_SUCURSAL As String
    Protected _CLAVE_DEPTO As String
    Protected _CLAVE_PUESTO As String
    ''' <summary>
    ''' Unlike the company, branch, department and position keys, this key has no _old_ partner
    ''' field, so its previous value is lost on every set.
    ''' </summary>
    Protected _CLAVE_CENTRO As String
    ''' <summary>
    ''' New sets this and the other three salary fields to 0.0. Any Double is accepted afterwards,
    ''' including negatives, with no rounding to cents.
    ''' </summary>
    Protected _sueldo_diario As Double
    Protected _sueldo_integrado As Double
    Protected _sueldo_variable As Double
    Protected _sueldo_infonavit As Double
    ''' <summary>
    ''' Text that sits next to the Double _factor_integracion. Nothing in this class reads
    ''' _tipo_factor in order to choose or compute the factor.
    ''' </summary>
    Protected _tipo_factor As String
    Protected _factor_integracion As Double
    ''' <summary>
    ''' Plain flag. Nothing here ties it to FechaBaja, BajaEnPeriodo or any other field.
    ''' </summary>
    Protected _activo As Boolean
    ''' <summary>
    ''' _old_compania, _old_sucursal, _old_puesto and _old_depto are written only by the
    ''' matching Clave setters. They have no property, so only derived classes can read them.
    ''' </summary>
    Protected _old_compania As String
    ''' <summary>
    ''' Nothing until the first ClaveSucursal set runs. Trace on a fresh record: setting "S1" stores
    ''' old "" (from New) and current "S1". Setting "S2" afterwards stores old "S1" and current
    ''' "S2".
    ''' </summary>
    Protected _old_sucursal As String
    Protected _old_puesto As String
    Protected _old_depto As String
    Protected _old_salario_diario As Double
    Protected _old_salario_integrado As Double

    '####################################################################################################
    '   CMM_CONOCIMIENTO
    '####################################################################################################
    Protected _calle As String
    ''' <summary>
    ''' Held as a String, so house numbers with letters or dashes, such as "12-B", keep their exact
    ''' form. The postal code held as a Double does not keep its form in this way.
    ''' </summary>
    Protected _numero As String
    Protected _colonia As String
    Protected _poblacion As String
    ''' <summary>
    ''' New gives this and the other address texts "". They can therefore be trimmed or compared
    ''' safely before any assignment.
    ''' </summary>
    Protected _estado As String
    ''' <summary>
    ''' The postal code is a Double, so leading zeros are lost: 01000 is held as 1000. Code that
    ''' shows or exports it needs to pad it back to the expected width.
    ''' </summary>
    Protected _cp As Double
    ''' <summary>
    ''' The three phone numbers are free text. Nothing here checks their format or length, and
    ''' nothing prevents duplicates among them.
    ''' </summary>
    Protected _telefono1 As String
    Protected _telefono2 As String
    Protected _telefono3 As String
    ''' <summary>
    ''' Free text. Nothing here restricts it to a fixed set of values.
    ''' </summary>
    Protected _sexo As String
    Protected _escolaridad As String
    Protected _carrera As String
    Protected _nota As String
    Protected _lugar_nacimiento As String
    ''' <summary>
    ''' Starts at Date.MinValue through New. No age is computed from it in this class.
    ''' </summary>
    Protected _fecha_nacimiento As Date
    Protected _padre As String
    Protected _madre As String
    ''' <summary>
    ''' The last field that New initializes. Every field declared after this one starts at its type
    ''' default instead.
    ''' </summary>
    Protected _estado_civil As String

    '####################################################################################################
    '   CMM_CONOCIMIENTO_SS
    '####################################################################################################
    Protected _rfc As String
    ''' <summary>
    ''' Not set by New, so ClaveTipoNomina returns Nothing until assigned. Calling a string method
    ''' on it first would throw.
    ''' </summary>
    Protected _CLAVE_NOMINA As String
    Protected _CLAVE_TURNO As String
    Protected _tipo_pago As String
    Protected _ptu As String
    Protected _extra1 As String
    Protected _extra2 As String
    Protected _extra3 As String
    Protected _descanso1 As String
    Protected _descanso2 As String
    ''' <summary>
    ''' Not set by New, so it starts at False, the Boolean default.
    ''' </summary>
    Protected _cuota_sindical As Boolean
    Protected _control_interno As String
    ''' <summary>
    ''' Kept as a String, so leading zeros in an account number survive. Postal codes held in _cp
    ''' lose theirs.
    ''' </summary>
    Protected _cta_bancaria As String
    Protected _comisiones As String
    Protected _tipo_trabajador As String
    Protected _afiliacion As String
    Protected _curp As String
    Protected _afore As String
    Protected _unidad_medica As String
    ''' <summary>
    ''' Any Double is stored with no range check. A fresh record reads 0.
    ''' </summary>
    Protected _aportacion_voluntaria As Double
    Protected _tipo_contratacion As String
    Protected _semana_reducida As String

    '####################################################################################################
    '   CMM_INFONAVIT
    '####################################################################################################
    Protected _folio_credito As String
    ''' <summary>
    ''' Backs FechaOtorgamiento. A search by the property name will not find this field.
    ''' </summary>
    Protected _fecha_otorga_info As Date
    Protected _fecha_inicio_credito As Date
    ''' <summary>
    ''' Stored exactly as given with no scaling. For example, 25 stays 25 and 0.25 stays 0.25, so
    ''' all callers must agree on a single form.
    ''' </summary>
    Protected _porciento_credito_info As Double
    Protected _porciento_credito_bim As Double
    ''' <summary>
    ''' Backs TipoCredito. Any Integer is stored, and nothing here maps it to a fixed list.
    ''' </summary>
    Protected _tipo_credito_info As Integer

    '####################################################################################################
    '  CMM_EXPEDIENTES
    '####################################################################################################
    Protected _tarjeta_salud As Date
    ''' <summary>
    ''' This field and every other field in this group start at their type defaults, because New
    ''' does not set any of them. Strings read Nothing, Dates read Date.MinValue and the Double
    ''' reads 0.
    ''' </summary>
    Protected _nacionalidad As String
    Protected _induccion As String
    Protected _locker As String
    Protected _referencia As String
    Protected _calcular_nomina As Boolean
    ''' <summary>
    ''' The two expiry dates are independent Dates that New leaves at Date.MinValue. Their
    ''' properties are declared apart: VencimientoFM3 sits near the other file fields, while
    ''' VencimientoFM2 follows the beneficiaries.
    ''' </summary>
    Protected _vencimiento_fm2 As Date
    Protected _vencimiento_fm3 As Date
    Protected _llamar_accidente As String
    Protected _telefono_accidente As String
    Protected _tipo_sangre As String
    ''' <summary>
    ''' Any Double is accepted. Nothing here bounds it to a scale.
    ''' </summary>
    Protected _puntuacion As Double

    '###################################################################################################
    '     CMM_DATOS2
    '###################################################################################################
    Protected _beneficiario1 As String
    ''' <summary>
    ''' Each beneficiary name and percentage is a separate field. Nothing here checks a
    ''' percentage's range or the total of the four, and a percentage may be set without its
    ''' name.
    ''' </summary>
    Protected _porcentaje1 As Double
    ''' <summary>
    ''' Each name field is separate from its percentage field. Assigning a name never sets a
    ''' percentage, and assigning a percentage never sets a name.
    ''' </summary>
    Protected _beneficiario2 As String
    Protected _porcentaje2 As Double
    Protected _beneficiario3 As String
    Protected _porcentaje3 As Double
    Protected _beneficiario4 As String
    Protected _porcentaje4 As Double

    '###################################################################################################
    ' CMM_IMSS
    '###################################################################################################
    Protected _desplazado As Integer
    ''' <summary>
    ''' An Integer, so text such as "00123" must be converted before it is assigned. After
    ''' conversion it reads back as 123.
    ''' </summary>
    Protected _oficio_pension As Integer
    Protected _inicio_pension As Date
    ''' <summary>
    ''' Any Double is accepted, including 0 or a negative value.
    ''' </summary>
    Protected _valor_pension As Double
    Protected _otorga_pension As Date
    ''' <summary>
    ''' This field and _tratamiento_pension are plain Integers. Nothing here checks them against a
    ''' set of allowed values.
    ''' </summary>
    Protected _tipo_pension As Integer
    Protected _tratamiento_pension As Integer

    '###################################################################################################
    '   CMM_CONTRATOS_TRABAJADORES
    '###################################################################################################
    Protected _fecha_inicioContrato As Date
    ''' <summary>
    ''' Starts at Date.MinValue. Nothing compares it with _fecha_inicioContrato.
    ''' </summary>
    Protected _fecha_finContrato As Date
    Protected _duracionContrato As Integer
    ''' <summary>
    ''' A separate field from _tipo_contratacion in the earlier group. TipoContrato and
    ''' TipoContratacion read and write different values.
    ''' </summary>
    Protected _tipo_contrato As String

    '###################################################################################################
    '   CMM_EMERGENCIAS
    '###################################################################################################
    Protected _nombre_conyugue As String
    ''' <summary>
    ''' Backs FechaNacimientoConyugue, which has a different name from this field.
    ''' </summary>
    Protected _fecha_conyugue As Date
    ''' <summary>
    ''' No property exposes this field, and nothing here derives it from _fecha_conyugue.
    ''' </summary>
    Protected _edad_conyugue As Integer
    ''' <summary>
    ''' Backs HijoEdadMinima. _edad_maxima below backs HijoEdadMaxima.
    ''' </summary>
    Protected _edad_minima As Integer
    Protected _edad_maxima As Integer
    Protected _casa As String
    Protected _aficiones As String

    '###################################################################################################
    '    CMM_BAJAS
    '###################################################################################################
    Protected _fecha_baja As Date
    ''' <summary>
    ''' Independent of _fecha_baja. Both start at Date.MinValue, and neither is copied into the
    ''' other.
    ''' </summary>
    Protected _fecha_imss As Date
    Protected _motivo_baja As String
    ''' <summary>
    ''' Free text, independent of _motivo_baja.
    ''' </summary>
    Protected _clasificacion_baja As String

    '###################################################################################################
    '    CMM_NOTAS
    '###################################################################################################
    Protected _fecha_nota As Date
    ''' <summary>
    ''' This field pairs with _fecha_nota only by convention. Each is set through its own property.
    ''' </summary>
    Protected _descripcion_nota As String

    '###################################################################################################
    '    CMM_CAMBIOPUESTO
    '###################################################################################################
    Protected _cambio_puesto As String

    '###################################################################################################
    '    Prestaciones
    '###################################################################################################
    Protected _prestacion_vacaciones As Double
    ''' <summary>
    ''' Backs PrestacionPrimaVacacional. A search by the property name will not find this field.
    ''' </summary>
    Protected _prestacion_prima As Double
    Protected _prestacion_aguinaldo As Double
    Protected _prestacion_fondoAhorro As Double
    Protected _prestacion_vales As Double
    ''' <summary>
    ''' Any Double is accepted, so fractional values such as 2.5 are kept as given.
    ''' </summary>
    Protected _antiguedad As Double

    '###################################################################################################
    '    Docuemntos
    '###################################################################################################
    Protected _doc_acta As Integer
    ''' <summary>
    ''' Like every _doc_ field, this is an Integer that New does not set, so it starts at 0. Any
    ''' Integer is stored through its property.
    ''' </summary>
    Protected _doc_comprobante As Integer
    Protected _doc_credencial As Integer
    Protected _doc_constancia As Integer
    Protected _doc_imss As Integer
    Protected _doc_fotos As Integer
    Protected _doc_curp As Integer
    Protected _doc_rfc As Integer
    Protected _doc_tarjeta As Integer
    ''' <summary>
    ''' Backs SINODocTarjeta and is separate from _doc_tarjeta. The two fields can hold unrelated
    ''' values.
    ''' </summary>
    Protected _doc_sinotarjeta As Integer
    Protected _doc_croc As Integer
    Protected _doc_sinocroc As Integer
    Protected _doc_antecedentes As Integer
    Protected _doc_sinoantecedentes As Integer
    Protected _doc_cartilla As Integer
    Protected _doc_sinocartilla As Integer
    Protected _doc_licencia As Integer
    Protected _doc_sinolicencia As Integer
    Protected _doc_retencion As Integer
    Protected _doc_laborales As Integer

    ''' <summary>
    ''' Backs DocNogravidez. Its partner _doc_sinonogravidez backs SINONogravidez, the one SINO
    ''' property whose name lacks the Doc prefix.
    ''' </summary>
    Protected _doc_nogravidez As Integer
    Protected _doc_sinonogravidez As Integer
    Protected _doc_induccion As Integer
    Protected _doc_poliza As Integer


    '###################################################################################################
    '    Propiedades
    '###################################################################################################
    Dim _DVIG_anterior As Double
    ''' <summary>
    ''' Dim at class level declares a Private field. Unlike the Protected fields above, the
    ''' *_anterior values and the day counters can be reached from a derived class only through
    ''' their properties.
    ''' </summary>
    Dim _DIAS_anterior As Double
    Dim _DVAC_anterior As Double
    Dim _DPEND_anterior As Double
    Dim _PGR1_anterior As Double
    Dim _IMP1_anterior As Double
    Dim _SUBS_anterior As Double
    Dim _SUBN_anterior As Double
    Dim _CRED_anterior As Double
    Dim _ISR_anterior As Double
    ''' <summary>
    ''' Per the section header, the *_anterior values are kept for comparison against the
    ''' concept amounts. This class only stores them and never compares them itself.
    ''' </summary>
    Dim _AJUS_anterior As Double

    ''' <summary>
    ''' The day counters are stored as Double, but their properties are typed Integer. Values
    ''' arriving through the setters are therefore always whole numbers, and the getters narrow
    ''' back to Integer.
    ''' </summary>
    Dim _dias_trabajados As Double
    ''' <summary>
    ''' Not set by New, so it starts at 0. This field is Private and only DiasVacaciones writes it,
    ''' so it always holds a whole number.
    ''' </summary>
    Dim _dias_vacaciones As Double
    Dim _dias_ausentismo As Double
    Dim _dias_descanso As Double
    Dim _dias_descanso_vaca As Double
    Dim _dias_permiso As Double
    Dim _dias_incapacidad As Double
    ''' <summary>
    ''' Private. It starts at 0 and changes only through Periodo.
    ''' </summary>
    Dim idperiodo As Integer
    ''' <summary>
    ''' Starts as Nothing because New does not set it. UltimoMovimiento returns Nothing until
    ''' assigned.
    ''' </summary>
    Dim Ultimo_Movimiento_ As String
    ''' <summary>
    ''' Both dates start at Date.MinValue. Neither is linked to FechaBaja or FechaImss.
    ''' </summary>
    Dim FechaUltimoMov_, FechaUltimoMovBaja_ As Date
    ''' <summary>
    ''' Starts as Nothing, and TipoIncapacidad returns it unchanged. Nothing ties it to
    ''' DiasIncapacidad.
    ''' </summary>
    Dim TipoIncapacidad_ As String
    ''' <summary>
    ''' The initializer runs during construction, before the body of New. False is also the Boolean
    ''' default, so the resulting value is the same with or without it.
    ''' </summary>
    Dim BajaEnPeriodo_ As Boolean = False
    '###################################################################################################
    '    Metodos
    '###################################################################################################
    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            ' Stores the value directly. No other field changes when Id is set.
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' The key is compared as text elsewhere, while ClaveToNumber gives its numeric reading. So
    ''' "007" and "7" are different keys that yield the same number.
    ''' </summary>
    Public Property Clave() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal value As String)
            ' Accepts Nothing as well as any text. A later ClaveToNumber read then runs Val over
            ' whatever was stored.
            _CLAVE_TRABAJADOR = value
        End Set
    End Property

    ''' <summary>
    ''' Val skips spaces, reads the leading number of the key and stops at the first character
    ''' it cannot use. The Double result is then narrowed to Integer, rounding half to even.
    ''' Examples: "00123" gives 123, "12A" gives 12, "A12" gives 0, and "2.5" gives 2. A key
    ''' whose number exceeds the Integer range throws OverflowException on read.
    ''' </summary>
    Public ReadOnly Property ClaveToNumber As Integer
        Get
            ' Val returns a Double, which is converted to Integer on return. This conversion is
            ' where the rounding and overflow described above happen.
            Return Val(_CLAVE_TRABAJADOR)
        End Get
    End Property

    Public Property Nombre() As String
        Get
            Return _nombre
        End Get
        Set(ByVal value As String)
            ' The field is written before SetFullName runs. If Trim then throws, for example when
            ' Nothing was passed, _nombre keeps the new value while NombreCompleto keeps the old
            ' one.
            _nombre = value
            ' Rebuilds the whole full name on every set. Example: on a fresh record, setting
            ' Nombre to "X" gives NombreCompleto "  X" (two leading spaces), because the surnames
            ' are still "".
            SetFullName()
        End Set
    End Property

    Public Property Paterno() As String
        Get
            Return _paterno
        End Get
        Set(ByVal value As String)
            ' As with Nombre, the new surname is stored first. Passing Nothing makes the
            ' SetFullName call that follows throw.
            _paterno = value
            ' The paternal surname comes first in the rebuilt name. Setting only Paterno to "P" on
            ' a fresh record gives "P  " with two trailing spaces.
            SetFullName()
        End Set
    End Property

    Public Property Materno() As String
        Get
            Return _materno
        End Get
        Set(ByVal value As String)
            ' As with Nombre, the value is stored before the rebuild, so Nothing leaves the full
            ' name out of step.
            _materno = value
            ' Materno sits in the middle of the name. Setting only Materno to "M" on a fresh
            ' record gives " M " with one space on each side.
            SetFullName()
        End Set
    End Property

    ''' <summary>
    ''' Read-only. It changes only when the Nombre, Paterno or Materno setter runs. A derived
    ''' class that writes the Protected name fields directly leaves this value stale until one
    ''' of those setters is called.
    ''' </summary>
    Public ReadOnly Property NombreCompleto() As String
        Get
            Return _nombre_completo
        End Get
    End Property

    Public Property FechaAlta() As Date
        Get
            Return _fecha_alta
        End Get
        Set(ByVal value As Date)
            _fecha_alta = value
        End Set
    End Property

    Public Property FechaIngreso() As Date
        Get
            Return _fecha_ingreso
        End Get
        Set(ByVal value As Date)
            _fecha_ingreso = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _foto. New sets it to "", so reading it before any assignment gives "" rather than
    ''' Nothing.
    ''' </summary>
    Public Property Fotografia() As String
        Get
            Return _foto
        End Get
        Set(value As String)
            _foto = value
        End Set
    End Property

    ''' <summary>
    ''' New leaves _imagen as Nothing, so callers must check for Nothing before reading Length or
    ''' indexing the array.
    ''' </summary>
    Public Property Imagen As Byte()
        Get
            Return _imagen
        End Get
        Set(value As Byte())
            _imagen = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the Private field idperiodo. Nothing in this class uses the period to derive
    ''' BajaEnPeriodo or any day count.
    ''' </summary>
    Public Property Periodo() As Integer
        Get
            Return Me.idperiodo
        End Get
        Set(ByVal value As Integer)
            Me.idperiodo = value
        End Set
    End Property

    ''' <summary>
    ''' Each set first copies the current key into _old_compania and then stores the new one.
    ''' Only the value from just before the latest set is kept. Setting the same key twice makes
    ''' the old and current values equal. ClaveSucursal, ClaveDepartamento and ClavePuesto
    ''' follow the same pattern with their own _old_ fields.
    ''' </summary>
    Public Property ClaveCompania() As String
        Get
            Return _CLAVE_COMPANIA
        End Get
        Set(ByVal value As String)
            ' Runs before the overwrite on purpose. Reversing the two lines would copy the new
            ' value into _old_compania, so both fields would end up holding the same key.
            _old_compania = _CLAVE_COMPANIA
            _CLAVE_COMPANIA = value
        End Set
    End Property

    ''' <summary>
    ''' Same shift as ClaveCompania, into _old_sucursal. On a fresh record the first set moves ""
    ''' into the old value, because New set the key to "".
    ''' </summary>
    Public Property ClaveSucursal() As String
        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(ByVal value As String)
            _old_sucursal = _CLAVE_SUCURSAL
            _CLAVE_SUCURSAL = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _CLAVE_DEPTO and _old_depto. The old value holds whatever the key was before the
    ''' latest set, even when that was "".
    ''' </summary>
    Public Property ClaveDepartamento() As String
        Get
            Return _CLAVE_DEPTO
        End Get
        Set(ByVal value As String)
            _old_depto = _CLAVE_DEPTO
            _CLAVE_DEPTO = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _CLAVE_PUESTO and _old_puesto. Changing the position key here does not touch
    ''' CausaCambioPuesto.
    ''' </summary>
    Public Property ClavePuesto() As String
        Get
            Return _CLAVE_PUESTO
        End Get
        Set(ByVal value As String)
            _old_puesto = _CLAVE_PUESTO
            _CLAVE_PUESTO = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the four setters above, ClaveCentroDeCosto keeps no previous value.
    ''' </summary>
    Public Property ClaveCentroDeCosto() As String
        Get
            Return _CLAVE_CENTRO
        End Get
        Set(ByVal value As String)
            _CLAVE_CENTRO = value
        End Set
    End Property
    ''' <summary>
    ''' The salary amounts, TipoFactor and FactorIntegracion are stored independently. Setting
    ''' one never recomputes another, and SueldoIntegrado is not derived from SueldoDiario here.
    ''' </summary>
    Public Property SueldoDiario() As Double
        Get
            Return _sueldo_diario
        End Get
        Set(ByVal value As Double)
            _sueldo_diario = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. For example, setting SueldoDiario to 300 and FactorIntegracion to 1.05
    ''' still leaves SueldoIntegrado at its previous value, 0 on a fresh record, until it is set
    ''' itself.
    ''' </summary>
    Public Property SueldoIntegrado() As Double
        Get
            Return _sueldo_integrado
        End Get
        Set(ByVal value As Double)
            _sueldo_integrado = value
        End Set
    End Property

    Public Property SueldoVariable() As Double
        Get
            Return _sueldo_variable
        End Get
        Set(ByVal value As Double)
            _sueldo_variable = value
        End Set
    End Property

    Public Property SueldoInfonavit() As Double
        Get
            Return _sueldo_infonavit
        End Get
        Set(ByVal value As Double)
            _sueldo_infonavit = value
        End Set
    End Property

    ''' <summary>
    ''' New sets this to "", so it reads "" rather than Nothing on a fresh record.
    ''' </summary>
    Public Property TipoFactor() As String
        Get
            Return _tipo_factor
        End Get
        Set(ByVal value As String)
            _tipo_factor = value
        End Set
    End Property

    Public Property FactorIntegracion() As Double
        Get
            Return _factor_integracion
        End Get
        Set(ByVal value As Double)
            _factor_integracion = value
        End Set
    End Property

    ''' <summary>
    ''' New sets Activo to False, so a fresh record is inactive until assigned.
    ''' </summary>
    Public Property Activo() As Boolean
        Get
            Return _activo
        End Get
        Set(ByVal value As Boolean)
            _activo = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no format, length or case check. The same holds for Curp and
    ''' Afiliacion.
    ''' </summary>
    Public Property RFC() As String
        Get
            Return _rfc
        End Get
        Set(value As String)
            _rfc = value
        End Set
    End Property


    ''' <summary>
    ''' Backed by _CLAVE_NOMINA. It is Nothing until assigned because New does not set it.
    ''' </summary>
    Public Property ClaveTipoNomina() As String
        Get
            Return _CLAVE_NOMINA
        End Get
        Set(ByVal value As String)
            _CLAVE_NOMINA = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned. Nothing here checks the value against a list of shifts.
    ''' </summary>
    Public Property ClaveTurno() As String
        Get
            Return _CLAVE_TURNO
        End Get
        Set(ByVal value As String)
            _CLAVE_TURNO = value
        End Set
    End Property

    Public Property TipoPago() As String
        Get
            Return _tipo_pago
        End Get
        Set(ByVal value As String)
            _tipo_pago = value
        End Set
    End Property

    Public Property PTU() As String
        Get
            Return _ptu
        End Get
        Set(ByVal value As String)
            _ptu = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False. No amount is computed from this flag in this class.
    ''' </summary>
    Public Property CuotaSindical() As Boolean
        Get
            Return _cuota_sindical
        End Get
        Set(ByVal value As Boolean)
            _cuota_sindical = value
        End Set
    End Property

    Public Property ControlInterno() As String
        Get
            Return _control_interno
        End Get
        Set(ByVal value As String)
            _control_interno = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _cta_bancaria. It is Nothing until assigned, and any text is stored.
    ''' </summary>
    Public Property CuentaBancaria() As String
        Get
            Return _cta_bancaria
        End Get
        Set(ByVal value As String)
            _cta_bancaria = value
        End Set
    End Property

    Public Property Comisiones() As String
        Get
            Return _comisiones
        End Get
        Set(ByVal value As String)
            _comisiones = value
        End Set
    End Property

    ''' <summary>
    ''' Descanso1 and Descanso2 are separate texts. Nothing prevents both from holding the same
    ''' value.
    ''' </summary>
    Public Property Descanso1() As String
        Get
            Return _descanso1
        End Get
        Set(value As String)
            _descanso1 = value
        End Set
    End Property

    Public Property Descanso2() As String
        Get
            Return _descanso2
        End Get
        Set(value As String)
            _descanso2 = value
        End Set
    End Property

    ''' <summary>
    ''' Extra1, Extra2 and Extra3 are free texts with no format check, and each is Nothing until
    ''' assigned.
    ''' </summary>
    Public Property Extra1() As String
        Get
            Return _extra1
        End Get
        Set(value As String)
            _extra1 = value
        End Set
    End Property

    Public Property Extra2() As String
        Get
            Return _extra2
        End Get
        Set(value As String)
            _extra2 = value
        End Set
    End Property

    Public Property Extra3() As String
        Get
            Return _extra3
        End Get
        Set(value As String)
            _extra3 = value
        End Set
    End Property


    Public Property TipoTrabajador() As String
        Get
            Return _tipo_trabajador
        End Get
        Set(ByVal value As String)
            _tipo_trabajador = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned. Any text, including an empty string, is stored.
    ''' </summary>
    Public Property Afiliacion() As String
        Get
            Return _afiliacion
        End Get
        Set(ByVal value As String)
            _afiliacion = value
        End Set
    End Property

    Public Property Curp() As String
        Get
            Return _curp
        End Get
        Set(ByVal value As String)
            _curp = value
        End Set
    End Property


    Public Property Afore() As String
        Get
            Return _afore
        End Get
        Set(ByVal value As String)
            _afore = value
        End Set
    End Property


    Public Property UnidadMedica() As String
        Get
            Return _unidad_medica
        End Get
        Set(ByVal value As String)
            _unidad_medica = value
        End Set
    End Property


    ''' <summary>
    ''' Any Double is accepted. A fresh record reads 0.
    ''' </summary>
    Public Property AportacionVoluntaria() As Double
        Get
            Return _aportacion_voluntaria
        End Get
        Set(ByVal value As Double)
            _aportacion_voluntaria = value
        End Set
    End Property


    ''' <summary>
    ''' Held as a String, not a Boolean. Any text is stored unchanged.
    ''' </summary>
    Public Property SemanaReducida() As String
        Get
            Return _semana_reducida
        End Get
        Set(ByVal value As String)
            _semana_reducida = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _tipo_contratacion, which is a different field from the one TipoContrato uses.
    ''' </summary>
    Public Property TipoContratacion() As String
        Get
            Return _tipo_contratacion
        End Get
        Set(ByVal value As String)
            _tipo_contratacion = value
        End Set
    End Property

    ''' <summary>
    ''' Calle, Numero, Colonia, Estado and Poblacion each start at "" because New sets them.
    ''' </summary>
    Public Property Calle() As String
        Get
            Return _calle
        End Get
        Set(ByVal value As String)
            _calle = value
        End Set
    End Property

    Public Property Numero() As String
        Get
            Return _numero
        End Get
        Set(ByVal value As String)
            _numero = value
        End Set
    End Property

    Public Property Colonia() As String
        Get
            Return _colonia
        End Get
        Set(ByVal value As String)
            _colonia = value
        End Set
    End Property

    Public Property Estado() As String
        Get
            Return _estado
        End Get
        Set(ByVal value As String)
            _estado = value
        End Set
    End Property

    Public Property Poblacion() As String
        Get
            Return _poblacion
        End Get
        Set(ByVal value As String)
            _poblacion = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is accepted, including fractions and negatives.
    ''' </summary>
    Public Property CP() As Double
        Get
            ' The stored Double comes back unchanged. Example: 01000 assigned as a number reads
            ' back as 1000.
            Return _cp
        End Get
        Set(ByVal value As Double)
            _cp = value
        End Set
    End Property

    ''' <summary>
    ''' Telefono1 to Telefono3 start at "" and accept any text.
    ''' </summary>
    Public Property Telefono1() As String
        Get
            Return _telefono1
        End Get
        Set(ByVal value As String)
            _telefono1 = value
        End Set
    End Property

    Public Property Telefono2() As String
        Get
            Return _telefono2
        End Get
        Set(ByVal value As String)
            _telefono2 = value
        End Set
    End Property

    Public Property Telefono3() As String
        Get
            Return _telefono3
        End Get
        Set(ByVal value As String)
            _telefono3 = value
        End Set
    End Property


    ''' <summary>
    ''' Starts at "" and accepts any text.
    ''' </summary>
    Public Property Sexo() As String
        Get
            Return _sexo
        End Get
        Set(ByVal value As String)
            _sexo = value
        End Set
    End Property

    Public Property Escolaridad() As String
        Get
            Return _escolaridad
        End Get
        Set(ByVal value As String)
            _escolaridad = value
        End Set
    End Property

    Public Property Carrera() As String
        Get
            Return _carrera
        End Get
        Set(ByVal value As String)
            _carrera = value
        End Set
    End Property

    Public Property Nota() As String
        Get
            Return _nota
        End Get
        Set(ByVal value As String)
            _nota = value
        End Set
    End Property

    Public Property LugarNacimiento() As String
        Get
            Return _lugar_nacimiento
        End Get
        Set(ByVal value As String)
            _lugar_nacimiento = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at Date.MinValue. Nothing here computes an age or checks for a future date.
    ''' </summary>
    Public Property FechaNacimiento() As Date
        Get
            Return _fecha_nacimiento
        End Get
        Set(ByVal value As Date)
            _fecha_nacimiento = value
        End Set
    End Property

    Public Property Padre() As String
        Get
            Return _padre
        End Get
        Set(ByVal value As String)
            _padre = value
        End Set
    End Property

    Public Property Madre() As String
        Get
            Return _madre
        End Get
        Set(ByVal value As String)
            _madre = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the full name as paternal surname, maternal surname, then given name, each part
    ''' trimmed and joined by a single space. Example: Paterno " P ", Materno "M" and Nombre "N
    ''' " give "P M N". An empty Materno leaves two spaces, as in "P  N". Trim is called on all
    ''' three parts every time, so every part must be non-Nothing whenever any name setter runs.
    ''' New sets all three to "", so they can be set one at a time in any order.
    ''' </summary>
    Private Sub SetFullName()
        ' Trim affects only the ends of each part, so inner spaces stay. For example, Nombre "A
        ' B" keeps its two inner spaces in the result.
        _nombre_completo = _paterno.Trim + " " + _materno.Trim + " " + _nombre.Trim
    End Sub


#End Region




    ''' <summary>
    ''' The last property backed by a field that New initializes. It reads "" on a fresh record.
    ''' </summary>
    Public Property EstadoCivil() As String
        Get
            Return _estado_civil
        End Get
        Set(ByVal value As String)
            _estado_civil = value
        End Set
    End Property

    ''' <summary>
    ''' New does not set this field, so it reads Nothing on a fresh record. FolioCredito and the
    ''' other INFONAVIT values are independent of one another.
    ''' </summary>
    Public Property FolioCredito() As String
        Get
            Return _folio_credito
        End Get
        Set(ByVal value As String)
            _folio_credito = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _fecha_otorga_info. It reads Date.MinValue until assigned.
    ''' </summary>
    Public Property FechaOtorgamiento() As Date
        Get
            Return _fecha_otorga_info
        End Get
        Set(ByVal value As Date)
            _fecha_otorga_info = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _fecha_inicio_credito. Nothing orders it relative to FechaOtorgamiento.
    ''' </summary>
    Public Property FechaIniciaCredito() As Date
        Get
            Return _fecha_inicio_credito
        End Get
        Set(ByVal value As Date)
            _fecha_inicio_credito = value
        End Set
    End Property

    ''' <summary>
    ''' ValorCredito reads and writes _porciento_credito_info, and ValorBimestral uses
    ''' _porciento_credito_bim. A search by property name will not find these fields.
    ''' </summary>
    Public Property ValorCredito() As Double
        Get
            Return _porciento_credito_info
        End Get
        Set(ByVal value As Double)
            _porciento_credito_info = value
        End Set
    End Property

    ''' <summary>
    ''' Same behaviour as ValorCredito: the Double is stored exactly as given, with no scaling.
    ''' </summary>
    Public Property ValorBimestral() As Double
        Get
            Return _porciento_credito_bim
        End Get
        Set(ByVal value As Double)
            _porciento_credito_bim = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _tipo_credito_info. It starts at 0, and any Integer is stored.
    ''' </summary>
    Public Property TipoCredito() As Integer
        Get
            Return _tipo_credito_info
        End Get
        Set(ByVal value As Integer)
            _tipo_credito_info = value
        End Set
    End Property

    ''' <summary>
    ''' A Date that starts at Date.MinValue. No expiry check happens here.
    ''' </summary>
    Public Property TarjetaSalud() As Date
        Get
            Return _tarjeta_salud
        End Get
        Set(ByVal value As Date)
            _tarjeta_salud = value
        End Set
    End Property


    Public Property Nacionalidad() As String
        Get
            Return _nacionalidad
        End Get
        Set(ByVal value As String)
            _nacionalidad = value
        End Set
    End Property

    Public Property Induccion() As String
        Get
            Return _induccion
        End Get
        Set(ByVal value As String)
            _induccion = value
        End Set
    End Property

    Public Property Locker() As String
        Get
            Return _locker
        End Get
        Set(ByVal value As String)
            _locker = value
        End Set
    End Property

    Public Property Referencia() As String
        Get
            Return _referencia
        End Get
        Set(ByVal value As String)
            _referencia = value
        End Set
    End Property

    ''' <summary>
    ''' New does not set this field, so it starts False and the record is excluded until
    ''' assigned.
    ''' </summary>
    Public Property CalcularNomina() As Boolean
        Get
            Return _calcular_nomina
        End Get
        Set(ByVal value As Boolean)
            _calcular_nomina = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _vencimiento_fm3. It reads Date.MinValue until assigned.
    ''' </summary>
    Public Property VencimientoFM3() As Date
        Get
            Return _vencimiento_fm3
        End Get
        Set(ByVal value As Date)
            _vencimiento_fm3 = value
        End Set
    End Property

    Public Property LlamarAccidente() As String
        Get
            Return _llamar_accidente
        End Get
        Set(ByVal value As String)
            _llamar_accidente = value
        End Set
    End Property

    Public Property TelefonoAccidente() As String
        Get
            Return _telefono_accidente
        End Get
        Set(ByVal value As String)
            _telefono_accidente = value
        End Set
    End Property

    Public Property TipoSangre() As String
        Get
            Return _tipo_sangre
        End Get
        Set(ByVal value As String)
            _tipo_sangre = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is accepted, including negatives.
    ''' </summary>
    Public Property Puntuacion() As Double
        Get
            Return _puntuacion
        End Get
        Set(ByVal value As Double)
            _puntuacion = value
        End Set
    End Property

    Public Property Beneficiario1() As String
        Get
            Return _beneficiario1
        End Get
        Set(ByVal value As String)
            _beneficiario1 = value
        End Set
    End Property

    ''' <summary>
    ''' Setting 60 here and 60 in Porcentaje2 stores both values, with no total check.
    ''' </summary>
    Public Property Porcentaje1() As Double
        Get
            Return _porcentaje1
        End Get
        Set(ByVal value As Double)
            _porcentaje1 = value
        End Set
    End Property

    Public Property Beneficiario2() As String
        Get
            Return _beneficiario2
        End Get
        Set(ByVal value As String)
            _beneficiario2 = value
        End Set
    End Property

    Public Property Porcentaje2() As Double
        Get
            Return _porcentaje2
        End Get
        Set(ByVal value As Double)
            _porcentaje2 = value
        End Set
    End Property

    Public Property Beneficiario3() As String
        Get
            Return _beneficiario3
        End Get
        Set(ByVal value As String)
            _beneficiario3 = value
        End Set
    End Property
    Public Property Porcentaje3() As Double
        Get
            Return _porcentaje3
        End Get
        Set(ByVal value As Double)
            _porcentaje3 = value
        End Set
    End Property

    Public Property Beneficiario4() As String
        Get
            Return _beneficiario4
        End Get
        Set(ByVal value As String)
            _beneficiario4 = value
        End Set
    End Property
    Public Property Porcentaje4() As Double
        Get
            Return _porcentaje4
        End Get
        Set(ByVal value As Double)
            _porcentaje4 = value
        End Set
    End Property

    ''' <summary>
    ''' Declared apart from VencimientoFM3, but it behaves the same way: a Date stored as given that
    ''' starts at Date.MinValue.
    ''' </summary>
    Public Property VencimientoFM2() As Date
        Get
            Return _vencimiento_fm2
        End Get
        Set(ByVal value As Date)
            _vencimiento_fm2 = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is stored. A fresh record reads 0.
    ''' </summary>
    Public Property Desplazado() As Integer
        Get
            Return _desplazado
        End Get
        Set(ByVal value As Integer)
            _desplazado = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _oficio_pension. It starts at 0, and leading zeros are lost because the type is
    ''' Integer.
    ''' </summary>
    Public Property OficioPension() As Integer
        Get
            Return _oficio_pension
        End Get
        Set(ByVal value As Integer)
            _oficio_pension = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _inicio_pension. Nothing orders it against FechaOtorgaPension.
    ''' </summary>
    Public Property FechaInicioPension() As Date
        Get
            Return _inicio_pension
        End Get
        Set(ByVal value As Date)
            _inicio_pension = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is stored, including 0.
    ''' </summary>
    Public Property ValorPension() As Double
        Get
            Return _valor_pension
        End Get
        Set(ByVal value As Double)
            _valor_pension = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _otorga_pension. It starts at Date.MinValue.
    ''' </summary>
    Public Property FechaOtorgaPension() As Date
        Get
            Return _otorga_pension
        End Get
        Set(ByVal value As Date)
            _otorga_pension = value
        End Set
    End Property

    ''' <summary>
    ''' TipoPension and TratamientoPension are independent Integers that start at 0.
    ''' </summary>
    Public Property TipoPension() As Integer
        Get
            Return _tipo_pension
        End Get
        Set(ByVal value As Integer)
            _tipo_pension = value
        End Set
    End Property

    Public Property TratamientoPension() As Integer
        Get
            Return _tratamiento_pension
        End Get
        Set(ByVal value As Integer)
            _tratamiento_pension = value
        End Set
    End Property

    ''' <summary>
    ''' Start and end dates are set separately. Nothing here orders them or fills
    ''' _duracionContrato from them.
    ''' </summary>
    Public Property FechaInicioContrato() As Date
        Get
            Return _fecha_inicioContrato
        End Get
        Set(ByVal value As Date)
            _fecha_inicioContrato = value
        End Set
    End Property

    ''' <summary>
    ''' Can be set earlier than FechaInicioContrato. Nothing here rejects that order.
    ''' </summary>
    Public Property FechaFinContrato() As Date
        Get
            Return _fecha_finContrato
        End Get
        Set(ByVal value As Date)
            _fecha_finContrato = value
        End Set
    End Property


    ''' <summary>
    ''' Backed by _tipo_contrato, which is separate from the TipoContratacion value.
    ''' </summary>
    Public Property TipoContrato() As String
        Get
            Return _tipo_contrato
        End Get
        Set(ByVal value As String)
            _tipo_contrato = value
        End Set
    End Property

    ''' <summary>
    ''' Free text that starts as Nothing. It is not linked to any other field.
    ''' </summary>
    Public Property NombreConyugue() As String
        Get
            Return _nombre_conyugue
        End Get
        Set(ByVal value As String)
            _nombre_conyugue = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _fecha_conyugue. Nothing derives an age from it here.
    ''' </summary>
    Public Property FechaNacimientoConyugue() As Date
        Get
            Return _fecha_conyugue
        End Get
        Set(ByVal value As Date)
            _fecha_conyugue = value
        End Set
    End Property


    ''' <summary>
    ''' The two ages are independent. Nothing keeps HijoEdadMinima at or below HijoEdadMaxima.
    ''' </summary>
    Public Property HijoEdadMinima() As Integer
        Get
            Return _edad_minima
        End Get
        Set(ByVal value As Integer)
            _edad_minima = value
        End Set
    End Property

    ''' <summary>
    ''' Example: setting HijoEdadMinima to 10 and HijoEdadMaxima to 3 stores both values unchanged.
    ''' </summary>
    Public Property HijoEdadMaxima() As Integer
        Get
            Return _edad_maxima
        End Get
        Set(ByVal value As Integer)
            _edad_maxima = value
        End Set
    End Property

    ''' <summary>
    ''' Casa and Aficiones are free texts that start as Nothing.
    ''' </summary>
    Public Property Casa() As String
        Get
            Return _casa
        End Get
        Set(ByVal value As String)
            _casa = value
        End Set
    End Property

    Public Property Aficiones() As String
        Get
            Return _aficiones
        End Get
        Set(ByVal value As String)
            _aficiones = value
        End Set
    End Property


    ''' <summary>
    ''' FechaBaja, FechaImss, BajaEnPeriodo and the move fields are all set separately. None of
    ''' them is derived from another in this class.
    ''' </summary>
    Public Property FechaBaja() As Date
        Get
            Return _fecha_baja
        End Get
        Set(ByVal value As Date)
            _fecha_baja = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of FechaBaja. Both read Date.MinValue until assigned.
    ''' </summary>
    Public Property FechaImss() As Date
        Get
            Return _fecha_imss
        End Get
        Set(ByVal value As Date)
            _fecha_imss = value
        End Set
    End Property


    ''' <summary>
    ''' MotivoBaja and ClasificacionBaja are separate texts. Neither is checked against the other.
    ''' </summary>
    Public Property MotivoBaja() As String
        Get
            Return _motivo_baja
        End Get
        Set(ByVal value As String)
            _motivo_baja = value
        End Set
    End Property

    Public Property ClasificacionBaja() As String
        Get
            Return _clasificacion_baja
        End Get
        Set(ByVal value As String)
            _clasificacion_baja = value
        End Set
    End Property

    ''' <summary>
    ''' FechaNota and Descripcion_Nota are set separately. Setting one leaves the other unchanged.
    ''' </summary>
    Public Property FechaNota() As Date
        Get
            Return _fecha_nota
        End Get
        Set(ByVal value As Date)
            _fecha_nota = value
        End Set
    End Property

    Public Property Descripcion_Nota() As String
        Get
            Return _descripcion_nota
        End Get
        Set(ByVal value As String)
            _descripcion_nota = value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from ClavePuesto. Changing the position key does not set or clear this
    ''' cause.
    ''' </summary>
    Public Property CausaCambioPuesto() As String
        Get
            Return _cambio_puesto
        End Get
        Set(ByVal value As String)
            _cambio_puesto = value
        End Set
    End Property

    ''' <summary>
    ''' Benefit amounts are stored as given. Nothing here derives them from Antiguedad or from
    ''' any date.
    ''' </summary>
    Public Property PrestacionVacaciones() As Double
        Get
            Return _prestacion_vacaciones
        End Get
        Set(value As Double)
            _prestacion_vacaciones = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _prestacion_aguinaldo. It starts at 0.
    ''' </summary>
    Public Property PrestacionAguinaldo() As Double
        Get
            Return _prestacion_aguinaldo
        End Get
        Set(value As Double)
            _prestacion_aguinaldo = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _prestacion_prima. A search by the property name will not find this field.
    ''' </summary>
    Public Property PrestacionPrimaVacacional() As Double
        Get
            Return _prestacion_prima
        End Get
        Set(value As Double)
            _prestacion_prima = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is stored, with no link to any salary field.
    ''' </summary>
    Public Property PrestacionFondoAhorro() As Double
        Get
            Return _prestacion_fondoAhorro
        End Get
        Set(value As Double)
            _prestacion_fondoAhorro = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double is stored. A fresh record reads 0.
    ''' </summary>
    Public Property PrestacionVales() As Double
        Get
            Return _prestacion_vales
        End Get
        Set(value As Double)
            _prestacion_vales = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a Double and set directly. It is not computed from FechaIngreso or FechaAlta.
    ''' </summary>
    Public Property Antiguedad() As Double
        Get
            Return _antiguedad
        End Get
        Set(value As Double)
            _antiguedad = value
        End Set
    End Property

    ''' <summary>
    ''' Integer property over a Double field. The getter narrows implicitly, but only whole
    ''' values reach the field through this setter. DiasVacaciones, DiasDescanso,
    ''' DiasIncapacidad, DiasAusentismo, DiasPermiso and DiasDescansoVacaciones work the same
    ''' way.
    ''' </summary>
    Public Property DiasTrabajados() As Integer
        Get
            Return _dias_trabajados
        End Get
        Set(ByVal value As Integer)
            ' Widening from Integer to Double is exact, so the getter later returns the same whole
            ' number.
            _dias_trabajados = value
        End Set
    End Property

    Public Property DiasVacaciones() As Integer
        Get
            Return _dias_vacaciones
        End Get
        Set(ByVal value As Integer)
            _dias_vacaciones = value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as DiasTrabajados, over _dias_descanso.
    ''' </summary>
    Public Property DiasDescanso() As Integer
        Get
            Return _dias_descanso
        End Get
        Set(ByVal value As Integer)
            _dias_descanso = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of TipoIncapacidad. Setting a day count records no type.
    ''' </summary>
    Public Property DiasIncapacidad() As Integer
        Get
            Return _dias_incapacidad
        End Get
        Set(ByVal value As Integer)
            _dias_incapacidad = value
        End Set
    End Property

    ''' <summary>
    ''' The day counters are stored independently. Nothing here checks that their sum fits within a
    ''' period.
    ''' </summary>
    Public Property DiasAusentismo() As Integer
        Get
            Return _dias_ausentismo
        End Get
        Set(ByVal value As Integer)
            _dias_ausentismo = value
        End Set
    End Property

    Public Property DiasPermiso() As Integer
        Get
            Return _dias_permiso
        End Get
        Set(ByVal value As Integer)
            _dias_permiso = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _dias_descanso_vaca. A search by the property name will not find this field.
    ''' </summary>
    Public Property DiasDescansoVacaciones() As Integer
        Get
            Return _dias_descanso_vaca
        End Get
        Set(ByVal value As Integer)
            _dias_descanso_vaca = value
        End Set
    End Property

    ''' <summary>
    ''' BajaEnPeriodo_ starts False and changes only through this setter. It is not recomputed
    ''' from FechaBaja or Periodo.
    ''' </summary>
    Public Property BajaEnPeriodo() As Boolean
        Get
            Return BajaEnPeriodo_
        End Get
        Set(ByVal value As Boolean)
            BajaEnPeriodo_ = value
        End Set
    End Property

    ''' <summary>
    ''' UltimoMovimiento, FechaUltimoMov and FechaUltimoMovBaja are independent. Setting one
    ''' leaves the others unchanged.
    ''' </summary>
    Public Property UltimoMovimiento() As String
        Get
            Return Ultimo_Movimiento_
        End Get
        Set(ByVal value As String)
            Ultimo_Movimiento_ = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of FechaUltimoMovBaja. Both start at Date.MinValue.
    ''' </summary>
    Public Property FechaUltimoMov() As Date
        Get
            Return FechaUltimoMov_
        End Get
        Set(ByVal value As Date)
            FechaUltimoMov_ = value
        End Set
    End Property

    Public Property FechaUltimoMovBaja() As Date
        Get
            Return FechaUltimoMovBaja_
        End Get
        Set(ByVal value As Date)
            FechaUltimoMovBaja_ = value
        End Set
    End Property

    '####################################################################################################################################
    ' PROPIEDADES PARA VALIDAR CAMBIOS EN LOS CONCEPTOS DE PERCEPCIONES
    '####################################################################################################################################
    Public Property DVIG_anterior() As Double
        Get
            ' Each *_anterior property reads and writes its own Private Double, and each starts at
            ' 0 until set.
            Return _DVIG_anterior
        End Get
        Set(ByVal value As Double)
            _DVIG_anterior = value
        End Set
    End Property
    Public Property DIAS_anterior() As Double
        Get
            Return _DIAS_anterior
        End Get
        Set(ByVal value As Double)
            _DIAS_anterior = value
        End Set
    End Property
    Public Property DVAC_anterior() As Double
        Get
            Return _DVAC_anterior
        End Get
        Set(ByVal value As Double)
            _DVAC_anterior = value
        End Set
    End Property
    Public Property DPEND_anterior() As Double
        Get
            Return _DPEND_anterior
        End Get
        Set(ByVal value As Double)
            _DPEND_anterior = value
        End Set
    End Property
    Public Property PGR1_anterior() As Double
        Get
            Return _PGR1_anterior
        End Get
        Set(ByVal value As Double)
            _PGR1_anterior = value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given. No comparison with a current amount happens here.
    ''' </summary>
    Public Property IMP1_anterior() As Double
        Get
            Return _IMP1_anterior
        End Get
        Set(ByVal value As Double)
            _IMP1_anterior = value
        End Set
    End Property
    Public Property SUBS_anterior() As Double
        Get
            Return _SUBS_anterior
        End Get
        Set(ByVal value As Double)
            _SUBS_anterior = value
        End Set
    End Property
    Public Property SUBN_anterior() As Double
        Get
            Return _SUBN_anterior
        End Get
        Set(ByVal value As Double)
            _SUBN_anterior = value
        End Set
    End Property
    Public Property CRED_anterior() As Double
        Get
            Return _CRED_anterior
        End Get
        Set(ByVal value As Double)
            _CRED_anterior = value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given. A fresh record reads 0.
    ''' </summary>
    Public Property ISR_anterior() As Double
        Get
            Return _ISR_anterior
        End Get
        Set(ByVal value As Double)
            _ISR_anterior = value
        End Set
    End Property
    ''' <summary>
    ''' AJUSTE_anterior is backed by _AJUS_anterior. The property name and the field name
    ''' differ.
    ''' </summary>
    Public Property AJUSTE_anterior() As Double
        Get
            Return _AJUS_anterior
        End Get
        Set(ByVal value As Double)
            _AJUS_anterior = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by TipoIncapacidad_. It reads Nothing until assigned.
    ''' </summary>
    Public Property TipoIncapacidad() As String
        Get
            Return TipoIncapacidad_
        End Get
        Set(ByVal value As String)
            TipoIncapacidad_ = value
        End Set
    End Property

    '#########################################################################################################################################################
    ' Documentos
    '#########################################################################################################################################################
    Public Property DocActa() As Integer
        Get
            ' Each Doc property stores any Integer unchanged. Nothing here limits the values to
            ' particular codes.
            Return _doc_acta
        End Get
        Set(value As Integer)
            _doc_acta = value
        End Set
    End Property

    Public Property DocComprobante() As Integer
        Get
            Return _doc_comprobante
        End Get
        Set(value As Integer)
            _doc_comprobante = value
        End Set
    End Property

    Public Property DocCredencial() As Integer
        Get
            Return _doc_credencial
        End Get
        Set(value As Integer)
            _doc_credencial = value
        End Set
    End Property

    Public Property DocConstancia() As Integer
        Get
            Return _doc_constancia
        End Get
        Set(value As Integer)
            _doc_constancia = value
        End Set
    End Property

    Public Property DocImss() As Integer
        Get
            Return _doc_imss
        End Get
        Set(value As Integer)
            _doc_imss = value
        End Set
    End Property

    Public Property DocFotos() As Integer
        Get
            Return _doc_fotos
        End Get
        Set(value As Integer)
            _doc_fotos = value
        End Set
    End Property

    Public Property DocCurp() As Integer
        Get
            Return _doc_curp
        End Get
        Set(value As Integer)
            _doc_curp = value
        End Set
    End Property

    Public Property DocRfc() As Integer
        Get
            Return _doc_rfc
        End Get
        Set(value As Integer)
            _doc_rfc = value
        End Set
    End Property

    Public Property DocTarjeta() As Integer
        Get
            Return _doc_tarjeta
        End Get
        Set(value As Integer)
            _doc_tarjeta = value
        End Set
    End Property

    ''' <summary>
    ''' SINODocTarjeta uses its own field, independent of DocTarjeta. The other SINO properties
    ''' below follow the same pattern.
    ''' </summary>
    Public Property SINODocTarjeta() As Integer
        Get
            ' The SINO value and its Doc partner are never compared. For example, DocTarjeta 0 and
            ' SINODocTarjeta 1 can coexist.
            Return _doc_sinotarjeta
        End Get
        Set(value As Integer)
            _doc_sinotarjeta = value
        End Set
    End Property

    Public Property DocCroc() As Integer
        Get
            Return _doc_croc
        End Get
        Set(value As Integer)
            _doc_croc = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _doc_sinocroc and independent of DocCroc.
    ''' </summary>
    Public Property SINODocCroc() As Integer
        Get
            Return _doc_sinocroc
        End Get
        Set(value As Integer)
            _doc_sinocroc = value
        End Set
    End Property


    Public Property DocAntecedentes() As Integer
        Get
            Return _doc_antecedentes
        End Get
        Set(value As Integer)
            _doc_antecedentes = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _doc_sinoantecedentes and independent of DocAntecedentes.
    ''' </summary>
    Public Property SINODocAntecedentes() As Integer
        Get
            Return _doc_sinoantecedentes
        End Get
        Set(value As Integer)
            _doc_sinoantecedentes = value
        End Set
    End Property

    Public Property DocCartilla() As Integer
        Get
            Return _doc_cartilla
        End Get
        Set(value As Integer)
            _doc_cartilla = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _doc_sinocartilla and independent of DocCartilla.
    ''' </summary>
    Public Property SINODocCartilla() As Integer
        Get
            Return _doc_sinocartilla
        End Get
        Set(value As Integer)
            _doc_sinocartilla = value
        End Set
    End Property

    Public Property DocLicencia() As Integer
        Get
            Return _doc_licencia
        End Get
        Set(value As Integer)
            _doc_licencia = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _doc_sinolicencia and independent of DocLicencia.
    ''' </summary>
    Public Property SINODocLicencia() As Integer
        Get
            Return _doc_sinolicencia
        End Get
        Set(value As Integer)
            _doc_sinolicencia = value
        End Set
    End Property

    Public Property DocRetencion() As Integer
        Get
            Return _doc_retencion
        End Get
        Set(value As Integer)
            _doc_retencion = value
        End Set
    End Property

    Public Property DocLaborales() As Integer
        Get
            Return _doc_laborales
        End Get
        Set(value As Integer)
            _doc_laborales = value
        End Set
    End Property

    Public Property DocNogravidez() As Integer
        Get
            Return _doc_nogravidez
        End Get
        Set(value As Integer)
            _doc_nogravidez = value
        End Set
    End Property


    ''' <summary>
    ''' Follows the SINO pattern for _doc_sinonogravidez, but its name has no Doc prefix, so a
    ''' search for SINODoc will miss it.
    ''' </summary>
    Public Property SINONogravidez() As Integer
        Get
            Return _doc_sinonogravidez
        End Get
        Set(value As Integer)
            _doc_sinonogravidez = value
        End Set
    End Property

    Public Property DocInduccion() As Integer
        Get
            Return _doc_induccion
        End Get
        Set(value As Integer)
            _doc_induccion = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is stored. A fresh record reads 0.
    ''' </summary>
    Public Property DocPoliza() As Integer
        Get
            Return _doc_poliza
        End Get
        Set(value As Integer)
            _doc_poliza = value
        End Set
    End Property


    ''' <summary>
    ''' Only the first groups of fields get explicit starting values here. Every field not
    ''' listed keeps its type default: Strings and _imagen are Nothing, numbers are 0, Booleans
    ''' are False and Dates hold the Date default. Reading such a property before assigning it
    ''' returns that default.
    ''' </summary>
    Public Sub New()
        Me._ID = 0
        ' An empty key makes ClaveToNumber return 0 on a fresh record.
        Me._CLAVE_TRABAJADOR = ""
        ' All three name parts must be non-Nothing before any name setter runs, and these three
        ' assignments give each of them "".
        Me._nombre = ""
        Me._paterno = ""
        Me._materno = ""
        ' Writing "" directly gives an empty NombreCompleto. Calling SetFullName at this point
        ' would give two spaces instead.
        Me._nombre_completo = ""
        ' Assigning Nothing to a Date stores Date.MinValue, not a null. Checks for a missing
        ' date must compare against that value.
        Me._fecha_alta = Nothing
        Me._fecha_ingreso = Nothing
        ' Writes _planta, which no property exposes.
        Me._planta = Nothing
        ' Gives Fotografia "" while _imagen stays Nothing, so the two image values start in
        ' different empty states.
        Me._foto = ""


        '###################################################################################################
        '     CMM_CONTRATOS
        '###################################################################################################
        Me._CLAVE_COMPANIA = ""
        ' Each key starts at "". The first set of the matching Clave property therefore copies ""
        ' into its _old_ field.
        Me._CLAVE_SUCURSAL = ""
        Me._CLAVE_DEPTO = ""
        Me._CLAVE_PUESTO = ""
        Me._CLAVE_CENTRO = ""
        ' The four salaries and the integration factor start at 0.0, the same value as their type
        ' default.
        Me._sueldo_diario = 0.0
        Me._sueldo_integrado = 0.0
        Me._sueldo_variable = 0.0
        Me._sueldo_infonavit = 0.0
        Me._tipo_factor = ""
        Me._factor_integracion = 0.0
        ' Explicitly False, the same value as the Boolean default.
        Me._activo = False

        '####################################################################################################
        '   CMM_CONOCIMIENTO
        '####################################################################################################
        Me._calle = ""
        Me._numero = ""
        Me._colonia = ""
        Me._poblacion = ""
        Me._estado = ""
        ' Starts at 0, the same value as the Double default.
        Me._cp = 0.0
        Me._telefono1 = ""
        Me._telefono2 = ""
        Me._telefono3 = ""
        Me._sexo = ""
        Me._escolaridad = ""
        Me._carrera = ""
        Me._nota = ""
        Me._lugar_nacimiento = ""
        ' Starts at Date.MinValue, like every Date left unset.
        Me._fecha_nacimiento = Nothing
        Me._padre = ""
        Me._madre = ""
        ' The last assignment in New. Every field declared after _estado_civil keeps its type
        ' default.
        Me._estado_civil = ""

    End Sub

End Class
