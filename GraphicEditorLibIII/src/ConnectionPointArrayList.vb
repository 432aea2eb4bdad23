' Typed wrapper over an ArrayList of ConnectionPoint objects that raises an event after add,
' remove, range and clear operations, letting an owner track which connection points it holds.
' Each raising mutator updates the inner list before raising its event, so handlers see the new
' contents. Insert, InsertRange and the indexer setter raise no event. Clone returns a list of the
' clones of every element, cloning only those not already cloned.
Option Strict On
Option Explicit On 
Imports System
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Printing
Public Class ConnectionPointArrayList
	Implements ICloneable, Collections.IEnumerable, ICollection
	Protected _array As New ArrayList()
	Public Sub New()
	End Sub
	Public Event ClearElements As ClearElementsEventHandler
	Public Event AddElement As AddElementEventHandler
	Public Event AddRangeElement As AddRangeElementEventHandler

	Public Event RemoveElement As RemoveElementEventHandler
	Public Event RemoveRangeElements As RemoveRangeElementsEventHandler
	Public Delegate Sub ClearElementsEventHandler(ByVal sender As Object, ByVal e As EventArgs)
	Public Delegate Sub AddElementEventHandler(ByVal sender As Object, ByVal e As ConnectionPoint)
	Public Delegate Sub AddRangeElementEventHandler(ByVal sender As Object, ByVal e As ICollection)
	Public Delegate Sub RemoveElementEventHandler(ByVal sender As Object, ByVal e As ConnectionPoint)
	Public Delegate Sub RemoveRangeElementsEventHandler(ByVal sender As Object, ByVal e As ICollection)

	''' <summary>
	''' Exposes the inner list itself; changes through it, or a new list assigned here, raise no
	''' events.
	''' </summary>
	Public Property ConnectionPoints() As ArrayList
		Get
			Return _array
		End Get
		Set(ByVal Value As ArrayList)
			_array = Value
		End Set
	End Property

	Default Public Overridable Property Item(ByVal index As Integer) As ConnectionPoint
		Get
			Return CType(_array(index), ConnectionPoint)
		End Get
		Set(ByVal Value As ConnectionPoint)
			_array(index) = Value
		End Set
	End Property
	''' <summary>
	''' Returns the index ArrayList.Add assigned, equal to the previous Count.
	''' </summary>
	Public Overridable Function Add(ByVal value As ConnectionPoint) As Integer
		Dim result As Integer = _array.Add(value)
		RaiseEvent AddElement(Me, value)
		Return result
	End Function
	Public Overridable Sub AddRange(ByVal c As ICollection)
		_array.AddRange(c)
		RaiseEvent AddRangeElement(Me, c)
	End Sub
	''' <summary>
	''' Handlers get a fresh EventArgs with no data, so they cannot learn which points were removed.
	''' </summary>
	Public Overridable Sub Clear()
		_array.Clear()
		RaiseEvent ClearElements(Me, New EventArgs())
	End Sub
	Public Overridable Function Contains(ByVal item As ConnectionPoint) As Boolean
		Return _array.Contains(item)
	End Function
	Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			Return _array.Count
		End Get
	End Property
	Public Overridable Function IndexOf(ByVal value As ConnectionPoint) As Integer
		Return _array.IndexOf(value)
	End Function
	Public Overridable Function IndexOf(ByVal value As ConnectionPoint, ByVal startIndex As Integer) As Integer
		Return _array.IndexOf(value, startIndex)
	End Function
	Public Overridable Function IndexOf(ByVal value As ConnectionPoint, ByVal startIndex As Integer, ByVal count As Integer) As Integer
		Return _array.IndexOf(value, startIndex, count)
	End Function
	Public Overridable Sub Insert(ByVal index As Integer, ByVal value As ConnectionPoint)
		_array.Insert(index, value)
	End Sub
	Public Overridable Sub InsertRange(ByVal index As Integer, ByVal c As ICollection)
		_array.InsertRange(index, c)
	End Sub
	Public Overridable Function LastIndexOf(ByVal value As ConnectionPoint) As Integer
		Return _array.LastIndexOf(value)
	End Function
	Public Overridable Function LastIndexOf(ByVal value As ConnectionPoint, ByVal startIndex As Integer) As Integer
		Return _array.LastIndexOf(value, startIndex)
	End Function
	Public Overridable Function LastIndexOf(ByVal value As ConnectionPoint, ByVal startIndex As Integer, ByVal count As Integer) As Integer
		Return _array.LastIndexOf(value, startIndex, count)
	End Function
	''' <summary>
	''' ArrayList.Remove does nothing when obj is absent, yet RemoveElement is still raised with
	''' obj.
	''' </summary>
	Public Overridable Sub Remove(ByVal obj As ConnectionPoint)
		_array.Remove(obj)
		RaiseEvent RemoveElement(Me, obj)
	End Sub
	Public Overridable Sub RemoveAt(ByVal index As Integer)
		' The point is read before removal so the event can carry it; an out-of-range index throws
		' before the list changes.
		Dim obj As ConnectionPoint = CType(_array(index), ConnectionPoint)
		_array.RemoveAt(index)
		RaiseEvent RemoveElement(Me, obj)
	End Sub
	Public Overridable Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
		' The range is taken before RemoveRange and passed to handlers; an index or count outside
		' the list throws before any removal.
		Dim c As ArrayList = _array.GetRange(index, count)
		_array.RemoveRange(index, count)
		RaiseEvent RemoveRangeElements(Me, c)
	End Sub
	''' <summary>
	''' Unlike the path element list, every element is cloned regardless of selection. The first
	''' pass clones points with no CloneHolder yet; the second collects each CloneHolder in order,
	''' so [p, q] becomes [p', q'], where p' may be a copy made earlier by other cloning code. The
	''' loop casts need every item to be a GraphicElement, and the new array is assigned directly,
	''' so no events fire.
	''' </summary>
	Public Overridable Function Clone() As Object Implements ICloneable.Clone
		Dim obj As New ConnectionPointArrayList()
		Dim al As New ArrayList()
		Dim ge, c As GraphicElement
		For Each ge In _array
			If ge.CloneHolder Is Nothing Then
				ge.Clone()
			End If
		Next ge
		For Each c In _array
			al.Add(c.CloneHolder)
		Next c
		obj._array = al
		Return obj
	End Function
	''' <summary>
	''' Enumerates the inner ArrayList directly, so modifying the list mid-enumeration makes the
	''' enumerator throw.
	''' </summary>
	Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
		Return _array.GetEnumerator()
	End Function
	Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
		_array.CopyTo(array, index)
	End Sub
	Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
		Get
			Return _array.IsSynchronized
		End Get
	End Property
	Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
		Get
			Return _array.SyncRoot
		End Get
	End Property
End Class
