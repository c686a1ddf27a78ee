Imports System.Threading

''' <summary>
''' A name/value pair: Value is the name or display part, Tag the payload.
''' </summary>
Public Class Item
    Public Property Value As Object
    Public Property Tag As Object

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Object, ByVal tag As Object)
        Me.Value = value
        Me.Tag = tag
    End Sub

    Public Overrides Function ToString() As String
        Return Convert.ToString(Value)
    End Function
End Class

''' <summary>A pair of typed values: Value and Tag.</summary>
Public Class Item(Of T1, T2)
    Public Property Value As T1
    Public Property Tag As T2

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As T1, ByVal tag As T2)
        Me.Value = value
        Me.Tag = tag
    End Sub
End Class

Public Delegate Sub ArrayListEventHandler(Of T)(ByVal e As ArrayListEventArgs(Of T))

''' <summary>The item an ArrayList(Of T) took in or let go.</summary>
Public Class ArrayListEventArgs(Of T)
    Inherits System.EventArgs

    Public ReadOnly Property Item As T

    Public Sub New(ByVal item As T)
        Me.Item = item
    End Sub
End Class

''' <summary>
''' A typed System.Collections.ArrayList that XmlSerializer can write and read. ItemInserted and
''' ItemRemoved follow every item that enters or leaves it (Sort moves items without either).
''' </summary>
<Serializable()>
Public Class ArrayList(Of T)
    Inherits System.Collections.ArrayList
    Implements IEnumerable(Of T)

    Public Event ItemInserted As ArrayListEventHandler(Of T)
    Public Event ItemRemoved As ArrayListEventHandler(Of T)

    Public Sub New()
    End Sub

    Public Sub New(ByVal capacity As Integer)
        MyBase.New(capacity)
    End Sub

    Public Sub New(ByVal items As IEnumerable(Of T))
        For Each element As T In items
            Add(element)
        Next
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As T
        Get
            Return DirectCast(MyBase.Item(index), T)
        End Get
        Set(ByVal value As T)
            MyBase.Item(index) = value
        End Set
    End Property

    Public Overloads Function Add(ByVal item As T) As Integer
        Return Add(CObj(item))
    End Function

    Public Overrides Function Add(ByVal value As Object) As Integer
        Dim index As Integer = MyBase.Add(value)
        RaiseEvent ItemInserted(New ArrayListEventArgs(Of T)(DirectCast(value, T)))
        Return index
    End Function

    Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
        MyBase.Insert(index, value)
        RaiseEvent ItemInserted(New ArrayListEventArgs(Of T)(DirectCast(value, T)))
    End Sub

    Public Overrides Sub AddRange(ByVal c As ICollection)
        For Each element As Object In c.Cast(Of Object)().ToArray()
            Add(element)
        Next
    End Sub

    Public Overrides Sub RemoveAt(ByVal index As Integer)
        Dim removed As T = Me(index)
        MyBase.RemoveAt(index)
        RaiseEvent ItemRemoved(New ArrayListEventArgs(Of T)(removed))
    End Sub

    Public Overrides Sub Remove(ByVal obj As Object)
        Dim index As Integer = IndexOf(obj)
        If index >= 0 Then RemoveAt(index)
    End Sub

    Public Overrides Sub Clear()
        Dim removed As Object() = ToArray()
        MyBase.Clear()
        For Each element As T In removed
            RaiseEvent ItemRemoved(New ArrayListEventArgs(Of T)(element))
        Next
    End Sub

    Public Overloads Function Contains(ByVal item As T) As Boolean
        Return MyBase.Contains(item)
    End Function

    ''' <summary>Index of the item in the sorted list, or a negative number when it is absent.</summary>
    Public Overloads Function BinarySearch(ByVal item As T) As Integer
        Return MyBase.BinarySearch(item)
    End Function

    ''' <summary>Inserts in ascending order.</summary>
    Public Sub BinaryAdd(ByVal item As T)
        Dim index As Integer = BinarySearch(item)
        Insert(If(index < 0, Not index, index), item)
    End Sub

    ''' <summary>
    ''' Removes neighbouring equal items; on a sorted list that leaves each item once.
    ''' </summary>
    Public Sub RemoveDuplicate()
        For i As Integer = Count - 1 To 1 Step -1
            If Equals(MyBase.Item(i), MyBase.Item(i - 1)) Then RemoveAt(i)
        Next
    End Sub

    Public Shadows Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return Enumerable.Cast(Of T)(DirectCast(ToArray(), IEnumerable)).GetEnumerator()
    End Function
End Class

''' <summary>
''' Compares two lists item by item in their sort order. Items found in both lists go to
''' MatchedListA/B when they are equal (IEquatable) and to UnmatchedListA/B when they differ; items
''' found in one list only go to NewListA or NewListB. The A and B lists pair up by index.
''' </summary>
Public Class Compare2Lists(Of T)
    Public ReadOnly Property NewListA As New ArrayList(Of T)
    Public ReadOnly Property NewListB As New ArrayList(Of T)
    Public ReadOnly Property MatchedListA As New ArrayList(Of T)
    Public ReadOnly Property MatchedListB As New ArrayList(Of T)
    Public ReadOnly Property UnmatchedListA As New ArrayList(Of T)
    Public ReadOnly Property UnmatchedListB As New ArrayList(Of T)

    Public Sub Analyze(ByVal listA As ArrayList(Of T), ByVal listB As ArrayList(Of T))
        Dim a As T() = listA.OrderBy(Function(x) x, Comparer(Of T).Default).ToArray()
        Dim b As T() = listB.OrderBy(Function(x) x, Comparer(Of T).Default).ToArray()
        Dim i As Integer = 0, j As Integer = 0
        While i < a.Length OrElse j < b.Length
            Dim order As Integer = If(i >= a.Length, 1, If(j >= b.Length, -1, Comparer(Of T).Default.Compare(a(i), b(j))))
            If order < 0 Then
                NewListA.Add(a(i))
                i += 1
            ElseIf order > 0 Then
                NewListB.Add(b(j))
                j += 1
            Else
                If EqualityComparer(Of T).Default.Equals(a(i), b(j)) Then
                    MatchedListA.Add(a(i))
                    MatchedListB.Add(b(j))
                Else
                    UnmatchedListA.Add(a(i))
                    UnmatchedListB.Add(b(j))
                End If
                i += 1
                j += 1
            End If
        End While
    End Sub
End Class

''' <summary>
''' Key/value pair ordered by its key.
''' </summary>
Public Class MapItem(Of TKey, TValue)
    Implements IComparable(Of MapItem(Of TKey, TValue)), IComparable

    Public Property Key As TKey
    Public Property Value As TValue

    Public Sub New(ByVal key As TKey, ByVal value As TValue)
        Me.Key = key
        Me.Value = value
    End Sub

    Public Function CompareTo(ByVal other As MapItem(Of TKey, TValue)) As Integer Implements IComparable(Of MapItem(Of TKey, TValue)).CompareTo
        Return Comparer(Of TKey).Default.Compare(Key, other.Key)
    End Function

    Private Function CompareTo1(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return CompareTo(DirectCast(obj, MapItem(Of TKey, TValue)))
    End Function
End Class

''' <summary>
''' A list with an optional lock. With LockEnabled each call waits up to MillisecondsTimeout for
''' the lock and throws TimeoutException past it. It serves as a queue (Enqueue/Dequeue) and as a
''' sorted list (BinaryAdd/BinarySearch with the items' own ordering).
''' </summary>
Public Class ArrayListSlim(Of T)
    Implements IEnumerable(Of T)

    Protected ReadOnly items As New List(Of T)
    Public ReadOnly Property ArrayLock As New ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion)
    Public Property LockEnabled As Boolean
    Public Property MillisecondsTimeout As Integer = Timeout.Infinite

    Public Event Inserting(ByVal sender As Object, ByVal e As CancelEventArgs(Of T))

    Public Sub New()
    End Sub

    Public Sub New(ByVal lockEnabled As Boolean, ByVal millisecondsTimeout As Integer)
        Me.LockEnabled = lockEnabled
        Me.MillisecondsTimeout = millisecondsTimeout
    End Sub

    Protected Function Locked(Of TResult)(ByVal work As Func(Of TResult)) As TResult
        If Not LockEnabled Then Return work()
        If Not ArrayLock.TryEnterWriteLock(MillisecondsTimeout) Then Throw New TimeoutException("The list lock was not free in time.")
        Try
            Return work()
        Finally
            ArrayLock.ExitWriteLock()
        End Try
    End Function

    Private Function CanInsert(ByVal item As T) As Boolean
        Dim e As New CancelEventArgs(Of T)(item)
        RaiseEvent Inserting(Me, e)
        Return Not e.Cancel
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return Locked(Function() items.Count)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As T
        Get
            Return Locked(Function() items(index))
        End Get
    End Property

    Public Sub Add(ByVal item As T)
        If CanInsert(item) Then Locked(Function() As Boolean
                                           items.Add(item)
                                           Return True
                                       End Function)
    End Sub

    Public Sub Enqueue(ByVal item As T)
        Add(item)
    End Sub

    ''' <summary>Takes the oldest item; Nothing when empty.</summary>
    Public Function Dequeue() As T
        Return Locked(Function() As T
                          If items.Count = 0 Then Return Nothing
                          Dim first As T = items(0)
                          items.RemoveAt(0)
                          Return first
                      End Function)
    End Function

    Public Function BinarySearch(ByVal item As T) As Integer
        Return Locked(Function() items.BinarySearch(item))
    End Function

    ''' <summary>Inserts in sort order.</summary>
    Public Sub BinaryAdd(ByVal item As T)
        If CanInsert(item) Then Locked(Function() As Boolean
                                           Dim index As Integer = items.BinarySearch(item)
                                           items.Insert(If(index < 0, Not index, index), item)
                                           Return True
                                       End Function)
    End Sub

    Public Overridable Sub Remove(ByVal item As T)
        Locked(Function() items.Remove(item))
    End Sub

    Public Sub Clear()
        Locked(Function() As Boolean
                   items.Clear()
                   Return True
               End Function)
    End Sub

    Public Function ToArray() As T()
        Return Locked(Function() items.ToArray())
    End Function

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return DirectCast(ToArray(), IEnumerable(Of T)).GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

''' <summary>
''' MapItems kept in ascending key order, with an optional lock (see ArrayListSlim).
''' </summary>
Public Class MapArrayListSlim(Of TKey, TValue)
    Inherits ArrayListSlim(Of MapItem(Of TKey, TValue))

    Public Event Inserted(ByVal sender As Object, ByVal e As EventArgs(Of MapItem(Of TKey, TValue)))
    Public Event Removed(ByVal sender As Object, ByVal e As EventArgs(Of MapItem(Of TKey, TValue)))

    Public Sub New()
    End Sub

    Public Sub New(ByVal lockEnabled As Boolean, ByVal millisecondsTimeout As Integer)
        MyBase.New(lockEnabled, millisecondsTimeout)
    End Sub

    ''' <summary>Index of the key, or a negative number when it is absent.</summary>
    Public Overloads Function BinarySearch(ByVal key As TKey) As Integer
        Return MyBase.BinarySearch(New MapItem(Of TKey, TValue)(key, Nothing))
    End Function

    ''' <summary>The item with this key, or Nothing.</summary>
    Public Overloads ReadOnly Property Item(ByVal key As TKey, ByVal byKey As Boolean) As MapItem(Of TKey, TValue)
        Get
            Return Locked(Function() As MapItem(Of TKey, TValue)
                              Dim index As Integer = BinarySearch(key)
                              Return If(index < 0, Nothing, items(index))
                          End Function)
        End Get
    End Property

    Public Overloads Sub BinaryAdd(ByVal item As MapItem(Of TKey, TValue))
        MyBase.BinaryAdd(item)
        RaiseEvent Inserted(Me, New EventArgs(Of MapItem(Of TKey, TValue))(item))
    End Sub

    Public Overloads Sub BinaryAdd(ByVal key As TKey, ByVal value As TValue)
        BinaryAdd(New MapItem(Of TKey, TValue)(key, value))
    End Sub

    Public Overloads Sub Add(ByVal key As TKey, ByVal value As TValue)
        Add(New MapItem(Of TKey, TValue)(key, value))
    End Sub

    Public Sub AddRange(ByVal other As IEnumerable(Of MapItem(Of TKey, TValue)))
        For Each entry As MapItem(Of TKey, TValue) In other.ToArray()
            Add(entry)
        Next
    End Sub

    ''' <summary>The item with this key, or Nothing.</summary>
    Public Overloads ReadOnly Property Item(ByVal key As TKey) As MapItem(Of TKey, TValue)
        Get
            Return Item(key, True)
        End Get
    End Property

    ''' <summary>The first item holding this value, or Nothing.</summary>
    Public Overloads ReadOnly Property Item(ByVal held As TValue) As MapItem(Of TKey, TValue)
        Get
            Return ToArray().FirstOrDefault(Function(entry) Equals(entry.Value, held))
        End Get
    End Property

    ''' <summary>Takes the last item off the list; Nothing when it is empty.</summary>
    Public Function Pop() As MapItem(Of TKey, TValue)
        Dim last As MapItem(Of TKey, TValue) = Locked(Function() If(items.Count = 0, Nothing, items(items.Count - 1)))
        If last IsNot Nothing Then Remove(last)
        Return last
    End Function

    Public Overrides Sub Remove(ByVal item As MapItem(Of TKey, TValue))
        If Not Locked(Function() items.Remove(item)) Then Exit Sub
        RaiseEvent Removed(Me, New EventArgs(Of MapItem(Of TKey, TValue))(item))
    End Sub

    Public Overloads Sub Remove(ByVal key As TKey)
        Dim found As MapItem(Of TKey, TValue) = Item(key, True)
        If found IsNot Nothing Then Remove(found)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer)
        Remove(Item(index))
    End Sub

    ''' <summary>Sorts by key, for items appended with Add.</summary>
    Public Sub Sort()
        Locked(Function() As Boolean
                   items.Sort()
                   Return True
               End Function)
    End Sub
End Class

''' <summary>
''' MapItems sorted by key, without a lock.
''' </summary>
Public Class MapArrayList(Of TKey, TValue)
    Inherits MapArrayListSlim(Of TKey, TValue)
End Class
