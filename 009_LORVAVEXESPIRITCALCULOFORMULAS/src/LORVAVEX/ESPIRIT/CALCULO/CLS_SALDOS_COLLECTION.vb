' Holds the outstanding balances (CLS_SALDOS) of one worker in an untyped ArrayList and exposes
' them through IList, plus a lookup by concept key. CLS_SALDOS.GetTrabajadorSaldosToCalculo sets
' the worker key and fills the list with Add; callers then read balances by position or by
' concept. Concept lookups compare trimmed, upper-cased keys, so " ab " matches "AB".
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Procnasa.INVERT.CALCULOS
Imports Lorvavex.Sueldos
Imports LORVAVEX.ESPIRIT.CALCULO
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Public Class CLS_SALDOS_COLLECTION : Implements IList

    Private _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' Add and Insert accept any Object, while the indexers cast to CLS_SALDOS and fail with
    ''' InvalidCastException on anything else.
    ''' </summary>
    Private _ITEMS As New ArrayList()

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies items in list order from index onward; the target array needs Count free slots there,
    ''' or SetValue throws.
    ''' </summary>
    Public Sub CopyTo(ByVal array As Array, _
         ByVal index As Integer) Implements ICollection.CopyTo

        Dim o As Object
        For Each o In _ITEMS
            array.SetValue(o, index)
            index += 1
        Next o
    End Sub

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


    Public Function GetEnumerator() As IEnumerator _
        Implements ICollection.GetEnumerator
        Return _ITEMS.GetEnumerator()
    End Function 'GetEnumerator()

    Public Function Add(ByVal value As Object) As Integer Implements IList.Add
        Return _ITEMS.Add(value)
    End Function
    Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
        Return _ITEMS.Contains(value)
    End Function
    Public Sub Clear() Implements IList.Clear
        _ITEMS.Clear()
    End Sub
    ''' <summary>
    ''' ArrayList.IndexOf uses Equals, and CLS_SALDOS does not override it, so the match is by
    ''' reference: two balances with equal fields are still distinct.
    ''' </summary>
    Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
        Return _ITEMS.IndexOf(value)
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
        _ITEMS.Insert(index, value)
    End Sub

    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            IsFixedSize = _ITEMS.IsFixedSize
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            Return _ITEMS.IsReadOnly
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return (CType(_ITEMS.Item(index), CLS_SALDOS))
        End Get
        Set(ByVal Value As Object)
            _ITEMS.Item(index) = Value
        End Set
    End Property
    Default Public Property Item(ByVal ClaveConcepto As String) As CLS_SALDOS
        Get

            ' Returns the first balance with a matching key, or Nothing when none matches; a
            ' Nothing key throws on ToUpper. With keys X and Y, a lookup of " y" returns the
            ' second.
            Dim mITEM As CLS_SALDOS
            For Each mITEM In _ITEMS
                If (mITEM.ClaveConcepto.ToUpper.Trim = ClaveConcepto.ToUpper.Trim) Then
                    Return mITEM
                End If
            Next

        End Get
        Set(ByVal Value As CLS_SALDOS)
            Dim mITEM As CLS_SALDOS
            For Each mITEM In _ITEMS
                If (mITEM.ClaveConcepto.ToUpper.Trim = ClaveConcepto.ToUpper.Trim) Then
                End If
            Next
        End Set
    End Property

    Public Sub Remove(ByVal value As Object) Implements IList.Remove
        _ITEMS.Remove(value)
    End Sub


    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        _ITEMS.RemoveAt(index)
    End Sub

End Class
End Namespace
