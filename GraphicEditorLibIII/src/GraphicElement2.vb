''' <summary>
''' Gives a graphic element a list of connection points that follows its own child elements, and
''' turns changes in that list and in its connections into overridable hooks and public events. When
''' a ConnectionPoint child is added, inserted or removed, or all children are cleared, the matching
''' handler updates ConnectionPoints. The list's own notifications then call the OnConnectionPoint*
''' hook and then the public event. Connections, InputConnections and OutputConnections gather path
''' elements from the connection points, split by which end of each path is attached.
''' getConnectionPointAt hit-tests children in local coordinates and recurses into connectable
''' children, and canConnect lets the Connecting hook and its handlers veto a link.
''' </summary>
Public Class GraphicElement2
    Inherits GraphicElement
    Implements IConnectable
    Public Sub New()
        MyBase.New()
    End Sub
	Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
    End Sub
	''' <summary>
	''' Empties the connection-point collection's inner ConnectionPoints list before the base class
	''' disposes the element.
	''' </summary>
	Public Overrides Sub Dispose()
		ConnectionPoints.ConnectionPoints.Clear()
		MyBase.Dispose()
	End Sub
    Public Event ConnectionsCleared As ConnectionsClearedEventHandler
    Public Event ConnectionRemoved As ConnectionRemovedEventHandler
	Public Event Connecting As ConnectingEventHandler
    Public Event ConnectionPointsCleared As ConnectionPointsClearedEventHandler
	Public Event ConnectionPointRemoved As ConnectionPointRemovedEventHandler
	Public Event ConnectionAdded As ConnectionAddedEventHandler
	Public Event ConnectionPointAdded As ConnectionPointAddedEventHandler


    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the add, remove and clear
    ''' notifications of whichever list is currently assigned.
    ''' </summary>
    Protected WithEvents _connectionPoints As ConnectionPointArrayList = New ConnectionPointArrayList()
    Public Property ConnectionPoints() As ConnectionPointArrayList
        Get
            Return _connectionPoints
        End Get
        Set(ByVal Value As ConnectionPointArrayList)
            ' Assigning a new list moves the WithEvents handlers to it, so the previous list's
            ' notifications no longer reach this element; CloneDataImpl assigns the clone's list
            ' through this setter.
            _connectionPoints = Value
        End Set
    End Property
    ''' <summary>
    ''' Appends the connections of each connection point, in list order, to targetArr when one is
    ''' given, otherwise to a new list; passing an existing list lets a caller gather results from
    ''' several elements into one.
    ''' </summary>
    Public Function Connections(Optional ByVal targetArr As ArrayList = Nothing) As ArrayList Implements IConnectable.Connections
        Dim retVal As ArrayList = targetArr
        If retVal Is Nothing Then retVal = New ArrayList()
        Dim cp As ConnectionPoint
        For Each cp In ConnectionPoints
            retVal.AddRange(cp.Connections)
        Next
        Return retVal
    End Function
    Public Function InputConnections(Optional ByVal targetArr As ArrayList = Nothing) As ArrayList
        Dim retVal As ArrayList = targetArr
        If retVal Is Nothing Then retVal = New ArrayList()
        Dim cp As ConnectionPoint
        Dim pe As PathElement
        For Each cp In ConnectionPoints
            For Each pe In cp.Connections
                ' Keeps only paths whose end is attached at this point, so a path counts as input
                ' where it ends and, in OutputConnections, as output where it starts.
                If pe.EndConnectionPoint Is cp Then retVal.Add(pe)
            Next
        Next
        Return retVal
    End Function
    Public Function OutputConnections(Optional ByVal targetArr As ArrayList = Nothing) As ArrayList
        Dim retVal As ArrayList = targetArr
        If retVal Is Nothing Then retVal = New ArrayList()
        Dim cp As ConnectionPoint
        Dim pe As PathElement
        For Each cp In ConnectionPoints
            For Each pe In cp.Connections
                If pe.StartConnectionPoint Is cp Then retVal.Add(pe)
            Next
        Next
        Return retVal
    End Function
    Public Delegate Sub ConnectionPointAddedEventHandler(ByVal sender As Object, ByVal e As ConnectionPoint)
    Public Delegate Sub ConnectionPointRemovedEventHandler(ByVal sender As Object, ByVal e As ConnectionPoint)
    Public Delegate Sub ConnectionsClearedEventHandler(ByVal sender As Object, ByVal cp As ConnectionPoint)
    Public Delegate Sub ConnectingEventHandler(ByVal sender As Object, ByVal e As ConnectionEventArgs)
    Public Delegate Sub ConnectionRemovedEventHandler(ByVal sender As Object, ByVal cp As ConnectionPoint, ByVal c As GraphicElement)
    Public Delegate Sub ConnectionAddedEventHandler(ByVal sender As Object, ByVal cp As ConnectionPoint, ByVal c As GraphicElement)
    Public Delegate Sub ConnectionPointsClearedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Overridable Sub OnConnectionPointAdded(ByVal sender As Object, ByVal e As ConnectionPoint)
    End Sub
    Public Overridable Sub OnConnectionPointRemoved(ByVal sender As Object, ByVal e As ConnectionPoint)
    End Sub
    Public Overridable Sub OnConnectionPointsCleared(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' The overridable hook runs before external handlers, and Me replaces the list as sender so
    ''' listeners receive the element rather than the collection.
    ''' </summary>
    Private Sub _connectionPoints_AddElement(ByVal sender As Object, ByVal e As ConnectionPoint) Handles _connectionPoints.AddElement
        OnConnectionPointAdded(Me, e)
        RaiseEvent ConnectionPointAdded(Me, e)
    End Sub
    Private Sub _connectionPoints_AddRangeElement(ByVal sender As Object, ByVal e As System.Collections.ICollection) Handles _connectionPoints.AddRangeElement
        Dim cp As ConnectionPoint
        ' A range notification is split into one hook call and one ConnectionPointAdded event per
        ' point, so handlers never receive a collection.
        For Each cp In e
            OnConnectionPointAdded(Me, cp)
            RaiseEvent ConnectionPointAdded(Me, cp)
        Next
    End Sub
    Private Sub _connectionPoints_RemoveElement(ByVal sender As Object, ByVal e As ConnectionPoint) Handles _connectionPoints.RemoveElement
        OnConnectionPointRemoved(Me, e)
        RaiseEvent ConnectionPointRemoved(Me, e)
    End Sub
    Private Sub _connectionPoints_RemoveRangeElements(ByVal sender As Object, ByVal e As System.Collections.ICollection) Handles _connectionPoints.RemoveRangeElements
        Dim cp As ConnectionPoint
        For Each cp In e
            OnConnectionPointRemoved(Me, cp)
            RaiseEvent ConnectionPointRemoved(Me, cp)
        Next
    End Sub
    ''' <summary>
    ''' Hook and event each get their own new EventArgs instance.
    ''' </summary>
    Private Sub _connectionPoints_ClearElements(ByVal sender As Object, ByVal e As System.EventArgs) Handles _connectionPoints.ClearElements
        OnConnectionPointsCleared(Me, New System.EventArgs)
        RaiseEvent ConnectionPointsCleared(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Scans children in list order and returns the first match, not the topmost one. A
    ''' ConnectionPoint child is returned directly; any other IConnectable child gets the shifted
    ''' point, and its answer ends the search even when it is Nothing. Children that are excluded,
    ''' or are neither kind, are skipped even when they contain the point.
    ''' </summary>
    Public Function getConnectionPointAt(ByVal x As Integer, ByVal y As Integer, ByVal [exclude] As GraphicElement) As ConnectionPoint Implements IConnectable.getConnectionPointAt
        Dim ge As GraphicElement
        Dim pt As System.Drawing.Point
        For Each ge In Me.GraphicElements
            ' A fresh point per child keeps earlier shifts from piling up; for (50,40) and a child
            ' at (30,10) the tested point is (20,30).
            Dim p As New System.Drawing.Point(x, y)
            pt = p
            pt.X = pt.X - ge.X
            pt.Y = pt.Y - ge.Y
            If ge.Contains(pt) Then
                If ge IsNot [exclude] Then
                    If TypeOf ge Is ConnectionPoint Then
                        Return CType(ge, ConnectionPoint)
                    ElseIf TypeOf ge Is IConnectable Then
                        Return CType(ge, IConnectable).getConnectionPointAt(pt.X, pt.Y, [exclude])
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function
    Public Overridable Sub OnConnecting(ByVal sender As Object, ByVal e As ConnectionEventArgs)
    End Sub
	''' <summary>
	''' Starts from canConnect = True, so with no override and no handler any pairing is allowed;
	''' OnConnecting runs first, then each Connecting handler may read or overwrite the flag, and
	''' whatever value is left afterwards is returned.
	''' </summary>
	Public Function canConnect(ByVal cp As ConnectionPoint, ByVal pp As PathPoint) As Boolean Implements IConnectable.canConnect
		Dim e As New ConnectionEventArgs
	    e.canConnect = True
        e.cp = cp
        e.pp = pp
	    OnConnecting(Me, e)
        RaiseEvent Connecting(Me, e)
	    return e.canConnect
    End Function

    Public Overridable Sub OnConnectionAdded(ByVal sender As Object, ByVal cp As ConnectionPoint, ByVal c As GraphicElement)
    End Sub
    Public Overridable Sub OnConnectionRemoved(ByVal sender As Object, ByVal cp As ConnectionPoint, ByVal c As GraphicElement)
    End Sub
    Public Overridable Sub OnConnectionsCleared(ByVal sender As Object, ByVal cp As ConnectionPoint)
    End Sub
    ''' <summary>
    ''' These Friend raisers call the overridable hook and then the public event, always passing Me
    ''' as sender whatever the sender argument holds.
    ''' </summary>
    Friend Sub fireConnectionAdded(ByVal sender As Object, ByVal cp As ConnectionPoint, ByVal c As GraphicElement)
        OnConnectionAdded(Me, cp, c)
        RaiseEvent ConnectionAdded(Me, cp, c)
    End Sub
    Friend Sub fireConnectionRemoved(ByVal sender As Object, ByVal cp As ConnectionPoint, ByVal c As GraphicElement)
        OnConnectionRemoved(Me, cp, c)
        RaiseEvent ConnectionRemoved(Me, cp, c)
    End Sub
    Friend Sub fireConnectionsCleared(ByVal sender As Object, ByVal cp As ConnectionPoint)
        OnConnectionsCleared(Me, cp)
        RaiseEvent ConnectionsCleared(Me, cp)
    End Sub

    ''' <summary>
    ''' Only ConnectionPoint children enter ConnectionPoints; other children are ignored here.
    ''' </summary>
    Private Sub GraphicElement2_ElementAdded(ByVal sender As Object, ByVal e As GraphicElement) Handles Me.ElementAdded
        If TypeOf e Is ConnectionPoint Then ConnectionPoints.Add(CType(e, ConnectionPoint))
    End Sub

    Private Sub GraphicElement2_ElementInserted(ByVal sender As Object, ByVal idx As Integer, ByVal e As GraphicElement) Handles Me.ElementInserted
        ' The point is appended at the end of ConnectionPoints regardless of idx, so its position
        ' there can differ from its position among the children.
        If TypeOf e Is ConnectionPoint Then ConnectionPoints.Add(CType(e, ConnectionPoint))
    End Sub

    Private Sub GraphicElement2_ElementRemoved(ByVal sender As Object, ByVal e As GraphicElement) Handles Me.ElementRemoved
        If TypeOf e Is ConnectionPoint Then ConnectionPoints.Remove(CType(e, ConnectionPoint))
    End Sub

    ''' <summary>
    ''' Clearing the children clears the whole connection-point list, with no type check needed.
    ''' </summary>
    Private Sub GraphicElement2_ElementsCleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ElementsCleared
        ConnectionPoints.Clear()
    End Sub

    ''' <summary>
    ''' The master parameter is the clone being filled, not the source: after the base data, this
    ''' element's Name and a clone of its connection-point list are copied into it.
    ''' </summary>
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim ge As GraphicElement2 = CType(master, GraphicElement2)
        With ge
            .Name = Name
            .ConnectionPoints = CType(ConnectionPoints.Clone(), ConnectionPointArrayList)

        End With
    End Sub

    Public Overrides Function Clone() As Object
        ' CloneHolder is set before CloneDataImpl runs, so GraphicElementArrayList.Clone, which
        ' only clones elements whose CloneHolder is Nothing, reuses this clone instead of making
        ' another during the copy.
        Dim retVal As New GraphicElement2(doc)
        CloneHolder = retVal
        CloneDataImpl(retVal)
        Return retVal
    End Function
    Public Overloads Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        ' A missing name attribute keeps the current Name instead of overwriting it.
        If Not (reader.GetAttribute("name") Is Nothing) Then
            Me.Name = reader.GetAttribute("name")
        End If
    End Sub

    Public Overloads Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        ' Concatenating with "" turns a Nothing Name into a string, so the writer never receives
        ' Nothing as the attribute value.
        writer.WriteAttributeString("name", "" & Name)
    End Sub

End Class
