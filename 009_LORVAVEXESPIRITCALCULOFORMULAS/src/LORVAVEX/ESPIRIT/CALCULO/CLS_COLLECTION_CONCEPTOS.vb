' Holds the payroll concepts (CLS_CONCEPTO objects) computed for one worker in an untyped
' ArrayList and exposes them through ICollection and IList, plus lookup by concept key. The key
' indexer and IndexOf by name compare trimmed, upper-cased keys, so " 51d" finds "51D". The worker
' key must be set before Update is called. Update walks the concepts and writes an incidence for
' each one that qualifies. After that loop, and only once, it calls NetosEnCeros and
' ActualizaEstadoCalculado for that worker, the current period and the company.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Procnasa.INVERT.CALCULOS
Imports Lorvavex.Sueldos
Imports LORVAVEX.ESPIRIT.CALCULO
Imports ConsoftCore
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Public Class CLS_COLLECTION_CONCEPTOS : Implements ICollection, IList

    ''' <summary>
    ''' Numeric worker id, kept apart from the string worker key that Update sends with every write.
    ''' </summary>
    Private nid_trabajador As Integer
    Private _clave_trabajador As String
    ''' <summary>
    ''' Add and Insert accept any Object, but the indexers and Update cast each item to
    ''' CLS_CONCEPTO, so any other type fails there with InvalidCastException.
    ''' </summary>
    Private _ITEMS As New ArrayList()

    Public Property Trabajador As Integer
        Get
            Return nid_trabajador
        End Get
        Set(ByVal Value As Integer)
            nid_trabajador = Value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return _ITEMS.Count()
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean _
                Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns the collection itself as the lock object; IsSynchronized is False and no member
    ''' takes a lock, so callers that share the list across threads must lock on SyncRoot.
    ''' </summary>
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            Return _ITEMS.IsFixedSize
        End Get

    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            Return _ITEMS.IsReadOnly
        End Get

    End Property

    Default Public Property Item(ByVal index As Integer) As Object _
               Implements IList.Item

        Get
            Return CType(_ITEMS.Item(index), CLS_CONCEPTO)
        End Get
        Set(ByVal Value As Object)
            _ITEMS.Item(index) = Value
        End Set
    End Property

    Default Public Property Item(ByVal clave As String) As CLS_CONCEPTO
        Get

            ' Returns the first concept whose trimmed, upper-cased key matches, or Nothing when
            ' none does; a Nothing key throws on ToUpper.
            Dim mITEM As CLS_CONCEPTO
            For Each mITEM In _ITEMS
                If (clave.ToUpper.Trim = mITEM.Clave.ToUpper.Trim) Then
                    Return mITEM
                End If
            Next

        End Get
        Set(ByVal Value As CLS_CONCEPTO)
            ' Unlike the getter, the setter keeps scanning and replaces every matching entry, and
            ' adds nothing when no key matches.
            Dim mITEM As CLS_CONCEPTO
            For i As Integer = 0 To _ITEMS.Count - 1
                mITEM = CType(_ITEMS(i), CLS_CONCEPTO)
                If (clave.ToUpper.Trim = mITEM.Clave.ToUpper.Trim) Then
                    _ITEMS(i) = Value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Copies items in list order starting at index; the target array needs Count free slots from
    ''' there, or SetValue throws.
    ''' </summary>
    Public Sub CopyTo(ByVal array As Array, _
        ByVal index As Integer) Implements ICollection.CopyTo

        Dim o As Object

        For Each o In _ITEMS
            array.SetValue(o, index)
            index += 1
        Next o

    End Sub

    Public Sub Clear() Implements IList.Clear
        _ITEMS.Clear()
    End Sub

    Public Sub Insert(ByVal index As Integer, _
                  ByVal value As Object) Implements IList.Insert

        _ITEMS.Insert(index, value)

    End Sub

    Public Sub Remove(ByVal value As Object) Implements IList.Remove
        _ITEMS.Remove(value)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        _ITEMS.RemoveAt(index)
    End Sub

    Public Function IndexOf(ByVal mCONCEPTO As CLS_CONCEPTO) As Integer
        Return _ITEMS.IndexOf(mCONCEPTO)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements _
                ICollection.GetEnumerator

        Return _ITEMS.GetEnumerator()

    End Function ' GetEnumerator() 
    ''' <summary>
    ''' Gives the position of the first concept with the same trimmed, upper-cased key, or -1; with
    ''' keys A and 51D and the name "51d", it returns 1.
    ''' </summary>
    Public Function IndexOf(ByVal NombreConcepto As String) As Integer

        Dim mITEM As CLS_CONCEPTO

        Dim index As Integer = 0

        For Each mITEM In _ITEMS

            If (mITEM.Clave.ToUpper.Trim = NombreConcepto.ToUpper.Trim) Then Return (index)
            index += 1
        Next mITEM

        Return (-1)
    End Function

    Public Function Add(ByVal value As Object) As Integer Implements IList.Add

        Return (_ITEMS.Add(value))

    End Function

    Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
        Return _ITEMS.Contains(value)

    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf

        Return _ITEMS.IndexOf(value)
    End Function

    Function Update(ByVal CveEmpresa As String, ByVal TipoNomina As String) As Integer
        Dim mCONCEPTO As CLS_CONCEPTO
        For Each mCONCEPTO In _ITEMS
            ' Concept 51D, and 890Z when Cap3 is 1, are written even when their total is zero; any
            ' other concept is written only when its Total is non-zero or it was captured.
            If mCONCEPTO.Clave.Trim() = "51D" Or (mCONCEPTO.Clave.Trim = "890Z" And mCONCEPTO.Cap3 = 1) Then
                mCONCEPTO.UpdateIncidencia(_clave_trabajador, CveEmpresa.Trim)
            Else
                If mCONCEPTO.Total <> 0 Or (mCONCEPTO.Capturado) Then mCONCEPTO.UpdateIncidencia(_clave_trabajador, CveEmpresa.Trim)

            End If

        Next
        ' Runs after the loop, so it follows every incidence write; it trims the worker key, which
        ' UpdateIncidencia received untrimmed, and it uses the shared current period
        ' g_PERIODO_ACTUAL.
        mCONCEPTO.NetosEnCeros(_clave_trabajador.Trim, g_PERIODO_ACTUAL.Trim, CveEmpresa.Trim, TipoNomina.Trim)
        mCONCEPTO.ActualizaEstadoCalculado(_clave_trabajador.Trim, g_PERIODO_ACTUAL.Trim, "N", CveEmpresa.Trim)


    End Function


End Class
End Namespace
