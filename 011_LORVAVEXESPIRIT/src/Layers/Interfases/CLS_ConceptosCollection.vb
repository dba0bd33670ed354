' Non-generic IList over a private ArrayList that holds CLS_ConceptoInfo items. Most members
' forward directly to the ArrayList. A string-keyed default indexer adds lookup and replacement by
' Clave. Add accepts any object, but both indexers cast items to CLS_ConceptoInfo, so a different
' type fails when it is read back.
Namespace Layers.Interfases
    Public Class CLS_ConceptosCollection
        Implements IList

        Private _ITEMS As New ArrayList

        ''' <summary>
        ''' Copies items one by one starting at index. If the target array is too short, SetValue
        ''' throws partway through.
        ''' </summary>
        Public Overloads Sub CopyTo(ByVal array As [Array], ByVal index As Integer) Implements ICollection.CopyTo
            Dim xItem As Object

            For Each xItem In _ITEMS
                array.SetValue(xItem, index)
                index = index + 1
            Next

        End Sub

        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return _ITEMS.Count
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                ' The collection itself serves as the lock object.
                Return Me
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ITEMS.GetEnumerator()
        End Function

        Public Function Add(ByVal value As Object) As Integer Implements IList.Add
            Return _ITEMS.Add(value)
        End Function


        Public Sub Clear() Implements IList.Clear
            _ITEMS.Clear()
        End Sub

        Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return _ITEMS.Contains(value)
        End Function

        Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return _ITEMS.IndexOf(value)
        End Function


        Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            _ITEMS.Insert(index, value)
        End Sub

        Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                ' A plain ArrayList created with New is not fixed-size, so this is False; the same
                ' holds for IsReadOnly.
                Return _ITEMS.IsFixedSize
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return _ITEMS.IsReadOnly
            End Get
        End Property


        Default Public Property Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                ' Throws InvalidCastException if the stored item is not a CLS_ConceptoInfo.
                Return CType(_ITEMS(index), CLS_ConceptoInfo)
            End Get
            Set(ByVal Value As Object)
                _ITEMS(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' The match ignores case and outer spaces, so " ab " finds "AB". The first match wins.
        ''' With no match the getter returns Nothing, and a Nothing key throws
        ''' NullReferenceException.
        ''' </summary>
        Default Public Property Item(ByVal Clave As String) As CLS_ConceptoInfo
            Get
                Dim xItem0 As Object
                Dim xItem As CLS_ConceptoInfo

                For Each xItem0 In _ITEMS
                    xItem = DirectCast(xItem0, CLS_ConceptoInfo)

                    If Clave.ToUpper.Trim = xItem.Clave.ToUpper.Trim Then
                        Return xItem
                    End If
                Next

            End Get
            Set(ByVal Value As CLS_ConceptoInfo)
                Dim xItem As CLS_ConceptoInfo
                Dim xItem0 As Object

                For Each xItem0 In _ITEMS
                    xItem = DirectCast(xItem0, CLS_ConceptoInfo)

                    If Clave.ToUpper.Trim = xItem.Clave.ToUpper.Trim Then
                        ' Replaces the item at its current position. Exit For is required because
                        ' changing the ArrayList during For Each makes the next MoveNext throw
                        ' InvalidOperationException. If no key matches, nothing is added.
                        _ITEMS(_ITEMS.IndexOf(xItem0)) = Value
                        Exit For
                    End If
                Next
            End Set
        End Property


        Public Sub Remove(ByVal value As Object) Implements IList.Remove
            ' Removes only the first equal item and does nothing if the item is absent.
            _ITEMS.Remove(value)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            _ITEMS.RemoveAt(index)
        End Sub

    End Class


End Namespace
