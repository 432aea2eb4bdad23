''' <summary>
''' Holds graphic elements in an ArrayList whose order is the drawing order, with the last element
''' topmost. Add, AddRange, Insert, InsertRange, Remove, RemoveAt, RemoveRange and Clear change the
''' list first and then raise a matching event, so owners can keep derived lists in step. The Item
''' setter, the GraphicElements setter and the ToFront and ToBack reorderings change the list
''' without any event. Hit-testing and rectangle queries translate the given coordinates into each
''' element's local space before asking the element. Clone builds a list of the elements' clones,
''' reusing any clone an element already holds.
''' </summary>
Public Class GraphicElementArrayList
	Implements ICloneable, System.Collections.IEnumerable, System.Collections.ICollection

    Public Event RemoveRangeElements(ByVal sender As Object, ByVal e As System.Collections.ICollection)
    Public Event ClearElements(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event InsertRangeElement(ByVal sender As Object, ByVal idx As Integer, ByVal e As System.Collections.ICollection)
    Public Event AddRangeElement(ByVal sender As Object, ByVal e As System.Collections.ICollection)
    Public Event AddElement(ByVal sender As Object, ByVal e As GraphicElement)
    Public Event InsertElement(ByVal sender As Object, ByVal idx As Integer, ByVal e As GraphicElement)
    Public Event RemoveElement(ByVal sender As Object, ByVal e As GraphicElement)

	''' <summary>
	''' Also exposed directly through GraphicElements; changes made through that ArrayList raise
	''' none of the events below.
	''' </summary>
	Protected _array As New System.Collections.ArrayList
    Public Property GraphicElements() As ArrayList
        Get
            Return _array
        End Get
        Set(ByVal Value As ArrayList)
            _array = Value
        End Set
    End Property

    Default Public Overridable Property Item(ByVal index As Integer) As GraphicElement
		Get
			Return CType(_array.Item(index), GraphicElement)
		End Get
		Set(ByVal Value As GraphicElement)
			' Replaces an entry without raising any event, so listeners do not learn of the swap.
			_array.Item(index) = Value
		End Set
	End Property

    Public Overridable Function Add(ByVal value As GraphicElement) As Integer
        ' The event fires after the element is stored, so handlers already see it counted; the
        ' index returned is the one ArrayList.Add assigned.
        Dim retVal As Integer = _array.Add(value)
        RaiseEvent AddElement(Me, value)
        Return retVal
    End Function

    Public Overridable Sub AddRange(ByVal c As System.Collections.ICollection)
        _array.AddRange(c)
        ' One event carries the whole collection; handlers that need per-element work must loop
        ' over it, as GraphicElement2 does for its connection-point list.
        RaiseEvent AddRangeElement(Me, c)
    End Sub

	Public Overridable Sub Clear()
		_array.Clear()
        ' Handlers run after the list is already empty, so they cannot see which elements were
        ' removed.
        RaiseEvent ClearElements(Me, New System.EventArgs)
    End Sub

	Public Overridable Function Contains(ByVal item As GraphicElement) As Boolean
		Return _array.Contains(item)
	End Function

	Public Overridable ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
		Get
			Return _array.Count
		End Get
	End Property

	''' <summary>
	''' The IndexOf and LastIndexOf overloads pass straight through to ArrayList, returning -1 when
	''' the element is absent from the searched range.
	''' </summary>
	Public Overridable Function IndexOf(ByVal value As GraphicElement) As Integer
		Return _array.IndexOf(value)
	End Function

	Public Overridable Function IndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer) As Integer
		Return _array.IndexOf(value, startIndex)
	End Function

	Public Overridable Function IndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer, ByVal count As Integer) As Integer
		Return _array.IndexOf(value, startIndex, count)
	End Function

    Public Overridable Sub Insert(ByVal index As Integer, ByVal value As GraphicElement)
        _array.Insert(index, value)
        ' The event carries the index as well, so handlers can tell an insert from an append.
        RaiseEvent InsertElement(Me, index, value)
    End Sub

    Public Overridable Sub InsertRange(ByVal index As Integer, ByVal c As System.Collections.ICollection)
        _array.InsertRange(index, c)
        RaiseEvent InsertRangeElement(Me, index, c)
    End Sub

	Public Overridable Function LastIndexOf(ByVal value As GraphicElement) As Integer
		Return _array.LastIndexOf(value)
	End Function

	Public Overridable Function LastIndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer) As Integer
		Return _array.LastIndexOf(value, startIndex)
	End Function

	Public Overridable Function LastIndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer, ByVal count As Integer) As Integer
		Return _array.LastIndexOf(value, startIndex, count)
	End Function

    Public Overridable Sub Remove(ByVal obj As GraphicElement)
        ' RemoveElement is raised whether or not obj was present, because ArrayList.Remove
        ' silently does nothing for an absent item.
        _array.Remove(obj)
        RaiseEvent RemoveElement(Me, obj)
    End Sub

    Public Overridable Sub RemoveAt(ByVal index As Integer)
        ' The element is read before removal so the event can still name it.
        Dim obj As GraphicElement = CType(_array.Item(index), GraphicElement)
        _array.RemoveAt(index)
        RaiseEvent RemoveElement(Me, obj)
    End Sub

    Public Overridable Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        Dim c As System.Collections.ArrayList = _array.GetRange(index, count)
        _array.RemoveRange(index, count)
        RaiseEvent RemoveRangeElements(Me, c)
    End Sub

    ''' <summary>
    ''' Works in two passes: the first clones each element that has no CloneHolder yet, relying on
    ''' Clone to set it as GraphicElement2.Clone does; the second collects every CloneHolder in the
    ''' original order. For [A, B] where A was already cloned elsewhere, only B.Clone runs and the
    ''' result is [A', B']. The new _array is assigned directly, so no AddRange event fires.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        Dim retVal As New GraphicElementArrayList
        Dim ge As GraphicElement
        Dim newArr As New System.Collections.ArrayList

        For Each ge In _array
            If ge.CloneHolder Is Nothing Then ge.Clone()
        Next

        For Each ge In _array
            newArr.Add(ge.CloneHolder)
        Next

        retVal._array = newArr
        Return retVal
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _array.GetEnumerator()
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

    Public Function getTopElementAt(ByVal x As Integer, ByVal y As Integer) As GraphicElement
        Dim i As Integer
        Dim ge As GraphicElement
        ' Walks from the end because later elements are drawn over earlier ones, which is why
        ' ToFront moves an element to the end; (100,60) against an element at (80,50) is tested as
        ' (20,10).
        For i = _array.Count - 1 To 0 Step -1
            ge = CType(_array.Item(i), GraphicElement)
            Dim p As New System.Drawing.Point(x, y)
            p.X = p.X - ge.X
            p.Y = p.Y - ge.Y
            If (ge.Contains(p)) Then Return ge
        Next
        Return Nothing
    End Function

    Public Function getTopElementAt(ByVal x As Integer, ByVal y As Integer, ByVal [exclude] As GraphicElement) As GraphicElement
        Dim i As Integer
        Dim ge As GraphicElement
        For i = _array.Count - 1 To 0 Step -1
            ge = CType(_array.Item(i), GraphicElement)

            ' We also need to handle relative coordinates, which means the offset has
            ' to be subtracted first.
            Dim p As New System.Drawing.Point(x, y)
            p.X = p.X - ge.X
            p.Y = p.Y - ge.Y

            ' The excluded element is passed over, so an element beneath it at that point can be
            ' returned instead.
            If [exclude] IsNot ge AndAlso ge.Contains(p) Then
                Return ge
            End If
        Next
        Return Nothing
    End Function

    Public Function getElementsByRect(ByVal rect As System.Drawing.Rectangle) As System.Collections.ArrayList
        Dim list As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array.Item(i), GraphicElement)
            ' A new rectangle per element keeps earlier offsets from piling up; only its location
            ' shifts into the element's space, while its size stays unchanged.
            Dim rc As System.Drawing.Rectangle = New System.Drawing.Rectangle(rect.Location, rect.Size)
            rc.X = rc.X - ge.X
            rc.Y = rc.Y - ge.Y
            If (ge.IntersectsWith(rc)) Then list.Add(ge)
        Next
        Return list
    End Function

    Public Function getInverseOfElementsByRect(ByVal rect As System.Drawing.Rectangle) As System.Collections.ArrayList
		Dim list As New System.Collections.ArrayList
		Dim i As integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
			ge = CType(_array.Item(i), GraphicElement)
            Dim rc As System.Drawing.Rectangle = New System.Drawing.Rectangle(rect.Location, rect.Size)
            rc.X = rc.X - ge.X
            rc.Y = rc.Y - ge.Y
            ' The same test negated, so this method and getElementsByRect split the list between
            ' them.
            If Not ge.IntersectsWith(rc) Then list.Add(ge)
        Next
        Return list
	End Function

	Public Function getSelectedElements() As System.Collections.ArrayList
		Dim list As New System.Collections.ArrayList
		Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
			ge = CType(_array.Item(i), GraphicElement)
			' Results keep list order, bottom element first.
			If (ge.Selected) Then list.Add(ge)
        Next
        Return list
	End Function

	Public Function getNonSelectedElements() As System.Collections.ArrayList
		Dim list As New System.Collections.ArrayList
		Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
			ge = CType(_array.Item(i), GraphicElement)
			If (Not ge.Selected) Then list.Add(ge)
        Next
        Return list
	End Function

	Public Sub ToFront(ByVal ge As GraphicElement)
		If (ge Is Nothing) Then
			Return
		End If
		' An element not in the list is ignored rather than added.
		If (Not _array.Contains(ge)) Then
			Return
		End If
		_array.Remove(ge)
		_array.Add(ge)
	End Sub

	Public Sub ToFront(ByVal c As System.Collections.ICollection)
        Dim e As GraphicElement
        ' Unlike the single-element overload, elements of c not yet in the list get added; each is
        ' removed first so none appears twice, and all end up on top in the order of c.
        For Each e In c
			_array.Remove(e)
		Next
		_array.AddRange(c)
	End Sub

	Public Sub ToBack(ByVal ge As GraphicElement)
		If (ge Is Nothing) Then
            Return
        End If
        If (Not _array.Contains(ge)) Then Return
        _array.Remove(ge)
        _array.Insert(0, ge)
	End Sub

	Public Sub ToBack(ByVal c As System.Collections.ICollection)
        Dim e As GraphicElement
        For Each e In c
			_array.Remove(e)
		Next
		' InsertRange keeps the order of c: ToBack({C, D}) on [A, B, C, D] gives [C, D, A, B].
		_array.InsertRange(0, c)
	End Sub
End Class
