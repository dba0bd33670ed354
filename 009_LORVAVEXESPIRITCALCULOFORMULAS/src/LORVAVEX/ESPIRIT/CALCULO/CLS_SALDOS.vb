' Describes one outstanding balance of a payroll concept for a worker (total, discount, interest,
' balance, active flag and row id). It also provides a loader that builds a worker's
' CLS_SALDOS_COLLECTION from the in-memory table gdtSALDOS. The loader filters that table by
' worker key, turns each matching row into an instance and adds it to the collection in row order.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows.Forms
Imports ConsoftLogic
Imports Espirit.INVERT
Imports Lorvavex.Sueldos
Imports LORVAVEX.ESPIRIT.CALCULO
Imports Procnasa.INVERT.CALCULOS
Imports ConsoftCore

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Public NotInheritable Class CLS_SALDOS

    Private _CLAVE_CONCEPTO As String
    Private _monto_total As Double
    Private _tipo_interes As String
    Private _interes As Double
    Private _descuento As Double
    Private _saldo As Double
    Private _activo As Boolean
    Private _ID As Integer

    Property ClaveConcepto() As String
        Get
            Return (_CLAVE_CONCEPTO)
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = value
        End Set
    End Property
    Property MontoTotal() As Double
        Get
            Return (_monto_total)
        End Get
        Set(ByVal Value As Double)
            _monto_total = Value
        End Set
    End Property
    Property Descuento() As Double
        Get
            Return (_descuento)
        End Get
        Set(ByVal Value As Double)
            _descuento = Value
        End Set
    End Property
    Property Interes() As Double
        Get
            Return (_interes)
        End Get
        Set(ByVal Value As Double)
            _interes = Value
        End Set
    End Property
    Property Saldo() As Double
        Get
            Return (_saldo)
        End Get
        Set(ByVal Value As Double)
            _saldo = Value
        End Set
    End Property
    Property Activo() As Boolean
        Get
            Return (_activo)
        End Get
        Set(ByVal Value As Boolean)
            _activo = Value
        End Set
    End Property

    Property Id() As Integer
        Get
            Return (_ID)
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults are an empty key, zero amounts, id 0 and Activo True; the loader never sets Activo,
    ''' so every loaded balance stays active.
    ''' </summary>
    Public Sub New()
        _CLAVE_CONCEPTO = ""
        _monto_total = 0
        _interes = 0
        _descuento = 0
        _saldo = 0
        _activo = True
        _ID = 0
    End Sub

    Public Shared Function GetTrabajadorSaldosToCalculo(ByVal ClaveTrabajador As String) As CLS_SALDOS_COLLECTION

        Try
            Dim drSaldo As DataRow
            Dim dtSaldos() As DataRow

            Dim tSaldos As New CLS_SALDOS_COLLECTION
            tSaldos.ClaveTrabajador = ClaveTrabajador

            ' Doubling apostrophes keeps the key a literal in the DataTable filter, so worker key
            ' AB'C becomes CLAVE_TRABAJADOR = 'AB''C'. The key is trimmed here but stored
            ' untrimmed on the collection.
            dtSaldos = gdtSALDOS.Select("CLAVE_TRABAJADOR = '" & ClaveTrabajador.Trim.Replace("'", "''") & "'")

            ' With no matching rows, the empty collection is still returned with its worker key
            ' set.
            If dtSaldos.Length > 0 Then
                tSaldos.ClaveTrabajador = ClaveTrabajador
                Dim mSaldos As CLS_SALDOS
                For Each drSaldo In dtSaldos

                    mSaldos = New CLS_SALDOS
                    ' A DBNull column falls back to an empty key or 0, and column importe feeds
                    ' MontoTotal. IIf evaluates both branches, so every column named here must
                    ' exist in gdtSALDOS or the row lookup throws.
                    mSaldos.ClaveConcepto = IIf(Not IsDBNull(drSaldo("CLAVE_CONCEPTO")), drSaldo("CLAVE_CONCEPTO"), "")
                    mSaldos.MontoTotal = IIf(Not IsDBNull(drSaldo("importe")), drSaldo("importe"), 0)
                    mSaldos.Descuento = IIf(Not IsDBNull(drSaldo("descuento")), drSaldo("descuento"), 0)
                    mSaldos.Saldo = IIf(Not IsDBNull(drSaldo("saldo")), drSaldo("saldo"), 0)
                    mSaldos.Interes = IIf(Not IsDBNull(drSaldo("interes")), drSaldo("interes"), 0)
                    mSaldos.Id = IIf(Not IsDBNull(drSaldo("id")), drSaldo("id"), 0)

                    tSaldos.Add(mSaldos)

                Next
            End If

            Return tSaldos

        Catch ex As Exception

            ' On any failure the error is shown in a message box and the function ends without a
            ' Return, so the caller gets Nothing.
            MessageBox.Show("CLS_SALDOS.GetTrabajadorSaldosToCalculo" & ex.Message)

        End Try
    End Function


End Class
End Namespace
