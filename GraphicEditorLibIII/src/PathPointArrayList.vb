' Wraps an ArrayList of PathPoint objects as a typed list whose mutating methods raise a matching
' event after the underlying ArrayList call returns, so listeners can track additions, insertions
' and removals. Lookups, Count, enumeration and the ICollection members pass straight through to
' the same ArrayList. Clone builds a new list from the elements' CloneHolder values rather than
' from the elements themselves.
Imports System.Collections

Public Class PathPointArrayList
    Implements ICloneable
    Implements IEnumerable
    Implements ICollection
    ''' <summary>
    ''' Backing store used by every member; the PathPoints setter swaps it out without raising any
    ''' event.
    ''' </summary>
    Protected _array As New Collections.ArrayList

    Public Property PathPoints() As ArrayList
        Get
            Return _array
        End Get
        Set(ByVal Value As ArrayList)
            _array = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning through the indexer replaces an element silently: no event is raised, unlike
    ''' Insert or Remove.
    ''' </summary>
    Default Public Overridable Property Item(ByVal index As Integer) As PathPoint
        Get
            Return _array(index)
        End Get
        Set(ByVal Value As PathPoint)
            _array(index) = Value
        End Set
    End Property

    Public Event AddElement(ByVal sender As Object, ByVal e As PathPoint)

    Public Event AddRangeElement(ByVal sender As Object, ByVal e As ICollection)

    Public Event ClearElements(ByVal sender As Object, ByVal e As EventArgs)

    Public Event InsertElement(ByVal sender As Object, ByVal idx As Integer, ByVal pp As PathPoint)

    Public Event InsertRangeElements(ByVal sender As Object, ByVal idx As Integer, ByVal c As ICollection)

    Public Event RemoveElement(ByVal sender As Object, ByVal e As PathPoint)

    Public Event RemoveRangeElements(ByVal sender As Object, ByVal e As ICollection)

    ''' <summary>
    ''' Returns the ArrayList index of the new element; if the underlying Add throws, AddElement is
    ''' not raised.
    ''' </summary>
    Public Overridable Function Add(ByVal value As PathPoint) As Integer
        Dim ReturnValue As Integer = _array.Add(value)
        RaiseEvent AddElement(Me, value)
        Return ReturnValue
    End Function


    Public Overridable Sub AddRange(ByVal c As ICollection)
        _array.AddRange(c)
        RaiseEvent AddRangeElement(Me, c)
    End Sub


    ''' <summary>
    ''' ClearElements fires even when the list was already empty.
    ''' </summary>
    Public Overridable Sub Clear()
        _array.Clear()
        RaiseEvent ClearElements(Me, New EventArgs)
    End Sub


    Public Overridable Function Contains(ByVal item As PathPoint) As Boolean
        Return _array.Contains(item)
    End Function


    Public Overridable ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _array.Count
        End Get
    End Property


    Public Overridable Function IndexOf(ByVal value As PathPoint) As Integer
        Return _array.IndexOf(value)
    End Function


    Public Overridable Function IndexOf(ByVal value As PathPoint, ByVal startIndex As Integer) As Integer
        Return _array.IndexOf(value, startIndex)
    End Function


    Public Overridable Function IndexOf(ByVal value As PathPoint, ByVal startIndex As Integer, ByVal count As Integer) As Integer
        Return _array.IndexOf(value, startIndex, count)
    End Function


    Public Overridable Sub Insert(ByVal index As Integer, ByVal value As PathPoint)
        _array.Insert(index, value)
        RaiseEvent InsertElement(Me, index, value)
    End Sub


    Public Overridable Sub InsertRange(ByVal index As Integer, ByVal c As ICollection)
        _array.InsertRange(index, c)
        RaiseEvent InsertRangeElements(Me, index, c)
    End Sub

    Public Overridable Function LastIndexOf(ByVal value As PathPoint) As Integer
        Return _array.LastIndexOf(value)
    End Function


    Public Overridable Function LastIndexOf(ByVal value As PathPoint, ByVal startIndex As Integer) As Integer
        Return _array.LastIndexOf(value, startIndex)
    End Function


    Public Overridable Function LastIndexOf(ByVal value As PathPoint, ByVal startIndex As Integer, ByVal count As Integer) As Integer
        Return _array.LastIndexOf(value, startIndex, count)
    End Function


    ''' <summary>
    ''' RemoveElement fires whether or not obj was in the list, because ArrayList.Remove does
    ''' nothing for a missing item.
    ''' </summary>
    Public Overridable Sub Remove(ByVal obj As PathPoint)
        _array.Remove(obj)
        RaiseEvent RemoveElement(Me, obj)
    End Sub


    Public Overridable Sub RemoveAt(ByVal index As Integer)
        ' The element is read before RemoveAt so the event can still report it; an out-of-range
        ' index throws here and no event fires.
        Dim rvElem As PathPoint = _array(index)
        _array.RemoveAt(index)
        RaiseEvent RemoveElement(Me, rvElem)
    End Sub


    Public Overridable Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        ' The event argument comes from GetRange on the same index and count, taken before the
        ' removal; the event is raised only after RemoveRange returns.
        Dim rvElems As ArrayList = _array.GetRange(index, count)
        _array.RemoveRange(index, count)
        RaiseEvent RemoveRangeElements(Me, rvElems)
    End Sub

    ''' <summary>
    ''' Two passes: the first calls Clone on each element whose CloneHolder is still Nothing, the
    ''' second collects every element's CloneHolder in order, so an element whose holder was already
    ''' set contributes that existing holder. The new list receives the array directly, raises no
    ''' AddRangeElement event and starts with no handlers attached.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        Dim c1 As New PathPointArrayList
        Dim arr As New ArrayList
        Dim pa As GraphicElement
        For Each pa In _array
            If pa.CloneHolder Is Nothing Then pa.Clone()
        Next

        Dim ppa As GraphicElement
        For Each ppa In _array
            arr.Add(ppa.CloneHolder)
        Next
        c1._array = arr
        Return c1
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _array.GetEnumerator
    End Function

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        _array.CopyTo(array, index)
    End Sub


    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _array.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _array.SyncRoot
        End Get
    End Property
End Class
