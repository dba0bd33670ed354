' Carries a record of ten values as a plain data object: three integer ids, a concept key string,
' five Double amounts and a Boolean flag. Each public property reads and writes its matching
' private field directly, with no validation or conversion. The nested DataBaseFieldName class
' gives one column-name string per property, spelled exactly like the property.
Imports Procnasa
Imports Procnasa.Tools




Namespace Entity
    Public Class CLS_RequisicionResFiniquitoInfo

#Region "Miembros Privados"
        ''' <summary>
        ''' The constructor assigns nothing, so until set the Integer and Double fields are 0,
        ''' m_CAPTURADO is False and the concept key is Nothing.
        ''' </summary>
        Private m_ID As Integer
        Private m_ID_FINIQUITO As Integer
        ''' <summary>
        ''' Unlike the other fields this one uses an uppercase M prefix; the CLAVE_CONCEPTO property
        ''' is its only reader and writer.
        ''' </summary>
        Private M_CLAVE_CONCEPTO As String
        Private m_CAP1 As Double
        Private m_CAP2 As Double
        Private m_CAP3 As Double
        Private m_TOTAL As Double
        Private m_EXENTO As Double
        Private m_CAPTURADO As Boolean
        Private m_ID_PRESTAMO As Integer

#End Region

#Region "Constructores"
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

        Public Property ID_FINIQUITO As Integer
            Get
                Return Me.m_ID_FINIQUITO
            End Get
            Set(value As Integer)
                Me.m_ID_FINIQUITO = value
            End Set
        End Property

        Public Property CLAVE_CONCEPTO As String
            Get
                Return Me.M_CLAVE_CONCEPTO
            End Get
            Set(value As String)
                Me.M_CLAVE_CONCEPTO = value
            End Set
        End Property

        Public Property CAP1 As Double
            Get
                Return Me.m_CAP1
            End Get
            Set(value As Double)
                Me.m_CAP1 = value
            End Set
        End Property

        Public Property CAP2 As Double
            Get
                Return Me.m_CAP2
            End Get
            Set(value As Double)
                Me.m_CAP2 = value
            End Set
        End Property

        Public Property CAP3 As Double
            Get
                Return Me.m_CAP3
            End Get
            Set(value As Double)
                Me.m_CAP3 = value
            End Set
        End Property

        ''' <summary>
        ''' TOTAL is stored exactly as given; nothing here computes it from CAP1 to CAP3 or checks
        ''' it against EXENTO.
        ''' </summary>
        Public Property TOTAL As Double
            Get
                Return Me.m_TOTAL
            End Get
            Set(value As Double)
                Me.m_TOTAL = value
            End Set
        End Property

        Public Property EXENTO As Double
            Get
                Return Me.m_EXENTO
            End Get
            Set(value As Double)
                Me.m_EXENTO = value
            End Set
        End Property

        Public Property CAPTURADO As Boolean
            Get
                Return Me.m_CAPTURADO
            End Get
            Set(value As Boolean)
                Me.m_CAPTURADO = value
            End Set
        End Property

        ''' <summary>
        ''' An unassigned ID_PRESTAMO reads as 0, so a stored 0 cannot be told apart from a value
        ''' never set.
        ''' </summary>
        Public Property ID_PRESTAMO As Integer
            Get
                Return Me.m_ID_PRESTAMO
            End Get
            Set(value As Integer)
                Me.m_ID_PRESTAMO = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Each constant equals its property name letter for letter; if a column is renamed, the
        ''' constant must change while the property can keep its name.
        ''' </summary>
        Public Class DataBaseFieldName
            Public Const ID As String = "ID"
            Public Const ID_FINIQUITO As String = "ID_FINIQUITO"
            Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO"
            Public Const CAP1 As String = "CAP1"
            Public Const CAP2 As String = "CAP2"
            Public Const CAP3 As String = "CAP3"
            Public Const TOTAL As String = "TOTAL"
            Public Const EXENTO As String = "EXENTO"
            Public Const CAPTURADO As String = "CAPTURADO"
            Public Const ID_PRESTAMO As String = "ID_PRESTAMO"

        End Class

    End Class

End Namespace
