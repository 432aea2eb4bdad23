' Typed wrapper over an ArrayList of PathElement objects that raises an event after each add,
' remove or clear, so an owner such as ConnectionPoint can react when connections change. Every
' raising mutator changes the inner list first, so handlers see the updated contents. Insert,
' InsertRange and the indexer setter change the list without any event. Clone builds a list of
' clones of only the selected elements, reusing clones already recorded in CloneHolder.
Option Strict On
Option Explicit On 
Imports System
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Printing
Public Class ConnectionArrayList
	Implements ICloneable, Collections.IEnumerable, ICollection
	Protected _array As New ArrayList()
	Public Sub New()
	End Sub
	Public Event AddElement As AddElementEventHandler
	Public Event RemoveRangeElements As RemoveRangeElementsEventHandler
	Public Event RemoveElement As RemoveElementEventHandler
	Public Event AddRangeElement As AddRangeElementEventHandler

	Public Event ClearElements As ClearElementsEventHandler

	Public Delegate Sub ClearElementsEventHandler(ByVal sender As Object, ByVal e As EventArgs)
	Public Delegate Sub AddElementEventHandler(ByVal sender As Object, ByVal e As PathElement)
	Public Delegate Sub RemoveElementEventHandler(ByVal sender As Object, ByVal e As PathElement)
	Public Delegate Sub AddRangeElementEventHandler(ByVal sender As Object, ByVal e As ICollection)
	Public Delegate Sub RemoveRangeElementsEventHandler(ByVal sender As Object, ByVal e As ICollection)

	''' <summary>
	''' Exposes the inner list itself; changing it through this property, or assigning a new list,
	''' raises none of this class's events.
	''' </summary>
	Public Property Connections() As ArrayList
		Get
			Return _array
		End Get
		Set(ByVal Value As ArrayList)
			_array = Value
		End Set
	End Property

	Default Public Overridable Property Item(ByVal index As Integer) As PathElement
		Get
			Return CType(_array(index), PathElement)
		End Get
		Set(ByVal Value As PathElement)
			_array(index) = Value
		End Set
	End Property
	''' <summary>
	''' Returns the index ArrayList.Add assigned, which is the old Count.
	''' </summary>
	Public Overridable Function Add(ByVal value As PathElement) As Integer
		Dim result As Integer = _array.Add(value)
		RaiseEvent AddElement(Me, value)
		Return result
	End Function
	Public Overridable Sub AddRange(ByVal c As ICollection)
		_array.AddRange(c)
		RaiseEvent AddRangeElement(Me, c)
	End Sub
	Public Overridable Sub Clear()
		_array.Clear()
		RaiseEvent ClearElements(Me, New EventArgs())
	End Sub
	Public Overridable Function Contains(ByVal item As PathElement) As Boolean
		Return _array.Contains(item)
	End Function
	Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			Return _array.Count
		End Get
	End Property
	Public Overridable Function IndexOf(ByVal value As PathElement) As Integer
		Return _array.IndexOf(value)
	End Function
	Public Overridable Function IndexOf(ByVal value As PathElement, ByVal startIndex As Integer) As Integer
		Return _array.IndexOf(value, startIndex)
	End Function
	Public Overridable Function IndexOf(ByVal value As PathElement, ByVal startIndex As Integer, ByVal count As Integer) As Integer
		Return _array.IndexOf(value, startIndex, count)
	End Function
	Public Overridable Sub Insert(ByVal index As Integer, ByVal value As PathElement)
		_array.Insert(index, value)
	End Sub
	Public Overridable Sub InsertRange(ByVal index As Integer, ByVal c As ICollection)
		_array.InsertRange(index, c)
	End Sub
	Public Overridable Function LastIndexOf(ByVal value As PathElement) As Integer
		Return _array.LastIndexOf(value)
	End Function
	Public Overridable Function LastIndexOf(ByVal value As PathElement, ByVal startIndex As Integer) As Integer
		Return _array.LastIndexOf(value, startIndex)
	End Function
	Public Overridable Function LastIndexOf(ByVal value As PathElement, ByVal startIndex As Integer, ByVal count As Integer) As Integer
		Return _array.LastIndexOf(value, startIndex, count)
	End Function
	''' <summary>
	''' ArrayList.Remove does nothing when obj is absent, yet RemoveElement is still raised with
	''' obj.
	''' </summary>
	Public Overridable Sub Remove(ByVal obj As PathElement)
		_array.Remove(obj)
		RaiseEvent RemoveElement(Me, obj)
	End Sub
	''' <summary>
	''' The element is read before removal so the event can carry it; an out-of-range index throws
	''' before anything changes.
	''' </summary>
	Public Overridable Sub RemoveAt(ByVal index As Integer)
		Dim obj As PathElement = CType(_array(index), PathElement)
		_array.RemoveAt(index)
		RaiseEvent RemoveElement(Me, obj)
	End Sub
	Public Overridable Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
		' GetRange returns a view over the inner list, so it is copied first; handlers then get
		' the removed elements, e.g. [a,b,c,d] with RemoveRange(1,2) raises the event with [b,c]
		' and leaves [a,d].
		Dim c As New ArrayList(_array.GetRange(index, count))
		_array.RemoveRange(index, count)
		RaiseEvent RemoveRangeElements(Me, c)
	End Sub
	''' <summary>
	''' Two passes: the first clones each selected element that has no CloneHolder yet, relying on
	''' Clone to record the copy there as the Clone methods here do; the second collects the
	''' CloneHolder of each selected element in order. Unselected elements are dropped, so [a
	''' selected, b, c selected] becomes [a', c']. Every item must be a GraphicElement for the loop
	''' casts to succeed, and the new list's array is assigned directly, so no events fire.
	''' </summary>
	Public Overridable Function Clone() As Object Implements ICloneable.Clone
		Dim obj As New ConnectionArrayList()
		Dim al As New ArrayList()
		Dim ge, c As GraphicElement
		For Each ge In _array
			If ge.CloneHolder Is Nothing AndAlso ge.Selected Then
				ge.Clone()
			End If
		Next ge
		For Each c In _array
			If c.Selected Then
				al.Add(c.CloneHolder)
			End If
		Next c
		obj._array = al
		Return obj
	End Function
	''' <summary>
	''' Enumerates the inner ArrayList directly, so changing the list during enumeration makes the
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
