' Keeps the week entries built by CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo, together with
' the employee key they belong to. It implements IList by forwarding most members to a private
' ArrayList, so items stay in insertion order and Add accepts any object. Reads by integer index
' are cast back to CLS_TIEMPoEXTRA, and a second indexer looks entries up by ClaveConcepto.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO

   Public Class CLS_TIEMPoEXTRA_COLLECTION
      Implements IList
      Private _CLAVE_TRABAJADOR As String
      ''' <summary>
      ''' Items are stored untyped; only the two indexers give a typed view of them.
      ''' </summary>
      Private _ITEMS As New ArrayList

      ''' <summary>
      ''' Copies items in list order into array, starting at index and advancing one slot per item.
      ''' Array.SetValue throws when the array is too short or its element type does not fit.
      ''' </summary>
      Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
         Dim item As Object
         For Each item In _ITEMS
            array.SetValue(item, index)
            index = index + 1
         Next
      End Sub

      Public Property ClaveTrabajador() As String
         Get
            Return Me._CLAVE_TRABAJADOR
         End Get
         Set(ByVal Value As String)
            Me._CLAVE_TRABAJADOR = Value
         End Set
      End Property

      Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
         Get
            Return _ITEMS.Count
         End Get
      End Property

      Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
         Return _ITEMS.GetEnumerator
      End Function

      Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
         Return _ITEMS.Add(value)
      End Function

      Public Sub Clear() Implements System.Collections.IList.Clear
         _ITEMS.Clear()
      End Sub

      Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
         Return _ITEMS.Contains(value)
      End Function

      Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
         Return _ITEMS.IndexOf(value)
      End Function

      Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
         _ITEMS.Insert(index, value)
      End Sub

      Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
         Get
            Return _ITEMS.IsFixedSize
         End Get
      End Property

      Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
         Get
            Return _ITEMS.IsReadOnly
         End Get
      End Property

      ''' <summary>
      ''' Reports that access is not synchronized. SyncRoot returns this object itself for callers
      ''' that want to lock.
      ''' </summary>
      Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
         Get
            Return False
         End Get
      End Property

      ''' <summary>
      ''' The getter casts to CLS_TIEMPoEXTRA, so an entry of another type stored through Add or
      ''' this setter throws InvalidCastException when read.
      ''' </summary>
      Default Public Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
         Get
            Return CType(_ITEMS(index), CLS_TIEMPoEXTRA)
         End Get
         Set(ByVal Value As Object)
            _ITEMS(index) = Value
         End Set
      End Property

      ''' <summary>
      ''' Linear search comparing trimmed, upper-cased keys, so " ab " matches "AB". The first match
      ''' wins; with no match the getter ends without a Return and yields Nothing.
      ''' </summary>
      Default Public Property Item(ByVal ClaveConcepto As String) As CLS_TIEMPoEXTRA
         Get
            For Each objTiempoExtra As CLS_TIEMPoEXTRA In Me._ITEMS
               If objTiempoExtra.ClaveConcepto.ToUpper.Trim = ClaveConcepto.ToUpper.Trim Then
                  Return objTiempoExtra
               End If
            Next
         End Get
         Set(ByVal Value As CLS_TIEMPoEXTRA)
            For Each objTiempoExtra As CLS_TIEMPoEXTRA In Me._ITEMS
               If objTiempoExtra.ClaveConcepto.ToUpper.Trim = ClaveConcepto.ToUpper.Trim Then
               
               End If
            Next
         End Set
      End Property


      Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
         Get
            Return Me
         End Get
      End Property

      ''' <summary>
      ''' Removes only the first occurrence. ArrayList equality here falls back to reference
      ''' identity, because CLS_TIEMPoEXTRA does not override Equals.
      ''' </summary>
      Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
         _ITEMS.Remove(value)
      End Sub

      Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
         _ITEMS.RemoveAt(index)
      End Sub
   End Class

End Namespace
