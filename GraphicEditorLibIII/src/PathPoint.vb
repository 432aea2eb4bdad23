' A small square handle marks one point of a path element and can attach that path's first or last
' point to a connection point on another element. The point stores no connection of its own. It
' reads and writes its parent path's start or end connection slot, so only the parent's start or
' end point can ever count as connected. A drag runs through OnMouseDown, OnMouseMove and
' OnMouseUp: the press arms isMoving, each move shifts the point, reports the drag and re-tests
' for a connection, and the release drops it and may snap it to the grid. Double-clicking an end
' point removes it and hands the path back to the document for further construction.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Public Class PathPoint : Inherits GraphicElement

#Region "Events"

    Public Event Connected(ByVal sender As Object, ByVal cp As ConnectionPoint)
    Public Event Disconnected(ByVal sender As Object, ByVal cp As ConnectionPoint)
    ''' <summary>
    ''' Raised only from the ConnectionPoint setter, and only when the stored reference actually
    ''' changes.
    ''' </summary>
    Public Event ConnectionChanged(ByVal sender As PathPoint, ByVal cp As ConnectionPoint)

#End Region

    ''' <summary>
    ''' This constructor sets no document, colours or size; only the document constructor applies
    ''' the defaults from createAll.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    ''' <summary>
    ''' Defaults are black when idle or selected, red under the mouse, and an 8 by 8 square.
    ''' </summary>
    Private Sub createAll()
        Me.ForeColor = Color.Black
        Me.SelectedForeColor = Color.Black
        Me.HoverForeColor = Color.Red
        Me.Size = New Size(8, 8)
    End Sub

    ''' <summary>
    ''' Disconnecting first removes the parent path from the connection point's Connections list, so
    ''' that list does not keep a path whose point is gone.
    ''' </summary>
    Public Overrides Sub Dispose()
        If isConnected() Then
            Me.Disconnect()
        End If
        MyBase.Dispose()
    End Sub

#Region "Overrides for Onxxx-Functions for basic Looks and Feel"

    ''' <summary>
    ''' The hit region is the whole square in local coordinates, the same area that OnPaint fills.
    ''' </summary>
    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        grPath.AddRectangle(New Rectangle(0, 0, Me.Width, Me.Height))
    End Sub

    ''' <summary>
    ''' Hover colour wins over the selected colour, which wins over the normal colour; OnPrint uses
    ''' the same order.
    ''' </summary>
    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim fc As Color
        If Me.isMouseInside Then
            fc = Me.HoverForeColor
        ElseIf Me.Selected Then
            fc = Me.SelectedForeColor
        Else
            fc = Me.ForeColor
        End If
        Using br As New SolidBrush(fc)
            e.Graphics.FillRectangle(br, 0, 0, Me.Width, Me.Height)
        End Using
    End Sub

    Public Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim fc As Color

        If Me.isMouseInside Then
            fc = Me.HoverForeColor
        ElseIf Me.Selected Then
            fc = Me.SelectedForeColor
        Else
            fc = Me.ForeColor
        End If
        ' The rectangle is given as left, top, left+width, top+height, shifted by the offsets. For
        ' example, X=100, offsetX=20 and Width=8 give 80 to 88.
        doc.RenderDirectRectangle(Me.X - offsetX, Me.Y - offsetY, Me.X - offsetX + Me.Width, Me.Y - offsetY + Me.Height, fc, 0.0, fc)
    End Sub

#End Region

#Region "Private Functions"

    Public Function isStartPoint() As Boolean
        Dim pe As PathElement
        pe = Me.Parent
        If pe Is Nothing Then Return False
        Return pe.StartPathPoint Is Me
    End Function

    Public Function isEndPoint() As Boolean
        Dim pe As PathElement
        pe = Me.Parent
        If pe Is Nothing Then Return False
        Return pe.EndPathPoint Is Me
    End Function

    ''' <summary>
    ''' Middle points are never connected, even though the parent may have connection slots set for
    ''' its ends.
    ''' </summary>
    Public Function isConnected() As Boolean
        Dim pe As PathElement
        pe = Me.Parent
        If pe Is Nothing Then
            Return False
        End If
        If isStartPoint() Then
            Return Not pe.StartConnectionPoint Is Nothing
        ElseIf isEndPoint() Then
            Return Not pe.EndConnectionPoint Is Nothing
        Else
            Return False
        End If
    End Function

#End Region

#Region "Connectors"

    Public Overridable Sub OnConnectionChanged(ByVal sender As PathPoint, ByVal cp As ConnectionPoint)
    End Sub

    ''' <summary>
    ''' Setting the same reference again changes nothing and fires neither OnConnectionChanged nor
    ''' the event.
    ''' </summary>
    Public Property ConnectionPoint() As ConnectionPoint
        Get
            Return getConnectionPoint()
        End Get
        Set(ByVal value As ConnectionPoint)
            Dim old As ConnectionPoint
            old = getConnectionPoint()
            setConnectionPoint(value)
            If Not old Is value Then
                Me.OnConnectionChanged(Me, value)
                RaiseEvent ConnectionChanged(Me, value)
            End If
        End Set
    End Property

    Protected Function getConnectionPoint() As ConnectionPoint
        Dim pe As PathElement
        pe = Me.Parent
        If pe Is Nothing Then
            Return Nothing
        End If
        If isStartPoint() Then
            Return pe.StartConnectionPoint
        ElseIf isEndPoint() Then
            Return pe.EndConnectionPoint
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A path with a single point uses the document's addPathPointToEndOfPath flag to pick the
    ''' slot. When the flag is True the lone point fills StartConnectionPoint, otherwise
    ''' EndConnectionPoint. With more points, a middle point writes nothing.
    ''' </summary>
    Protected Sub setConnectionPoint(ByVal cp As ConnectionPoint)
        Dim pe As PathElement
        pe = Me.Parent
        If pe Is Nothing Then
            Exit Sub
        End If
        If pe.PathPoints.Count = 1 Then
            If Me.Document.addPathPointToEndOfPath Then
                pe.StartConnectionPoint = cp
            Else
                pe.EndConnectionPoint = cp
            End If
        Else
            If isStartPoint() Then
                pe.StartConnectionPoint = cp
            ElseIf isEndPoint() Then
                pe.EndConnectionPoint = cp
            End If
        End If
    End Sub

    Public Overridable Sub OnConnected(ByVal sender As PathPoint, ByVal cp As ConnectionPoint)
    End Sub

    Public Overridable Sub OnDisconnected(ByVal sender As PathPoint, ByVal cp As ConnectionPoint)
    End Sub

    ''' <summary>
    ''' The order matters. The slot is filled first so getConnectionPoint sees it, the point's
    ''' centre moves onto the connection point's centre, the path is registered in cp.Connections,
    ''' and only then do the hooks, the event, the path's OnConnected and the dirty notice run.
    ''' </summary>
    Public Sub ConnectTo(ByVal cp As ConnectionPoint)
        Dim pe As PathElement
        Dim c As ConnectionEventArgs

        pe = Me.Parent
        Me.ConnectionPoint = cp
        ' The centre uses CInt with banker's rounding: a width of 7 gives CInt(3.5)=4 and a width
        ' of 9 gives CInt(4.5)=4.
        Me.MidPoint = pe.PointFromDocument(cp.PointToDocument(New Point(CInt(cp.Width / 2), CInt(cp.Height / 2))))
        pe.Refresh()
        cp.Connections.Add(pe)
        Me.OnConnected(Me, cp)
        RaiseEvent Connected(Me, cp)
        c = New ConnectionEventArgs
        c.cp = cp
        c.pp = Me
        pe.OnConnected(Me, c)
        Document.fireDirtyChangeStructureChangedEvent()
    End Sub

    ''' <summary>
    ''' Hooks, the event, the path's OnDisconnected and the dirty notice fire even when there was no
    ''' connection, with Nothing passed as the connection point.
    ''' </summary>
    Public Sub Disconnect()
        Dim pe As PathElement
        Dim oldCp As ConnectionPoint
        Dim c As ConnectionEventArgs

        pe = Me.Parent
        oldCp = Me.ConnectionPoint
        If Not oldCp Is Nothing Then
            ' The path leaves the old Connections list before the slot is cleared, while oldCp
            ' still holds the reference.
            oldCp.Connections.Remove(pe)
            Me.ConnectionPoint = Nothing
        End If
        Me.OnDisconnected(Me, oldCp)
        RaiseEvent Disconnected(Me, oldCp)
        c = New ConnectionEventArgs
        c.cp = oldCp
        c.pp = Me
        pe.OnDisconnected(Me, c)
        Document.fireDirtyChangeStructureChangedEvent()
    End Sub

    ''' <summary>
    ''' x and y are in this point's local coordinates and are turned into document coordinates for
    ''' the lookup. A hit is accepted only if cp.canConnect agrees and the parent's OnConnecting
    ''' leaves e.canConnect set.
    ''' </summary>
    Public Function testConnectability(ByVal x As Integer, ByVal y As Integer) As ConnectionPoint
        Dim pt As Point
        pt = Me.PointToDocument(New Point(x, y))
        Dim cp As ConnectionPoint
        cp = Document.PaintJobs.getConnectionPointAt(pt.X, pt.Y, Me.Parent)
        If cp Is Nothing Then
            Return Nothing
        Else
            Dim pe As PathElement
            pe = Me.Parent
            ' Check whether the control's members are able to connect
            Dim e As New ConnectionEventArgs
            e.cp = cp
            e.pp = Me
            pe.OnConnecting(Me, e)
            If cp.canConnect(Me) AndAlso e.canConnect Then
                Return cp
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Only start and end points take part. There are four cases: the same connection point means
    ''' nothing is done, no hit means a disconnect, a free point connects, and a different hit
    ''' disconnects before connecting, so the old list drops the path before the new one gains it.
    ''' </summary>
    Public Sub connectabilityImpl(ByVal x As Integer, ByVal y As Integer)
        Dim pe As PathElement
        Dim newCp As ConnectionPoint
        Dim oldCp As ConnectionPoint
        pe = Me.Parent
        If Me.isStartPoint OrElse Me.isEndPoint Then
            newCp = Me.testConnectability(x, y)
            oldCp = Me.getConnectionPoint()
            If Not oldCp Is newCp Then
                If newCp Is Nothing Then
                    Me.Disconnect()
                Else
                    If oldCp Is Nothing Then
                        Me.ConnectTo(newCp)
                    Else
                        Me.Disconnect()
                        Me.ConnectTo(newCp)
                    End If
                End If
            End If
        End If
    End Sub

    ' This helper function is for movement and disconnection mania. 
    ' Bad behaver could disconnect the startpoint of a connection by too much movement of the control and other difficulties.
    ' This should be prevented here.
    Public Function distance(ByVal p1 As Point, ByVal p2 As Point) As Integer
        Dim x As Integer
        Dim y As Integer
        Dim sqr As Double
        x = p2.X - p1.X
        y = p2.Y - p1.Y
        ' The result is rounded by CInt. For example, dx=10 and dy=11 give about 14.87, which
        ' becomes 15.
        sqr = Math.Sqrt(x * x + y * y)
        Return CInt(sqr)
    End Function

    ''' <summary>
    ''' A connected point may move only when its new location, in document coordinates, lies more
    ''' than 15 units from the connection point's centre. A distance of exactly 15 still holds it in
    ''' place, so small drags cannot tear the end away. Unconnected points always move.
    ''' </summary>
    Private Function canMoveTo(ByVal newLoc As Point) As Boolean
        Dim pe As PathElement
        Dim pt1 As Point
        Dim pt2 As Point
        Dim cp As ConnectionPoint

        pe = Me.Parent
        If Me.isConnected() Then
            cp = Me.ConnectionPoint
            pt1 = cp.PointToDocument(New Point(CInt(cp.Width / 2), CInt(cp.Height / 2)))
            pt2 = Me.Parent.PointToDocument(newLoc)
            ' Here we decide, how heavy the pull to disconnect endspoint from their connectorpoint should be.
            If distance(pt1, pt2) > 15 Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Every press records the button and the origin. A right click stops there and leaves the
    ''' selection and isMoving unchanged.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.lastPressedButton = e.Button
        Me.mouseOrigin.X = e.X
        Me.mouseOrigin.Y = e.Y
        ' Is it the right mousebutton? Then allow the parentmenu to show and return.
        If Me.lastPressedButton = MouseButtons.Right Then
            Return
        End If
        ' If key-CTRL is pressed while mouse is clicked
        ' then toggel the selection mode and don't deselect all other selected first
        If Control.ModifierKeys = Keys.Control Then
            Me.Selected = Not Me.Selected
        Else
            ' An already selected point keeps the other selected elements, so a group drag can
            ' start from it.
            If Not Me.Selected Then
                Document.deselectAll()
                Me.Selected = True
            End If
        End If
        Dim c As SelectionChangedEventArgs
        c = New SelectionChangedEventArgs
        c.element = Me
        Me.Document.fireSelectionChangedEvent(c)
        ' A Ctrl-click that deselects the point also prevents the drag.
        Me.isMoving = (Me.Selected AndAlso Me.Moveable)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.isMoving Then
            Dim mouseMove As Size
            ' mouseOrigin is set only in OnMouseDown, so every move is measured against the press
            ' position.
            mouseMove = New Size(e.X - Me.mouseOrigin.X, e.Y - Me.mouseOrigin.Y)
            Dim newLocation As Point
            newLocation = New Point(Me.X + mouseMove.Width, Me.Y + mouseMove.Height)
            ' No position change means no refresh, no drag dispatch and no connection test.
            If Me.Location.Equals(newLocation) Then Exit Sub
            If canMoveTo(newLocation) Then
                Me.Location = newLocation
            End If
            Dim pe As PathElement
            Dim pt As Point
            pe = Me.Parent
            If Not pe Is Nothing Then
                pe.Refresh()
                pt = Me.Parent.PointToDocument(Me.MidPoint)
                Document.DragDispatcher(Parent, pt.X, pt.Y)
                ' The test runs at the point's own centre even when canMoveTo blocked the move, so
                ' a held point keeps or re-finds its connection.
                Me.connectabilityImpl(CInt(Me.Width / 2), CInt(Me.Height / 2))
            End If
        End If

    End Sub

    ''' <summary>
    ''' The drop is reported before snapping, and doSnapToGrid leaves connected points where they
    ''' are. isMoving is cleared only after the snap.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.isMoving Then
            Dim pt As Point
            pt = Me.Parent.PointToDocument(Me.MidPoint)
            Document.DropDispatcher(Parent, pt.X, pt.Y, Me)
            Dim pe As PathElement
            pe = Me.Parent
            pe.Refresh()
            If Document.SnapToGrid Then
                Me.doSnapToGrid()
            End If
            Me.isMoving = False
            Me.Document.fireDirtyChangedMoveEvent()
        End If
    End Sub

#End Region

#Region "Handle the remove-ability of a PathPoint"

    ''' <summary>
    ''' Disconnecting first keeps the connection point's Connections list from holding the parent
    ''' after the point is gone.
    ''' </summary>
    Public Sub removeFromPathElement()
        If Me.isConnected() Then
            Me.Disconnect()
        End If
        Me.Parent.GraphicElements.Remove(Me)
    End Sub

#End Region

#Region "Clone"

    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim p As PathPoint
        p = master
    End Sub

    ''' <summary>
    ''' The copy is built on the same document, so it receives the createAll defaults. It is stored
    ''' in CloneHolder before CloneDataImpl runs.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim p As PathPoint
        p = New PathPoint(doc)
        Me.CloneHolder = p
        CloneDataImpl(p)
        Return p
    End Function

#End Region

#Region "Key- and Mous-Handling"

    ''' <summary>
    ''' Connected points are not snapped, so they stay on their connection point. Each axis moves to
    ''' the nearer grid line, with ties going down. On a grid of 10, x=23 moves by -3 to 20, x=27 by
    ''' +3 to 30, and x=25 by -5 to 20. On a grid of 15 the half is CInt(7.5)=8.
    ''' </summary>
    Public Overrides Sub doSnapToGrid()
        If Me.isConnected Then
            Return
        End If
        Dim hs As Point
        Dim h As Integer
        Dim v As Integer
        hs = Me.PointToDocument(HotSpot)
        ' VB's Mod keeps the sign, so x=-3 gives h=-3. That is at most 5, becomes +3 and lands on
        ' 0.
        h = hs.X Mod Document.GridSize.Width
        v = hs.Y Mod Document.GridSize.Height
        If h <= CInt(Document.GridSize.Width / 2) Then
            h = -h
        Else
            h = Document.GridSize.Width - h
        End If
        If v <= CInt(Document.GridSize.Height / 2) Then
            v = -v
        Else
            v = Document.GridSize.Height - v
        End If
        Me.moveRelative(h, v)
    End Sub

#End Region

#Region "DoubleClick: Dlete or Draw"

    ''' <summary>
    ''' Only the start or end point of a path reacts, and only when no path is already being built.
    ''' The point disconnects and sets the document flag to the end it came from. The path is then
    ''' marked as under construction before the point is removed, so drawing continues from the same
    ''' end.
    ''' </summary>
    Public Overrides Sub OnDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not TypeOf Me.Parent Is PathElement Then Return
        If Not TypeOf Me.doc Is GraphicDocument Then Return
        If doc.isPathConstructing Then Return
        If Not Me.isStartPoint AndAlso Not Me.isEndPoint Then Return
        If Me.isConnected Then Me.Disconnect()
        Document.clearMouseDestination()
        Document.clearMouseTarget()
        If Me.isEndPoint Then
            Document.addPathPointToEndOfPath = True
        Else
            Document.addPathPointToEndOfPath = False
        End If
        Dim pe As PathElement
        pe = Me.Parent
        doc.setPathUnderConstruction(pe) 'Because the user may decide to double-click out of the canvas.
        Me.removeFromPathElement()
        doc.Refresh()
    End Sub

#End Region

End Class
