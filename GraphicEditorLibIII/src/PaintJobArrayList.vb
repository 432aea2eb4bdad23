''' <summary>
''' Holds the drawing's GraphicElements in an ArrayList whose index order is the stacking order: hit
''' tests scan from the last index down, ToFront appends and ToBack inserts at index 0, so the
''' highest index is treated as topmost. Add, AddRange, Clear, Remove, RemoveAt and RemoveRange
''' raise the matching events after changing the list, while Insert, InsertRange, the Item setter,
''' ToFront, ToBack and any change made through PaintJobs raise none. Hit tests turn document
''' coordinates into element-local ones by subtracting each element's X and Y before calling its
''' Contains or IntersectsWith. Dispose disconnects path endpoints first, then empties the list and
''' disposes every element it held.
''' </summary>
Public Class PaintJobArrayList
    Implements ICloneable, IEnumerable, ICollection, IDisposable
    'Events
    Public Event AddElement(ByVal sender As Object, ByVal e As GraphicElement)
    ''' <summary>
    ''' Range events pass on the very collection given to the call, so handlers see whatever the
    ''' caller does to it later.
    ''' </summary>
    Public Event AddRangeElement(ByVal sender As Object, ByVal e As System.Collections.ICollection)
    Public Event ClearElements(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event RemoveElement(ByVal sender As Object, ByVal e As GraphicElement)
    Public Event RemoveRangeElements(ByVal sender As Object, ByVal e As System.Collections.ICollection)
    '---
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim paths As System.Collections.ArrayList = getPathElements()
        ' The snapshot is needed because the list is cleared before disposal begins, which would
        ' otherwise leave nothing to dispose.
        Dim selected As System.Collections.ArrayList = CType(_array.Clone(), System.Collections.ArrayList)
        Dim p As PathElement
        Dim ob As GraphicElement
        Dim it As System.Collections.IEnumerator = paths.GetEnumerator
        Dim it2 As System.Collections.IEnumerator
        While (it.MoveNext())
            p = CType(it.Current(), PathElement)
            ' Paths are unhooked from their endpoints before any element is disposed.
            If (Not p.StartPathPoint Is Nothing) Then p.StartPathPoint.Disconnect()
            If (Not p.EndPathPoint Is Nothing) Then p.EndPathPoint.Disconnect()
        End While
        ' Cleared on the inner list directly, so ClearElements is not raised during disposal.
        _array.Clear()
        it2 = selected.GetEnumerator
        While (it2.MoveNext())
            ob = CType(it2.Current(), GraphicElement)
            ' Every element that was in the list is disposed.
            ob.Dispose()
        End While
    End Sub
    '---
    Public Property PaintJobs() As System.Collections.ArrayList
        Get
            ' Returns the inner list itself, so edits made through it skip every event of this
            ' class.
            Return Me._array
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            Me._array = Value
        End Set
    End Property 'PaintJobs
'---
    Protected _array As New System.Collections.ArrayList
    '---
    Default Public Overridable Property Item(ByVal index As Integer) As GraphicElement
        Get
            Return CType(_array.Item(index), GraphicElement)
        End Get
        Set(ByVal Value As GraphicElement)
            _array.Item(index) = Value
        End Set
    End Property 'Item
'---
    Public Overridable Function Add(ByVal value As GraphicElement) As Integer
        ' ArrayList.Add returns the new index, which equals the count before the add; the event
        ' fires after insertion, so handlers already find the element in the list.
        Dim i As Integer = _array.Add(value)
        RaiseEvent AddElement(Me, value)
        Return i
    End Function 'Add
'---
    Public Overridable Sub AddRange(ByVal c As System.Collections.ICollection)
        _array.AddRange(c)
        RaiseEvent AddRangeElement(Me, c)
    End Sub
    '---
    Public Overridable Sub Clear()
        _array.Clear()
        RaiseEvent ClearElements(Me, New System.EventArgs)
    End Sub 'Clear
'---
    Public Overridable Function Contains(ByVal item As GraphicElement) As Boolean
        Return _array.Contains(item)
    End Function 'Contains
'---
    Public Overridable ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _array.Count
        End Get
    End Property 'Count
'---
    Public Overridable Function IndexOf(ByVal value As GraphicElement) As Integer
        Return _array.IndexOf(value)
    End Function ' IndexOf
'---
    Public Overridable Function IndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer) As Integer
        Return _array.IndexOf(value, startIndex)
    End Function 'IndexOf
'---
    Public Overridable Function IndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer, ByVal count As Integer) As Integer
        Return _array.IndexOf(value, startIndex, count)
    End Function 'IndexOf
'---
    Public Overridable Sub Insert(ByVal index As Integer, ByVal value As GraphicElement)
        ' Unlike Add, inserting raises no AddElement event.
        _array.Insert(index, value)
    End Sub 'Insert
'---
    Public Overridable Sub InsertRange(ByVal index As Integer, ByVal c As System.Collections.ICollection)
        _array.InsertRange(index, c)
    End Sub
    '---
    Public Overridable Function LastIndexOf(ByVal value As GraphicElement) As Integer
        Return _array.LastIndexOf(value)
    End Function 'LastIndexOf
'---
    Public Overridable Function LastIndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer) As Integer
        Return _array.LastIndexOf(value, startIndex)
    End Function 'LastIndexOf
'---
    Public Overridable Function LastIndexOf(ByVal value As GraphicElement, ByVal startIndex As Integer, ByVal count As Integer) As Integer
        Return _array.LastIndexOf(value, startIndex, count)
    End Function 'LastIndexOf
'---
    Public Overridable Sub Remove(ByVal obj As GraphicElement)
        ' ArrayList.Remove does nothing for an element not in the list, yet RemoveElement is still
        ' raised with it.
        _array.Remove(obj)
        RaiseEvent RemoveElement(Me, obj)
    End Sub 'Remove
'---
    Public Overridable Sub RemoveAt(ByVal index As Integer)
        ' The element is read before removal so the event can still carry it.
        Dim ob As GraphicElement = CType(_array.Item(index), GraphicElement)
        _array.RemoveAt(index)
        RaiseEvent RemoveElement(Me, ob)
    End Sub 'RemoveAt
'---
    Public Overridable Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        Dim ranges As System.Collections.ArrayList = _array.GetRange(index, count)
        _array.RemoveRange(index, count)
        RaiseEvent RemoveRangeElements(Me, ranges)
    End Sub 'RemoveRange
'---
    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        ' Shallow copy: the new list holds the same element objects, and the new instance starts
        ' with no event subscribers.
        Dim ob As New PaintJobArrayList
        ob.PaintJobs = CType(_array.Clone, System.Collections.ArrayList)
        Return ob
    End Function 'Clone
'---
    'IEnumerable
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _array.GetEnumerator
    End Function 'GetEnumerator
'---
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        _array.CopyTo(array, index)
    End Sub
    '---
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _array.IsSynchronized
        End Get
    End Property
    '---
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _array.SyncRoot
        End Get
    End Property
    '---
    ' --------- JobList-funktionen
    '---
    Public Sub selectAll()
        ' Looping over a clone keeps the loop valid even if a SelectAll call changes this list,
        ' because an ArrayList enumerator throws once its list is modified.
        Dim l As System.Collections.ArrayList = CType(_array.Clone(), System.Collections.ArrayList)
        Dim g As GraphicElement
        Dim i As System.Collections.IEnumerator = l.GetEnumerator
        While (i.MoveNext())
            g = CType(i.Current(), GraphicElement)
            g.SelectAll()
        End While
    End Sub

    ' ---
    Public Sub deselectAll()
        Dim l As System.Collections.ArrayList = CType(_array.Clone(), System.Collections.ArrayList)
        Dim g As GraphicElement
        Dim i As System.Collections.IEnumerator = l.GetEnumerator
        While (i.MoveNext())
            g = CType(i.Current(), GraphicElement)
            g.DeselectAll()
        End While
    End Sub

    ' ---
    Public Function getTopElementAt(ByVal x As Integer, ByVal y As Integer) As GraphicElement
        Dim ge As GraphicElement
        Dim p As Point
        ' Scanning from the last index down returns the topmost element under the point, and
        ' Nothing when the list is empty or no element contains it.
        Dim i As Integer = _array.Count - 1
        While (i >= 0)
            ge = CType(_array(i), GraphicElement)
            p = New Point(x, y)
            ' Example: point (50,40) against an element at X=30, Y=20 is tested as local (20,20).
            p.X = p.X - ge.X
            p.Y = p.Y - ge.Y
            If (ge.Contains(p)) Then
                Return ge
            End If
            i = i - 1
        End While
        Return Nothing
    End Function ' getTopElementAt

    ' ---
    Public Function getElementsByRect(ByVal rect As Rectangle) As System.Collections.ArrayList
        Dim l As New System.Collections.ArrayList
        Dim ge As GraphicElement
        Dim i As Integer
        Dim rect2 As Rectangle
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            ' A fresh copy of rect is made for each element because rect2 is shifted into that
            ' element's local coordinates; rect (10,10,100,50) against an element at X=40, Y=5
            ' becomes (-30,5,100,50).
            rect2 = New Rectangle(rect.Location, rect.Size)
            rect2.X = rect2.X - ge.X
            rect2.Y = rect2.Y - ge.Y
            If (ge.IntersectsWith(rect2)) Then
                l.Add(ge)
            End If
        Next
        Return l
    End Function ' getElementsByRect

    '---
    Public Function getInverseOfElementsByRect(ByVal rect As Rectangle) As System.Collections.ArrayList
        Dim l As New System.Collections.ArrayList
        Dim ge As GraphicElement
        Dim i As Integer
        Dim rect2 As Rectangle
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            rect2 = New Rectangle(rect.Location, rect.Size)
            rect2.X = rect2.X - ge.X
            rect2.Y = rect2.Y - ge.Y
            If (Not ge.IntersectsWith(rect2)) Then
                l.Add(ge)
            End If
        Next
        Return l

    End Function ' getInverseOfElementsByRect

    '---
    Public Function getSelectedElements() As System.Collections.ArrayList
        ' Results keep list order, so they run back to front.
        Dim l As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            If (ge.Selected) Then
                l.Add(ge)
            End If
        Next
        Return l
    End Function ' getSelectedElements

    '---
    Public Function getSelectedPathElements() As System.Collections.ArrayList
        ' Selected elements split by type: this one keeps only PathElements,
        ' getSelectedNonPathElements keeps the rest.
        Dim l As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            If (TypeOf (ge) Is PathElement) Then
                If (ge.Selected) Then
                    l.Add(ge)
                End If
            End If
        Next
        Return l
    End Function

    '---
    Public Function getSelectedNonPathElements() As System.Collections.ArrayList
        Dim l As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            If (Not TypeOf (ge) Is PathElement) Then
                If (ge.Selected) Then
                    l.Add(ge)
                End If
            End If
        Next
        Return l
    End Function ' getSelectedNonPathElements

    '---
    Public Function getNonSelectedElements() As System.Collections.ArrayList
        Dim l As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            If (Not ge.Selected) Then
                l.Add(ge)
            End If
        Next
        Return l
    End Function ' getNonSelectedElements

    '---
    Public Function getPathElements() As System.Collections.ArrayList
        ' Dispose uses this list to find the paths whose endpoints must be disconnected.
        Dim l As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            If (TypeOf (ge) Is PathElement) Then
                l.Add(ge)
            End If
        Next
        Return l
    End Function ' getPathElements

    '---
    Public Function getNonPathElements() As System.Collections.ArrayList
        Dim l As New System.Collections.ArrayList
        Dim i As Integer
        Dim ge As GraphicElement
        For i = 0 To _array.Count - 1
            ge = CType(_array(i), GraphicElement)
            If (Not TypeOf (ge) Is PathElement) Then
                l.Add(ge)
            End If
        Next
        Return l
    End Function ' getNonPathElements

    '---
    Public Function getConnectionPointAt(ByVal x As Integer, ByVal y As Integer, ByVal exclude As GraphicElement) As ConnectionPoint
        Dim ge As GraphicElement
        Dim p As Point
        Dim i As Integer = _array.Count - 1
        While (i >= 0)
            ge = CType(_array(i), GraphicElement)
            ' The excluded element and any element that is not IConnectable are skipped, so the
            ' search moves on to elements beneath them.
            If (ge IsNot exclude AndAlso TypeOf (ge) Is IConnectable) Then
                p = New Point(x, y)
                p.X = p.X - ge.X
                p.Y = p.Y - ge.Y
                If (ge.Contains(p)) Then
                    ' The search stops at the first connectable element containing the point and
                    ' returns its answer as is, even Nothing, without trying lower elements; the
                    ' local point and exclude are passed on.
                    Return CType(ge, IConnectable).getConnectionPointAt(p.X, p.Y, exclude)
                End If
            End If

            i = i - 1
        End While
        Return Nothing
    End Function ' getConnectionPointAt

    '---
    Public Function getTopElementAt(ByVal x As Integer, ByVal y As Integer, ByVal exclude As GraphicElement) As GraphicElement
        Dim ge As GraphicElement
        Dim p As Point
        Dim i As Integer = _array.Count - 1
        While (i >= 0)
            ge = CType(_array(i), GraphicElement)
            p = New Point(x, y)
            p.X = p.X - ge.X
            p.Y = p.Y - ge.Y
            ' Unlike the two-argument overload, a match on the excluded element is passed over and
            ' the scan continues downward.
            If (ge IsNot exclude AndAlso ge.Contains(p)) Then
                Return ge
            End If

            i = i - 1
        End While
        Return Nothing

    End Function ' getTopElementAt

    '---
    Public Sub ToFront(ByVal ge As GraphicElement)
        ' Nothing or an element not in the list leaves the order unchanged; moving it raises no
        ' events.
        If (ge Is Nothing OrElse Not _array.Contains(ge)) Then
            Return
        End If
        _array.Remove(ge)
        _array.Add(ge)
    End Sub ' ToFront

    '---
    Public Sub ToFront(ByVal c As ICollection)
        ' Each element of c is removed where present, then all of c is appended in its own order,
        ' including items that were not in the list before; list [A,B,C,D] with c = [B,A] becomes
        ' [C,D,B,A].
        Dim e As System.Collections.IEnumerator = c.GetEnumerator
        Dim g As GraphicElement
        While (e.MoveNext())
            g = CType(e.Current(), GraphicElement)
            _array.Remove(g)
        End While
        _array.AddRange(c)
    End Sub

    ' ---
    Public Sub ToBack(ByVal ge As GraphicElement)
        If (ge Is Nothing OrElse Not _array.Contains(ge)) Then
            Return
        End If
        _array.Remove(ge)
        ' Index 0 is the bottom of the stacking order, beneath every other element.
        _array.Insert(0, ge)

    End Sub ' ToBack
    Public Sub ToBack(ByVal c As ICollection)
        ' Removes each element of c, then puts all of c at the front in c's own order; list
        ' [A,B,C,D] with c = [D,B] becomes [D,B,A,C].
        Dim e As System.Collections.IEnumerator = c.GetEnumerator
        Dim g As GraphicElement
        While (e.MoveNext())
            g = CType(e.Current(), GraphicElement)
            _array.Remove(g)
        End While
        _array.InsertRange(0, c)
    End Sub

End Class
