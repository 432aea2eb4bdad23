' Selection point to which path elements attach by their start or end point. Its
' ConnectionArrayList is held WithEvents, so each add, remove or clear in that list is relayed to
' this point's overridable hook, its public event, and the parent when the parent is a
' GraphicElement2. When the point or its parent moves or resizes, every attached path point is
' moved to this point's centre. canConnect runs a veto chain before a link is made, and cloning
' redirects the clones of selected attached paths to this point's clone.
Option Strict On
Option Explicit On 
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing.Printing


Public Class ConnectionPoint
	Inherits SelectionPoint
#Region "Events"
	Public Event ConnectionRemoved As ConnectionRemovedEventHandler
	Public Event ConnectionsCleared As ConnectionsClearedEventHandler
	Public Event ConnectionAdded As ConnectionAddedEventHandler
	Public Event Connecting As ConnectingEventHandler
	Public Delegate Sub ConnectionAddedEventHandler(ByVal sender As Object, ByVal e As GraphicElement)
	Public Delegate Sub ConnectionRemovedEventHandler(ByVal sender As Object, ByVal e As GraphicElement)
	Public Delegate Sub ConnectionsClearedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
	Public Delegate Sub ConnectingEventHandler(ByVal sender As ConnectionPoint, ByVal e As ConnectionEventArgs)
#End Region 'Events
#Region "Properties"
	''' <summary>
	''' WithEvents field: assigning a new list, through Connections or CloneDataImpl, moves the
	''' Handles bindings below to that list.
	''' </summary>
	Protected WithEvents _connections As ConnectionArrayList
	Public Property Connections() As ConnectionArrayList
		Get
			Return _connections
		End Get
		Set(ByVal Value As ConnectionArrayList)
			_connections = Value
		End Set
	End Property
#End Region 'Properties
#Region "Functions"
	''' <summary>
	''' Empty hooks for subclasses; each runs before the matching public event is raised.
	''' </summary>
	Public Overridable Sub OnConnectionAdded(ByVal sender As Object, ByVal e As GraphicElement)

	End Sub
	Public Overridable Sub OnConnectionRemoved(ByVal sender As Object, ByVal e As GraphicElement)

	End Sub
	Public Overridable Sub OnConnectionsCleared(ByVal sender As Object, ByVal e As EventArgs)

	End Sub
#End Region 'Functions
#Region "EventHandlers"
	''' <summary>
	''' Single-element changes pass this point as sender to the hook and event, while the parent
	''' receives the list as sender.
	''' </summary>
	Private Sub _connections_AddElement(ByVal sender As Object, ByVal e As PathElement) Handles _connections.AddElement
		OnConnectionAdded(Me, e)
		RaiseEvent ConnectionAdded(Me, e)
		If TypeOf parentElement Is GraphicElement2 Then
			CType(parentElement, GraphicElement2).fireConnectionAdded(sender, Me, e)
		End If
	End Sub
	''' <summary>
	''' A range event carries the whole collection, so each element is relayed one at a time; every
	''' item must be a GraphicElement for the loop cast, and the list, not this point, is the sender
	''' throughout.
	''' </summary>
	Private Sub _connections_AddRangeElement(ByVal sender As Object, ByVal e As ICollection) Handles _connections.AddRangeElement
		Dim ge As GraphicElement
		For Each ge In e
			OnConnectionAdded(sender, ge)
			RaiseEvent ConnectionAdded(sender, ge)
			If TypeOf parentElement Is GraphicElement2 Then
				CType(parentElement, GraphicElement2).fireConnectionAdded(sender, Me, ge)
			End If
		Next ge
	End Sub
	Private Sub _connections_RemoveElement(ByVal sender As Object, ByVal e As PathElement) Handles _connections.RemoveElement
		OnConnectionRemoved(Me, e)
		RaiseEvent ConnectionRemoved(Me, e)
		If TypeOf parentElement Is GraphicElement2 Then
			CType(parentElement, GraphicElement2).fireConnectionRemoved(sender, Me, e)
		End If
	End Sub
	Private Sub _connections_RemoveRangeElements(ByVal sender As Object, ByVal e As ICollection) Handles _connections.RemoveRangeElements
		Dim ge As GraphicElement
		For Each ge In e
			OnConnectionRemoved(sender, ge)
			RaiseEvent ConnectionRemoved(sender, ge)
			If TypeOf parentElement Is GraphicElement2 Then
				CType(parentElement, GraphicElement2).fireConnectionRemoved(sender, Me, ge)
			End If
		Next ge
	End Sub
	''' <summary>
	''' A fresh EventArgs is built for the hook and the event rather than forwarding the list's one.
	''' </summary>
	Private Sub _connections_ClearElements(ByVal sender As Object, ByVal e As EventArgs) Handles _connections.ClearElements
		OnConnectionsCleared(Me, New EventArgs())
		RaiseEvent ConnectionsCleared(Me, New EventArgs())
		If TypeOf parentElement Is GraphicElement2 Then
			CType(parentElement, GraphicElement2).fireConnectionsCleared(sender, Me)
		End If
	End Sub
#End Region 'EventHandlers
#Region "IConnectable Members"
	Public Overridable Sub OnConnecting(ByVal sender As ConnectionPoint, ByVal e As ConnectionEventArgs)

	End Sub
	''' <summary>
	''' The result starts as True; the OnConnecting override and then any Connecting handler may set
	''' canConnect to False. Only if none vetoed and a Parent exists is the parent asked, which
	''' needs the parent to implement IConnectable or the CType throws. Handlers see cp as this
	''' point and pp as the candidate path point.
	''' </summary>
	Public Function canConnect(ByVal pp As PathPoint) As Boolean
		Dim cea As New ConnectionEventArgs()
		cea.canConnect = True
		cea.cp = Me
		cea.pp = pp
		Dim ret As Boolean = True
		OnConnecting(Me, cea)
		RaiseEvent Connecting(Me, cea)
		ret = cea.canConnect
		If ret AndAlso Not Parent Is Nothing Then
			ret = CType(Parent, IConnectable).canConnect(Me, pp)

		End If
		Return ret

	End Function
#End Region 'IConnectable Members
#Region "ConnectionPoint()"
	''' <summary>
	''' Unlike the other constructors, this one skips createAll, so the connection colours are not
	''' applied.
	''' </summary>
	Public Sub New()
		MyBase.New()
		_connections = New ConnectionArrayList()
	End Sub
#End Region 'ConnectionPoint()
#Region "ConnectionPoint(GraphicDocument)"
	Public Sub New(ByVal doc As GraphicDocument)
		MyBase.New(doc)
		_connections = New ConnectionArrayList()
		createAll()
	End Sub
#End Region 'ConnectionPoint(GraphicDocument)
#Region "ConnectionPoint(GraphicDocument, ResizeDirection, GraphicElement)"
	Public Sub New(ByVal doc As GraphicDocument, ByVal resizeDirection As ResizeDirection, ByVal resizeTarget As GraphicElement)
		MyBase.New(doc, resizeDirection, resizeTarget)
		_connections = New ConnectionArrayList()
		createAll()
	End Sub
#End Region 'ConnectionPoint(GraphicDocument, ResizeDirection, GraphicElement)
#Region "createAll()"
	''' <summary>
	''' Green in normal and selected state, red while hovered.
	''' </summary>
	Private Sub createAll()
		Me.ForeColor = Color.LightGreen
		Me.SelectedForeColor = Color.LightGreen
		Me.HoverForeColor = Color.Red
	End Sub
#End Region 'createAll()
#Region "void Dispose()"
	''' <summary>
	''' Iterates a copy so the loop is unaffected if Disconnect alters the connection list. A path
	''' element attached here by both ends disconnects both. The final Clear goes to the inner
	''' ArrayList, so no ClearElements event is raised.
	''' </summary>
	Public Overrides Sub Dispose()
		Dim al As New ArrayList(Me.Connections.Connections)
		Dim pe As PathElement
		For Each pe In al
			If pe.StartConnectionPoint Is Me Then
				pe.StartPathPoint.Disconnect()
			End If
			If pe.EndConnectionPoint Is Me Then
				pe.EndPathPoint.Disconnect()
			End If
		Next pe
		Connections.Connections.Clear()
		MyBase.Dispose()
	End Sub
#End Region 'void Dispose()
#Region "void updateLocationOfConnectedPathPoints()"
	''' <summary>
	''' The centre in local coordinates is Width/2 and Height/2 rounded by CInt, which rounds halves
	''' to even: width 5 gives 2, width 7 gives 4. That point is mapped to document coordinates,
	''' then into the path element's own coordinates, becomes the path point's MidPoint, and the
	''' element is refreshed.
	''' </summary>
	Friend Sub updateLocationOfConnectedPathPoints()
		Dim pe As PathElement
		Dim pp As PathPoint = Nothing
		Dim p, p2 As Point
		For Each pe In Connections
			' When both ends of a path element attach here, the start point is the one moved.
			If pe.StartConnectionPoint Is Me Then
				pp = pe.StartPathPoint
			Else
				If pe.EndConnectionPoint Is Me Then
					pp = pe.EndPathPoint
				End If
			End If
			If Not pp Is Nothing Then
				p2 = New Point(CInt(Width / 2), CInt(Height / 2))
				p = PointToDocument(p2)
				pp.MidPoint = pe.PointFromDocument(p)
				pe.Refresh()
			End If

		Next pe
	End Sub
#End Region 'void updateLocationOfConnectedPathPoints()
#Region "void ConnectionPoint_Resize(GraphicElement, EventArgs)"
	''' <summary>
	''' This handler and the three below keep attached paths on this point whenever it or its parent
	''' moves or changes size.
	''' </summary>
	Private Sub ConnectionPoint_Resize(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.Resize
		updateLocationOfConnectedPathPoints()
	End Sub
#End Region 'void ConnectionPoint_Resize(GraphicElement, EventArgs)
#Region "void ConnectionPoint_LocationChanged(GraphicElement, EventArgs)"
	Private Sub ConnectionPoint_LocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.LocationChanged
		updateLocationOfConnectedPathPoints()
	End Sub
#End Region 'void ConnectionPoint_LocationChanged(GraphicElement, EventArgs)
#Region "void ConnectionPoint_ParentLocationChanged(GraphicElement, EventArgs)"
	Private Sub ConnectionPoint_ParentLocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.ParentLocationChanged
		updateLocationOfConnectedPathPoints()
	End Sub
#End Region 'void ConnectionPoint_ParentLocationChanged(GraphicElement, EventArgs)
#Region "void ConnectionPoint_ParentResize(GraphicElement, EventArgs)"
	Private Sub ConnectionPoint_ParentResize(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles MyBase.ParentResize
		updateLocationOfConnectedPathPoints()
	End Sub
#End Region 'void ConnectionPoint_ParentResize(GraphicElement, EventArgs)
#Region "void ConnectionPoint_DoubleClick(object, MouseEventArgs)"
	Private Sub ConnectionPoint_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.DoubleClick
		' Only a left-button double-click starts a new path here. With exactly Control held and no
		' other modifier, the point is added at the path's beginning and its end is connected
		' here; otherwise it is added at the end and its start is connected here. Mouse
		' destination and target are cleared afterwards.
		If lastPressedButton = System.Windows.Forms.MouseButtons.Left Then
			restoreCursor()

			Document.newPathUnderConstruction()
			' Mouse coordinates are local to this point, so they are mapped to document
			' coordinates before the path point is added.
			Dim p As Point = PointToDocument(New Point(e.X, e.Y))
			If System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
				Document.addPathPointToEndOfPath = False
				Document.addNewPathPointAtBeginningToPathUnderConstruction(p.X, p.Y)
				CType(Document.getPathUnderConstruction(), PathElement).EndPathPoint.ConnectTo(Me)
			Else
				Document.addPathPointToEndOfPath = True
				Document.addNewPathPointAtEndToPathUnderConstruction(p.X, p.Y)
				CType(Document.getPathUnderConstruction(), PathElement).StartPathPoint.ConnectTo(Me)
			End If
			Document.clearMouseDestination()
			Document.clearMouseTarget()
		End If
	End Sub
#End Region 'void ConnectionPoint_DoubleClick(object, MouseEventArgs)
#Region "void CloneDataImpl(GraphicElement)"
	''' <summary>
	''' master is the new copy, not the source. CloneHolder must already point at it, as Clone
	''' ensures, because the list clone and the redirection below read it. The cloned list holds
	''' only clones of selected path elements, and assigning it rebinds the copy's handlers. Each
	''' such clone then has its matching connection point set to this point's clone; when both ends
	''' attach here, ElseIf redirects the start only.
	''' </summary>
	Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
		MyBase.CloneDataImpl(master)
		Dim sp As ConnectionPoint = CType(master, ConnectionPoint)
		With sp
			._connections = CType(Connections.Clone(), ConnectionArrayList)

			Dim pe As PathElement
			For Each pe In Connections
				If pe.Selected Then
					If pe.StartConnectionPoint Is Me Then
						CType(pe.CloneHolder, PathElement).StartConnectionPoint = CType(CloneHolder, ConnectionPoint)
					ElseIf pe.EndConnectionPoint Is Me Then
						CType(pe.CloneHolder, PathElement).EndConnectionPoint = CType(CloneHolder, ConnectionPoint)
					End If
				End If
			Next pe
		End With
	End Sub
#End Region 'void CloneDataImpl(GraphicElement)
#Region "GraphicElement Clone()"
	Public Overrides Function Clone() As Object
		Dim o As New ConnectionPoint(doc)
		' CloneHolder is set before CloneDataImpl so selected attached paths can be pointed at the
		' new copy.
		CloneHolder = o
		CloneDataImpl(o)
		Return o
	End Function
#End Region 'GraphicElement Clone()
End Class
