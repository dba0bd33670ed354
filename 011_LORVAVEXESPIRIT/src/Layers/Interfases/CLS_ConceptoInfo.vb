' Carries one pay concept between layers as a property bag holding an identity and key,
' descriptive text, amount fields, ordering and configuration values, and flags. Four capture
' slots are reachable under two sets of names: CapN and the alternates Dias, Horas, Monto and
' Porcentaje. Callers using either naming therefore read and write the same values. Amounts are
' rounded when assigned, not when read. No property derives one value from another, so keeping
' Total, Exento, Gravado and the captures consistent is left to the code that fills the object.
Namespace Layers.Interfases

    ''' <summary>
    ''' One pay concept, with its amounts for a capture. The amount setters round to 2 decimals
    ''' using Math.Round's default to-even rule: 0.125 is stored as 0.12 and 0.375 as 0.38.
    ''' </summary>
    Public Class CLS_ConceptoInfo
        Private _ID As Integer
        Private _CLAVE_CONCEPTO As String
        Private _descripcion As String
        ''' <summary>
        ''' _cap1 to _cap4 are each reachable through two properties, and the last write through
        ''' either name wins.
        ''' </summary>
        Private _cap1 As Double
        Private _cap2 As Double
        Private _cap3 As Double
        Private _cap4 As Double
        ''' <summary>
        ''' _total, _exento and _gravado are independent fields, and none is recalculated when a
        ''' capture changes.
        ''' </summary>
        Private _total As Double
        Private _saldo As Double
        Private _exento As Double
        Private _gravado As Double
        ''' <summary>
        ''' _tipo stays Nothing until TipoConcepto is assigned, since trimming happens only in the
        ''' setter.
        ''' </summary>
        Private _tipo As String
        ''' <summary>
        ''' Boolean flags start False and numeric fields start at 0 until a caller assigns them.
        ''' </summary>
        Private _capturado As Boolean
        Private _ordenInsert As Integer
        Private _frecuencia As String
        Private _reglamento As Integer
        Private _totaliza As Boolean
        Private _impresion As Boolean
        Private _is_manejaSaldo As Boolean
        Private _is_restaSaldo As Boolean

        Public Property Id() As Integer
            Get
                Return (_ID)
            End Get
            Set(ByVal Value As Integer)
                _ID = Value
            End Set
        End Property

        Public Property Clave() As String
            Get
                Return _CLAVE_CONCEPTO
            End Get
            Set(ByVal Value As String)
                ' Stored as given, so Nothing and surrounding spaces are kept, unlike
                ' TipoConcepto.
                _CLAVE_CONCEPTO = Value
            End Set
        End Property

        Public Property Descripcion() As String
            Get
                Return _descripcion
            End Get
            Set(ByVal Value As String)
                _descripcion = Value
            End Set
        End Property

        Public Property Cap1() As Double
            Get
                Return _cap1
            End Get
            Set(ByVal Value As Double)
                ' Rounding happens on assignment, so reading the value back can differ from what
                ' was set. For example, setting 1.005 stores 1.0.
                _cap1 = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Cap2() As Double
            Get
                Return _cap2
            End Get
            Set(ByVal Value As Double)
                ' Uses the same to-even rounding as Cap1: 10.125 is scaled to 1012.5, which rounds
                ' to the even 1012, so 10.12 is stored.
                _cap2 = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Cap3() As Double
            Get
                Return _cap3
            End Get
            Set(ByVal Value As Double)
                ' A later assignment to Monto overwrites this value, and a later assignment here
                ' overwrites Monto.
                _cap3 = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Cap4() As Double
            Get
                Return _cap4
            End Get
            Set(ByVal Value As Double)
                _cap4 = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Total() As Double
            Get
                Return _total
            End Get
            Set(ByVal Value As Double)
                ' Total is rounded on its own and is never refreshed from Cap1 to Cap4 here.
                _total = Math.Round(Value, 2)
            End Set
        End Property

        Public Property TipoConcepto() As String
            Get
                Return _tipo
            End Get
            Set(ByVal Value As String)
                ' Stored trimmed. Assigning Nothing throws NullReferenceException.
                _tipo = Value.Trim()
            End Set
        End Property

        Public Property Exento() As Double
            Get
                Return _exento
            End Get
            Set(ByVal Value As Double)
                _exento = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Gravado() As Double
            Get
                Return _gravado
            End Get
            Set(ByVal Value As Double)
                ' Exento and Gravado round separately, so their sum can differ from Total by a
                ' cent. Assigning 0.125 to each stores 0.12 and 0.12, which total 0.24, while a
                ' Total assigned 0.25 stays 0.25.
                _gravado = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Saldo() As Double
            Get
                Return _saldo
            End Get
            Set(ByVal Value As Double)
                ' Unlike the other amounts, Saldo is stored exactly as given, without rounding to
                ' 2 decimals.
                _saldo = Value
            End Set
        End Property

        Public Property IsManejaSaldo() As Boolean
            Get
                Return _is_manejaSaldo
            End Get
            Set(ByVal Value As Boolean)
                ' Stored only; setting this or IsRestaSaldo does not alter Saldo anywhere in this
                ' class.
                _is_manejaSaldo = Value
            End Set
        End Property


        Public Property IsRestaSaldo() As Boolean
            Get
                Return _is_restaSaldo
            End Get
            Set(ByVal Value As Boolean)
                _is_restaSaldo = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the ordeninsert column. It is separate from the list position in the collection.
        ''' </summary>
        Public Property Orden() As Integer
            Get
                Return _ordenInsert
            End Get
            Set(ByVal Value As Integer)
                ' Only stored here; any ordering by this value is up to callers.
                _ordenInsert = Value
            End Set
        End Property

        Public Property Capturado() As Boolean
            Get
                Return _capturado
            End Get
            Set(ByVal Value As Boolean)
                _capturado = Value
            End Set
        End Property
        Public Property Frecuencia() As String
            Get
                Return _frecuencia
            End Get
            Set(ByVal Value As String)
                ' Stored untrimmed and unvalidated, unlike TipoConcepto.
                _frecuencia = Value
            End Set
        End Property

        Public Property Reglamento() As Integer
            Get
                Return _reglamento
            End Get
            Set(ByVal Value As Integer)
                ' Kept as a plain integer, with no range enforced here.
                _reglamento = Value
            End Set
        End Property

        Public Property Impresion() As Boolean
            Get
                Return _impresion
            End Get
            Set(ByVal Value As Boolean)
                _impresion = Value
            End Set
        End Property

        ''' <summary>
        ''' Totaliza and Impresion are plain flags with no effect inside this class.
        ''' </summary>
        Public Property Totaliza() As Boolean
            Get
                Return _totaliza
            End Get
            Set(ByVal Value As Boolean)
                _totaliza = Value
            End Set
        End Property


        '-----NOMENCLATURAS ALTERNAS---------------------------------------------
        Public Property Dias() As Double
            Get
                ' Dias shares storage with Cap1. Setting either one changes both.
                Return _cap1
            End Get
            Set(ByVal Value As Double)
                ' Rounds exactly as the Cap1 setter does, so assigning 3.5 to Dias and then
                ' reading Cap1 returns 3.5.
                _cap1 = Math.Round(Value, 2)
            End Set
        End Property
        Public Property Horas() As Double
            Get
                ' Horas shares storage with Cap2.
                Return _cap2
            End Get
            Set(ByVal Value As Double)
                ' Assigning Horas replaces whatever Cap2 held, because there is no separate hours
                ' value.
                _cap2 = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Monto() As Double
            Get
                ' Monto shares storage with Cap3.
                Return _cap3
            End Get
            Set(ByVal Value As Double)
                ' Uses the same rounding as Cap3, so Monto and Cap3 can never disagree.
                _cap3 = Math.Round(Value, 2)
            End Set
        End Property

        Public Property Porcentaje() As Double
            Get
                ' Porcentaje shares storage with Cap4 and is rounded to 2 decimals like it.
                Return _cap4
            End Get
            Set(ByVal Value As Double)
                ' A value with more than 2 decimals loses precision here: 12.375 is scaled to
                ' 1237.5, which rounds to the even 1238, so 12.38 is stored.
                _cap4 = Math.Round(Value, 2)
            End Set
        End Property

    End Class
End Namespace
