' Draws a polyline through an ordered list of PathPoint child elements, optionally dashed and with
' an arrowhead at the last point or at both ends, and supports hit-testing, painting, printing,
' cloning and XML round-tripping. Child elements added, inserted, removed or cleared are mirrored
' into the _pathPoints list, whose own change events set each point's Moveable flag and are
' re-raised as PathPoint events. Refresh recomputes the bounds from the point midpoints and
' re-bases the children so the box starts at local (0,0). OnDrawRegion and getPathSegmentIndexAt
' describe each segment as a band built by drawLinePath. The first and last points can be tied to
' ConnectionPoints, whose IDs are written as attributes and resolved in postLoadingXML once
' loading is done.
Imports System.Collections
Imports System.Drawing
Imports C1.C1PrintDocument
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Xml
Public Class PathElement
    Inherits GraphicElement

    ''' <summary>
    ''' NONE draws plain lines, SINGLE_ARROW puts a head at the last point, and DOUBLE_ARROW puts
    ''' heads at both the first and the last point.
    ''' </summary>
    Friend _arrow As ArrowType = ArrowType.NONE
    ''' <summary>
    ''' Line width in pixels; it also widens the hit band, the bounds margin and the distance by
    ''' which line ends are pulled back under arrowheads.
    ''' </summary>
    Friend _penSize As Integer = 1
    Friend _dashed As Boolean = False
    ''' <summary>
    ''' ConnectionPoint the first path point is attached to, or Nothing when that end is free;
    ''' assigned through StartConnectionPoint so the change event fires.
    ''' </summary>
    Protected _startConnectionPoint As ConnectionPoint
    Protected _endConnectionPoint As ConnectionPoint

    ''' <summary>
    ''' Unlike the other constructors this one skips createAll, so the colours stay as the base
    ''' constructor leaves them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument, ByVal penSize As Integer)
        MyBase.New(doc)
        Me.PenSize = penSize
        createAll()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument, ByVal arrow As ArrowType)
        MyBase.New(doc)
        Me.Arrow = arrow
        createAll()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument, ByVal penSize As Integer, ByVal arrow As ArrowType)
        MyBase.New(doc)
        Me.Arrow = arrow
        Me.PenSize = penSize
        createAll()
    End Sub
    ''' <summary>
    ''' The properties are set before createAll, which only touches the colours, so the order of
    ''' these calls does not matter.
    ''' </summary>
    Public Sub New(ByVal doc As GraphicDocument, ByVal penSize As Integer, ByVal arrow As ArrowType, ByVal dashed As Boolean)
        MyBase.New(doc)
        Me.Arrow = arrow
        Me.PenSize = penSize
        Me.Dashed = dashed
        createAll()
    End Sub

    Private Sub createAll()
        ' All three state colours are black, so hovering or selecting does not change how the path
        ' looks unless a caller sets other colours.
        Me.ForeColor = Color.Black
        Me.SelectedForeColor = Color.Black
        Me.HoverForeColor = Color.Black
    End Sub


    Public Overrides Sub Dispose()
        ' Connected points are detached first so their links to ConnectionPoints are broken before
        ' the list is emptied and the base class disposes the element.
        For Each pp As PathPoint In PathPoints
            If pp.isConnected() Then pp.Disconnect()
        Next
        PathPoints.PathPoints.Clear()
        MyBase.Dispose()
    End Sub

    Public Property Arrow() As ArrowType
        Get
            Return _arrow
        End Get
        Set(ByVal Value As ArrowType)
            _arrow = Value
        End Set
    End Property

    Public Property PenSize() As Integer
        Get
            Return _penSize
        End Get
        Set(ByVal Value As Integer)
            _penSize = Value
        End Set
    End Property

    Public Property Dashed() As Boolean
        Get
            Return _dashed
        End Get
        Set(ByVal Value As Boolean)
            _dashed = Value
        End Set
    End Property

    '**************************************************************************************************
    '******************************* some Bound-utilities **********************************************
    '**************************************************************************************************
    Protected Overridable Sub normalizeBounds(ByVal newBounds As Rectangle)
        ' newBounds is in this element's local coordinates. Each child moves by -newBounds.X/Y and
        ' the element moves by +newBounds.X/Y, so every child keeps its document position while
        ' the new box starts at local (0,0). Example: newBounds at (4,-1) moves a child at (10,20)
        ' to (6,21) and the element from (100,100) to (104,99).
        For Each ele As GraphicElement In GraphicElements
            ele.Location = New Point(ele.X - newBounds.X, ele.Y - newBounds.Y)
        Next
        If Not Me.Bounds.Equals(newBounds) Then
            Me._bounds = New Rectangle(Me.X + newBounds.X, Me.Y + newBounds.Y, _
             newBounds.Width, newBounds.Height)
        End If
        ' During a drag the stored mouse origin is also in local coordinates, so it must shift
        ' with the origin or the next drag step would be computed from a stale position.
        If Me.isMoving Then
            mouseOrigin.X -= newBounds.X : mouseOrigin.Y -= newBounds.Y
        End If
    End Sub
    Friend Overridable Function calculateNewBounds() As Rectangle
        ' Zero or one point has no extent, so the current bounds are kept unchanged.
        If PathPoints.Count() <= 1 Then
            Return Bounds
        End If
        Dim tpX1, tpX2, tpY1, tpY2 As Integer
        Dim point As PathPoint = PathPoints(0)
        tpX1 = point.MidPoint.X : tpX2 = point.MidPoint.X
        tpY1 = point.MidPoint.Y : tpY2 = point.MidPoint.Y
        For i As Integer = 1 To PathPoints.Count() - 1
            point = PathPoints(i)
            If point.MidPoint.X < tpX1 Then tpX1 = point.MidPoint.X
            If point.MidPoint.X > tpX2 Then tpX2 = point.MidPoint.X
            If point.MidPoint.Y < tpY1 Then tpY1 = point.MidPoint.Y
            If point.MidPoint.Y > tpY2 Then tpY2 = point.MidPoint.Y
        Next
        ' The box is the min/max of the midpoints, grown on every side by selectionDeltaLine +
        ' PenSize so the hit band and line width fit. Example: midpoints (10,20) and (40,5), delta
        ' 5 and pen 1 give a margin of 6 and Rectangle(4, -1, 42, 27).
        Return New Rectangle(tpX1 - (selectionDeltaLine + PenSize), tpY1 - (selectionDeltaLine + PenSize), _
         (tpX2 - tpX1) + 2 * (selectionDeltaLine + PenSize), _
         (tpY2 - tpY1) + 2 * (selectionDeltaLine + PenSize))
    End Function
    Friend Overridable Sub updateBounds()
        Dim r As Rectangle = calculateNewBounds()
        ' Skipping an unchanged box avoids re-basing the children and adjusting the mouse origin
        ' for nothing.
        If r.Equals(Me.Bounds) Then
            Return
        End If
        normalizeBounds(r)
    End Sub
    Public Overrides Sub Refresh()
        ' Bounds come first so the region is rebuilt against the re-based child positions.
        updateBounds()
        updateRegion()
    End Sub

    Private Sub PathElement_ResizableChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles Me.ResizableChanged
        ' Points added later get the same flag in the _pathPoints handlers, so all points stay in
        ' step with Resizable.
        For Each pp As PathPoint In PathPoints
            pp.Moveable = Resizable
        Next
    End Sub
    Public Overrides Function IntersectsWith(ByVal clientRect As System.Drawing.Rectangle) As Boolean
        If Not Visible() Then Return False
        ' self is the element's own box in local coordinates, and clientRect is taken to be in the
        ' same space.
        Dim rect As Rectangle = New Rectangle(0, 0, Width, Height)
        Dim self As Rectangle = rect
        ' zuerst alle Kind-Elemente durchgehe
        For Each ele As GraphicElement In GraphicElements
            ' Each child is tested with the rectangle shifted into that child's coordinates; any
            ' hit on a child counts as a hit on the path.
            rect = New Rectangle(clientRect.X - ele.X, clientRect.Y - ele.Y, clientRect.Width, clientRect.Height)
            If ele.IntersectsWith(rect) Then
                Return True
            End If
        Next
        ' nun das PathElement selbst
        If Not self.IntersectsWith(clientRect) Then
            Return False
        End If
        ' A rectangle that fully encloses the box always hits, so the costlier region test is
        ' skipped.
        If clientRect.Contains(self) Then
            Return True
        End If
        ' The exact test intersects a copy of the region; a Graphics from the document is needed
        ' only because Region.IsEmpty takes one, and both are disposed on each return path.
        Dim reg As Region = Region.Clone()
        reg.Intersect(clientRect)
        Dim g As Graphics = Document.CreateGraphics()
        If reg.IsEmpty(g) Then
            g.Dispose() : reg.Dispose() : Return False
        End If
        g.Dispose() : reg.Dispose() : Return True
    End Function
    Public Overrides Function Contains(ByVal clientPt As System.Drawing.Point) As Boolean
        If Not Visible() Then Return False
        Dim pt As Point
        Dim rect As Rectangle = New Rectangle(0, 0, Width, Height)
        Dim self As Rectangle = rect
        ' zuerst alle Kind-Elemente
        For Each ele As GraphicElement In GraphicElements
            ' As in IntersectsWith, children are checked first with the point translated into
            ' their coordinates.
            pt = New Point(clientPt.X - ele.X, clientPt.Y - ele.Y)
            If ele.Contains(pt) Then
                Return True
            End If
        Next
        If Not self.Contains(clientPt) Then
            Return False
        End If
        Dim reg As Region = Region.Clone()
        ' A 1x1 rectangle at the point turns the point test into a region intersection.
        reg.Intersect(New Rectangle(clientPt.X, clientPt.Y, 1, 1))
        Dim g As Graphics = Document.CreateGraphics()
        If reg.IsEmpty(g) Then
            g.Dispose() : reg.Dispose() : Return False
        End If
        g.Dispose() : reg.Dispose() : Return True
    End Function


    '*****************************************************************************************************
    '**************************** PathPoint-handling *****************************************************
    '*****************************************************************************************************
    Protected WithEvents _pathPoints As PathPointArrayList = New PathPointArrayList
    ''' <summary>
    ''' Half-width of the clickable band around each segment; it also sets the bounds margin, the
    ''' arrowhead size and how far line ends are pulled back.
    ''' </summary>
    Public selectionDeltaLine As Integer = 5
    Public Property PathPoints() As PathPointArrayList
        Get
            Return _pathPoints
        End Get
        Set(ByVal Value As PathPointArrayList)
            _pathPoints = Value
        End Set
    End Property
    ' ***NOTE***:
    ' always change  _pathPoints-Properties not PathPoints-Property !!!!
    ' this avoids recursion 
    Public Event PathPointAdded(ByVal sender As Object, ByVal pp As PathPoint)
    Public Overridable Sub OnPathPointAdded(ByVal sender As Object, ByVal pp As PathPoint)

    End Sub
    Public Event PathPointInserted(ByVal sender As Object, ByVal idx As Integer, ByVal pp As PathPoint)
    Public Overridable Sub OnPathPointInserted(ByVal sender As Object, ByVal idx As Integer, ByVal pp As PathPoint)

    End Sub
    Public Event PathPointRemoved(ByVal sender As Object, ByVal pp As PathPoint)
    Public Overridable Sub OnPathPointRemoved(ByVal sender As Object, ByVal pp As PathPoint)

    End Sub
    Public Event PathPointsCleared(ByVal sender As Object, ByVal e As EventArgs)
    Public Overridable Sub OnPathPointsCleared(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub _pathPoints_AddElement(ByVal sender As Object, ByVal e As PathPoint) Handles _pathPoints.AddElement
        ' Every newly added point takes the element's current Resizable as its Moveable flag
        ' before the overridable hook and then the public event run.
        e.Moveable = Resizable
        OnPathPointAdded(Me, e)
        RaiseEvent PathPointAdded(Me, e)
    End Sub
    Private Sub _pathPoints_AddRangeElement(ByVal sender As Object, ByVal e As ICollection) Handles _pathPoints.AddRangeElement
        For Each ele As PathPoint In e
            ele.Moveable = Resizable
            OnPathPointAdded(Me, ele)
            RaiseEvent PathPointAdded(Me, ele)
        Next
    End Sub
    Private Sub _pathPoints_InsertElement(ByVal sender As Object, ByVal idx As Integer, ByVal pp As PathPoint) Handles _pathPoints.InsertElement
        pp.Moveable = Resizable
        OnPathPointInserted(Me, idx, pp)
        RaiseEvent PathPointInserted(Me, idx, pp)
    End Sub
    ''' <summary>
    ''' Indices are reported per element from the insert position: inserting three points at 2
    ''' reports 2, 3 and 4.
    ''' </summary>
    Private Sub _pathPoints_InsertRangeElements(ByVal sender As Object, ByVal idx As Integer, ByVal c As ICollection) Handles _pathPoints.InsertRangeElements
        Dim i As Integer = 0
        For Each pp As PathPoint In c
            pp.Moveable = Resizable
            OnPathPointInserted(Me, idx + i, pp)
            RaiseEvent PathPointInserted(Me, idx + i, pp)
            i += 1
        Next
    End Sub
    Private Sub _pathPoints_RemoveElement(ByVal sender As Object, ByVal e As PathPoint) Handles _pathPoints.RemoveElement
        OnPathPointRemoved(Me, e)
        RaiseEvent PathPointRemoved(Me, e)
    End Sub
    ''' <summary>
    ''' A removed range is reported as one PathPointRemoved per point, in the collection's order.
    ''' </summary>
    Private Sub _pathPoints_RemoveRangeElements(ByVal sender As Object, ByVal e As ICollection) Handles _pathPoints.RemoveRangeElements
        For Each ele As PathPoint In e
            OnPathPointRemoved(Me, ele)
            RaiseEvent PathPointRemoved(Me, ele)
        Next
    End Sub
    Private Sub _pathPoints_ClearElements(ByVal sender As Object, ByVal e As EventArgs) Handles _pathPoints.ClearElements
        OnPathPointsCleared(Me, New EventArgs)
        RaiseEvent PathPointsCleared(Me, New EventArgs)
    End Sub

    Public ReadOnly Property StartPathPoint() As PathPoint
        Get
            ' Nothing on an empty list, so callers must check before using the point.
            If PathPoints.Count() > 0 Then
                Return PathPoints(0)
            End If
            Return Nothing
        End Get
    End Property

    Public Event StartConnectionPointChanged(ByVal sender As Object, ByVal e As ConnectionPoint)
    Public Overridable Sub OnStartConnectionPointChanged(ByVal sender As Object, ByVal e As ConnectionPoint)

    End Sub
    Public Property StartConnectionPoint() As ConnectionPoint
        Get
            Return _startConnectionPoint
        End Get
        Set(ByVal Value As ConnectionPoint)
            ' The field is assigned before the comparison, and the comparison is by reference, so
            ' setting the same object again, or Nothing when already Nothing, raises no event.
            Dim oldValue As ConnectionPoint = _startConnectionPoint
            _startConnectionPoint = Value
            If oldValue Is Value Then Return
            OnStartConnectionPointChanged(Me, Value)
            RaiseEvent StartConnectionPointChanged(Me, Value)
        End Set
    End Property

    Public ReadOnly Property EndPathPoint() As PathPoint
        Get
            ' Nothing on an empty list; with a single point it is the same object as
            ' StartPathPoint.
            If PathPoints.Count() > 0 Then
                Return PathPoints(PathPoints.Count() - 1)
            End If
            Return Nothing
        End Get
    End Property

    Public Event EndConnectionPointChanged(ByVal sender As Object, ByVal e As ConnectionPoint)
    Public Overridable Sub OnEndConnectionPointChanged(ByVal sender As Object, ByVal e As ConnectionPoint)

    End Sub
    Public Property EndConnectionPoint() As ConnectionPoint
        Get
            Return _endConnectionPoint
        End Get
        Set(ByVal Value As ConnectionPoint)
            ' Same pattern as StartConnectionPoint: the event fires only when the referenced
            ' object changes.
            Dim oldValue As ConnectionPoint = _endConnectionPoint
            _endConnectionPoint = Value
            If oldValue Is Value Then Return
            OnEndConnectionPointChanged(Me, Value)
            RaiseEvent EndConnectionPointChanged(Me, Value)
        End Set
    End Property


    '****************************************************************************************************
    '************************** some drawingUtilities ***************************************************
    '****************************************************************************************************
    Public Overridable Function relativerPunkt(ByVal p1 As Point, ByVal p2 As Point, _
     ByVal distanz As Double, ByVal angle As Double) As Point
        ' Takes the direction from p1 to p2, turns it by angle degrees and returns the point
        ' distanz pixels from p1 along that direction. Example: p1 (0,0), p2 (10,0), distanz 5,
        ' angle 90 gives (0,5); angle 0 gives (5,0), a point on the segment.
        Dim x As Integer = p2.X - p1.X : Dim y As Integer = p2.Y - p1.Y
        Dim theta As Double = Math.Atan2(y, x)
        Dim thetaDegrees As Single = theta * 360 / (2 * Math.PI)
        ' The two Rotate calls add up, so the matrix turns by the segment angle plus the extra
        ' angle.
        Dim m As New Drawing2D.Matrix
        m.Rotate(thetaDegrees)
        m.Rotate(angle)
        Dim p6 As New PointF(distanz, 0)
        Dim parray() As PointF = {p6}
        m.TransformPoints(parray)
        p6 = parray(0)
        p6.X += p1.X : p6.Y += p1.Y
        ' The float result is converted to integer coordinates, so results can be off by up to a
        ' pixel.
        Return New Point(p6.X, p6.Y)
    End Function
    Protected Sub drawLinePath(ByVal grPath As Drawing2D.GraphicsPath, ByVal p1 As Point, ByVal p2 As Point)
        ' Builds a rectangle around the segment with half-width selectionDeltaLine + PenSize/2.
        ' Example: delta 5, pen 2, segment (0,0)-(10,0) gives half-width 6 and corners (0,6),
        ' (10,6), (10,-6), (0,-6), a 12-pixel band.
        Dim punkt1 As Point = relativerPunkt(p1, p2, CInt(selectionDeltaLine + PenSize / 2), 90)
        Dim punkt2 As Point = relativerPunkt(p2, p1, CInt(selectionDeltaLine + PenSize / 2), -90)
        Dim punkt3 As Point = relativerPunkt(p2, p1, CInt(selectionDeltaLine + PenSize / 2), 90)
        Dim punkt4 As Point = relativerPunkt(p1, p2, CInt(selectionDeltaLine + PenSize / 2), -90)
        Dim parray() As Point = {punkt1, punkt2, punkt3, punkt4}
        grPath.AddPolygon(parray)
        grPath.CloseAllFigures()
    End Sub

    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        If PathPoints Is Nothing Then
            Return
        End If
        Dim ppFrom As PathPoint
        ' n points give n-1 bands, one per consecutive pair; fewer than two points add nothing.
        For Each ppTo As PathPoint In PathPoints
            If Not ppFrom Is Nothing Then
                drawLinePath(grPath, ppFrom.MidPoint(), ppTo.MidPoint())
            End If
            ppFrom = ppTo
        Next
    End Sub
    Public Sub drawArrow(ByVal g As Graphics, ByVal p As Pen, ByVal p1 As Point, ByVal p2 As Point)
        ' The tip sits at p2. The base lies 2*selectionDeltaLine + width back toward p1, with the
        ' two wings selectionDeltaLine + width either side. Example: delta 5 and width 1 give a
        ' head 11 long and 12 wide.
        Dim baseCutPoint As Point = Me.relativerPunkt(p2, p1, CInt(2 * selectionDeltaLine + p.Width()), 0)
        Dim punkt1 As Point = Me.relativerPunkt(baseCutPoint, p1, CInt(selectionDeltaLine + p.Width()), 90)
        Dim punkt2 As Point = Me.relativerPunkt(baseCutPoint, p1, CInt(selectionDeltaLine + p.Width()), -90)
        Dim pts() As Point = {p2, punkt1, punkt2, p2}

        Using br As New SolidBrush(p.Color)
            g.FillPolygon(br, pts)
        End Using
    End Sub
    Public Sub printArrow(ByVal doc As C1PrintDocument, ByVal p As Pen, ByVal p1 As Point, ByVal p2 As Point)
        ' Same geometry as drawArrow, but the triangle is rendered into the C1PrintDocument
        ' instead of filled on a Graphics.
        Dim baseCutPoint As Point = Me.relativerPunkt(p2, p1, CInt(2 * selectionDeltaLine + p.Width()), 0)
        Dim punkt1 As Point = Me.relativerPunkt(baseCutPoint, p1, CInt(selectionDeltaLine + p.Width()), 90)
        Dim punkt2 As Point = Me.relativerPunkt(baseCutPoint, p1, CInt(selectionDeltaLine + p.Width()), -90)
        Dim pts() As Point = {p2, punkt1, punkt2, p2}
        doc.RenderDirectPolygon(pts, p.Color, 0, p.Color)
    End Sub

    Public Overridable Sub drawPathImpl(ByVal e As PaintEventArgs, ByVal pen As Pen)
        Dim g As Graphics = e.Graphics
        Dim ppFrom As PathPoint
        Dim p1, realP1, realP2, p2 As Point
        Dim i As Integer = 0
        ' i is incremented together with j, so i = 1 marks the first segment and j = Count-1 the
        ' last one; with two points the only segment is both, which the first branch handles.
        For j As Integer = 0 To PathPoints.Count() - 1
            Dim ppTo As PathPoint = PathPoints(j)
            If Not ppFrom Is Nothing Then
                realP1 = ppFrom.MidPoint() : realP1 = New Point(realP1.X, realP1.Y)
                realP2 = ppTo.MidPoint() : realP2 = New Point(realP2.X, realP2.Y)
                ' Line ends under an arrowhead are pulled back by selectionDeltaLine + PenSize
                ' toward the other end, so a thick line does not poke out past the head's tip.
                If i = 1 AndAlso j = PathPoints.Count() - 1 Then
                    ' derzeit zweitletzter punkt
                    If Arrow = ArrowType.DOUBLE_ARROW Then
                        p1 = relativerPunkt(ppFrom.MidPoint(), ppTo.MidPoint(), selectionDeltaLine + PenSize, 0)
                        realP1 = p1
                        p2 = relativerPunkt(ppTo.MidPoint(), ppFrom.MidPoint(), selectionDeltaLine + PenSize, 0)
                        realP2 = p2
                    ElseIf Arrow = ArrowType.SINGLE_ARROW Then
                        p2 = relativerPunkt(ppTo.MidPoint(), ppFrom.MidPoint(), selectionDeltaLine + PenSize, 0)
                        realP2 = p2
                    End If
                ElseIf i = 1 Then
                    If Arrow = ArrowType.DOUBLE_ARROW Then
                        p1 = relativerPunkt(ppFrom.MidPoint(), ppTo.MidPoint(), selectionDeltaLine + PenSize, 0)
                        realP1 = p1
                    End If
                ElseIf j = PathPoints.Count() - 1 Then
                    ' derzeit letzter punkt
                    If Arrow = ArrowType.SINGLE_ARROW OrElse Arrow = ArrowType.DOUBLE_ARROW Then
                        p2 = relativerPunkt(ppTo.MidPoint(), ppFrom.MidPoint(), selectionDeltaLine + PenSize, 0)
                        realP2 = p2
                    End If
                End If
                ' The possibly shortened line is drawn first, then any heads are drawn using the
                ' original midpoints, so the tips still reach the points.
                g.DrawLine(pen, realP1, realP2)
                If i = 1 Then
                    ' derzeit zweite punkt
                    If Arrow = ArrowType.DOUBLE_ARROW Then
                        ' Arguments are reversed here so the head's tip lands on the first point.
                        drawArrow(g, pen, ppTo.MidPoint(), ppFrom.MidPoint())
                    End If
                End If
                If j = PathPoints.Count() - 1 Then
                    If Arrow = ArrowType.DOUBLE_ARROW OrElse Arrow = ArrowType.SINGLE_ARROW Then
                        drawArrow(g, pen, ppFrom.MidPoint(), ppTo.MidPoint())
                    End If
                End If
            End If
            i += 1
            ppFrom = ppTo
        Next

    End Sub
    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim selOrHoverColor As Color
        ' Colour precedence is hover, then selected, then the plain fore colour.
        If isMouseInside Then
            selOrHoverColor = HoverForeColor
        ElseIf Selected Then
            selOrHoverColor = SelectedForeColor
        Else
            selOrHoverColor = ForeColor
        End If
        Dim pen As New Pen(selOrHoverColor, PenSize)
        If Dashed Then
            pen.DashStyle = Drawing2D.DashStyle.Dash
        End If
        drawPathImpl(e, pen)
        ' The pen is created per paint and disposed here; drawPathImpl must not keep it.
        pen.Dispose()
    End Sub
    Public Overridable Sub PrintLine(ByVal doc As C1PrintDocument, ByVal fromX As Integer, ByVal fromY As Integer, ByVal toX As Integer, ByVal toY As Integer, ByVal lineColor As Color, ByVal lineWidth As Double, ByVal dashed As Boolean)
        ' Solid lines go straight to the document; dashed lines are split into separate short
        ' lines because they are rendered one by one.
        If Not dashed Then
            doc.RenderDirectLine(fromX, fromY, toX, toY, lineColor, lineWidth)
        Else
            Dim d1 As Double = toX - fromX : Dim d2 As Double = toY - fromY
            Dim strecke As Double = Math.Sqrt(d1 * d1 + d2 * d2)
            ' Dash spacing depends on PenSize rather than lineWidth. Each cycle is a dash of
            ' 2.9*PenSize plus a gap of 1 + PenSize.
            Dim dist As Double = 1 + PenSize
            Dim step1 As Double = 2.9 * PenSize
            Dim abstand As Double = dist + step1
            Dim n As Integer = CInt(strecke / abstand)
            Dim z As Double = 0
            Dim p, q As Point
            Dim i As Integer
            Dim from As Point = New Point(fromX, fromY)
            Dim dest As Point = New Point(toX, toY)
            i = 0
            ' Example: PenSize 1 gives a cycle of 4.9; on a length of 20 the dashes run 0-3, 5-8,
            ' 10-13 and 15-18, and at i = 4 CInt(19.6) = 20 is not below 20, so the loop stops.
            Do While CInt(i * abstand) < strecke
                If CInt(i * abstand + step1) < strecke Then
                    p = relativerPunkt(from, dest, CInt(i * abstand), 0)
                    q = relativerPunkt(from, dest, CInt(i * abstand + step1), 0)
                Else
                    p = relativerPunkt(from, dest, CInt(i * abstand), 0)
                    ' A dash that would overrun the segment is cut off at dest.
                    If CInt(i * abstand + step1) > strecke Then
                        q = dest
                    Else
                        q = relativerPunkt(from, dest, CInt(i * abstand + step1), 0)
                    End If
                End If
                doc.RenderDirectLine(p.X, p.Y, q.X, q.Y, lineColor, lineWidth)
                i += 1
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Uses the same colour choice as OnPaint, so a path printed while hovered or selected is
    ''' printed in that colour.
    ''' </summary>
    Public Overrides Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim selOrHoverColor As Color
        If isMouseInside Then
            selOrHoverColor = HoverForeColor
        ElseIf Selected Then
            selOrHoverColor = SelectedForeColor
        Else
            selOrHoverColor = ForeColor
        End If
        Dim ppFrom, ppTo As PathPoint
        Dim p1, realP1, realP2, p2 As Point
        Dim i As Integer = 0
        For j As Integer = 0 To PathPoints.Count() - 1
            ppTo = PathPoints(j)
            If Not ppFrom Is Nothing Then
                Dim pen As New Pen(selOrHoverColor, PenSize)
                realP1 = ppFrom.MidPoint() : realP2 = ppTo.MidPoint()
                ' Midpoints are local; adding the element position and subtracting the print
                ' offset gives print coordinates. Example: midpoint (10,5), element at (100,50)
                ' and offset (20,0) give (90,55).
                realP1.X -= offsetX - Me.X : realP1.Y -= offsetY - Me.Y
                realP2.X -= offsetX - Me.X : realP2.Y -= offsetY - Me.Y
                realP1 = New Point(realP1.X, realP1.Y)
                realP2 = New Point(realP2.X, realP2.Y)
                ' Unshortened copies of the ends, used as arrow tips after realP1 and realP2 have
                ' been pulled back.
                Dim tipP1 As Point = realP1
                Dim tipP2 As Point = realP2
                If i = 1 AndAlso j = PathPoints.Count() - 1 Then
                    ' derzeit zweitletzter punkt
                    If Arrow = ArrowType.DOUBLE_ARROW Then
                        p1 = relativerPunkt(realP1, realP2, selectionDeltaLine + PenSize, 0)
                        realP1 = p1
                        p2 = relativerPunkt(realP2, realP1, selectionDeltaLine + PenSize, 0)
                        realP2 = p2
                    ElseIf Arrow = ArrowType.SINGLE_ARROW Then
                        p2 = relativerPunkt(realP2, realP1, selectionDeltaLine + PenSize, 0)
                        realP2 = p2
                    End If
                ElseIf i = 1 Then
                    ' derzeit zweite punkt
                    If Arrow = ArrowType.DOUBLE_ARROW Then
                        p1 = relativerPunkt(realP1, realP2, selectionDeltaLine + PenSize, 0)
                        realP1 = p1
                    End If
                ElseIf j = PathPoints.Count() - 1 Then
                    ' derzeit letzter punkt
                    If Arrow = ArrowType.SINGLE_ARROW OrElse Arrow = ArrowType.DOUBLE_ARROW Then
                        p2 = Me.relativerPunkt(realP2, realP1, Me.selectionDeltaLine + Me.PenSize, 0)
                        realP2 = p2
                    End If
                End If
                ' pen.Width is PenSize as a Single, so the printed width matches the pen the arrow
                ' uses.
                PrintLine(doc, realP1.X, realP1.Y, realP2.X, realP2.Y, pen.Color, pen.Width, Dashed)
                If i = 1 Then
                    If Arrow = ArrowType.DOUBLE_ARROW Then
                        printArrow(doc, pen, tipP2, tipP1)
                    End If
                End If
                If j = PathPoints.Count() - 1 Then
                    If Arrow = ArrowType.DOUBLE_ARROW OrElse Arrow = ArrowType.SINGLE_ARROW Then
                        printArrow(doc, pen, tipP1, tipP2)
                    End If
                End If
                pen.Dispose()
            End If
            i += 1
            ppFrom = ppTo
        Next
    End Sub

    '*****************************************************************************************************
    '**************************** GraphicElement-behaviour ***********************************************
    '*****************************************************************************************************
    Private Sub PathElement_ElementAdded(ByVal sender As Object, ByVal e As GraphicElement) Handles Me.ElementAdded
        ' Keeps PathPoints in step with the child list; non-PathPoint children are ignored, and
        ' adding a point here raises the _pathPoints events handled above.
        If TypeOf e Is PathPoint Then
            PathPoints.Add(CType(e, PathPoint))
        End If
    End Sub
    Private Sub PathElement_ElementInserted(ByVal sender As Object, ByVal idx As Integer, ByVal e As GraphicElement) Handles Me.ElementInserted
        If TypeOf e Is PathPoint Then
            ' The child-list index is reused as the PathPoints index.
            PathPoints.Insert(idx, CType(e, PathPoint))
        End If
    End Sub
    Private Sub PathElement_ElementRemoved(ByVal sender As Object, ByVal e As GraphicElement) Handles Me.ElementRemoved
        If TypeOf e Is PathPoint Then
            PathPoints.Remove(CType(e, PathPoint))
        End If
    End Sub
    Private Sub PathElement_ElementsCleared(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ElementsCleared
        ' Clearing the children clears every point, whatever other children there are.
        PathPoints.Clear()
    End Sub

    Protected Sub updateLocationOfConnectedPathPoints()
        If StartConnectionPoint IsNot Nothing Then
            Dim cp As ConnectionPoint = StartConnectionPoint
            ' The target is the centre of the connection point. For example, an 8x8 point gives
            ' local (4,4), which is converted to document coordinates and then into this element's
            ' coordinates.
            Dim ptd As Point = cp.PointToDocument(New Point(CInt(cp.Width() / 2), CInt(cp.Height() / 2)))
            StartPathPoint.MidPoint = Me.PointFromDocument(ptd)
        End If
        If EndConnectionPoint IsNot Nothing Then
            Dim cp As ConnectionPoint = EndConnectionPoint
            Dim ptd As Point = cp.PointToDocument(New Point(CInt(cp.Width() / 2), CInt(cp.Height() / 2)))
            EndPathPoint.MidPoint = Me.PointFromDocument(ptd)
        End If
        ' Refresh recomputes the bounds because moving an end can change the extent of the path.
        Refresh()
    End Sub
    Private Sub PathElement_LocationChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles Me.LocationChanged
        ' When the path moves, the connected ends are pulled back onto their ConnectionPoints.
        updateLocationOfConnectedPathPoints()
    End Sub

    ' **************************************************************************************************
    ' ***************************  *********************************************************************
    ' **************************************************************************************************
    Public Function getPathSegmentIndexAt(ByVal clientX As Integer, ByVal clientY As Integer) As Integer
        ' Returns the index of the segment's end point, which is where a new point would be
        ' inserted. Example: a hit on the band between points 0 and 1 returns 1; -1 means no
        ' segment contains the pixel.
        If PathPoints Is Nothing Then Return -1
        Dim ppFrom As PathPoint
        Dim idx As Integer = 0
        Dim g As Graphics = Me.Document.CreateGraphics()
        Dim gpath As Drawing2D.GraphicsPath
        For Each ppTo As PathPoint In PathPoints
            If Not ppFrom Is Nothing Then
                gpath = New Drawing2D.GraphicsPath()
                ' Each band is the same shape drawLinePath adds in OnDrawRegion, so this test
                ' matches the region hit test.
                drawLinePath(gpath, ppFrom.MidPoint(), ppTo.MidPoint())
                Dim reg As Region = New Region(gpath)
                gpath.Dispose()
                reg.Intersect(New Rectangle(clientX, clientY, 1, 1))
                If Not reg.IsEmpty(g) Then
                    reg.Dispose()
                    g.Dispose()
                    Return idx
                End If
                reg.Dispose()
            End If
            ppFrom = ppTo
            idx += 1
        Next
        g.Dispose() : Return -1 ' nix gefunden
    End Function

    ' **************************************************************************************************
    ' **** necessary functions for functioning of clone, save, load, ... *******************************
    ' **************************************************************************************************
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        ' master is the target of the copy: Clone passes in a fresh PathElement and the data flows
        ' from Me into it.
        MyBase.CloneDataImpl(master)
        Dim mbCastedMaster As PathElement = CType(master, PathElement)
        With mbCastedMaster
            .Arrow = Arrow
            .PenSize = PenSize
            .Dashed = Dashed
            ._pathPoints = CType(PathPoints.Clone(), PathPointArrayList)
            ' A connection point is remapped only if it was cloned in the same operation and set
            ' its CloneHolder; otherwise that end of the copy stays unconnected.
            If StartConnectionPoint IsNot Nothing AndAlso StartConnectionPoint.CloneHolder IsNot Nothing Then
                ._startConnectionPoint = CType(StartConnectionPoint.CloneHolder, ConnectionPoint)
            End If
            If EndConnectionPoint IsNot Nothing AndAlso EndConnectionPoint.CloneHolder IsNot Nothing Then
                ._endConnectionPoint = CType(EndConnectionPoint.CloneHolder, ConnectionPoint)
            End If
        End With
        ' The copy recomputes its bounds and region from the copied points.
        mbCastedMaster.Refresh()
    End Sub
    Public Overrides Function Clone() As Object
        Dim mypath As PathElement = New PathElement(doc)
        ' CloneHolder on the source lets other elements cloned in the same pass find this copy.
        Me.CloneHolder = mypath
        CloneDataImpl(mypath)
        Return mypath
    End Function

    Public Overrides Sub saveXMLAttributes(ByVal writer As XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        ' Arrow is stored as its integer value and Dashed as "True" or "False", which
        ' loadXMLAttributes reads back with Integer.Parse and Boolean.Parse.
        writer.WriteAttributeString("arrow", CInt(Arrow).ToString)
        writer.WriteAttributeString("penSize", PenSize.ToString)
        writer.WriteAttributeString("dashed", Dashed.ToString)
        ' Connections are saved by ID only; postLoadingXML turns them back into objects.
        If StartConnectionPoint IsNot Nothing Then
            writer.WriteAttributeString("startPointID", StartConnectionPoint.ID())
        End If
        If EndConnectionPoint IsNot Nothing Then
            writer.WriteAttributeString("endPointID", EndConnectionPoint.ID())
        End If
    End Sub
    Public Overrides Sub saveXML(ByVal writer As XmlTextWriter)
        writer.WriteStartElement("element")
        saveXMLAttributes(writer)
        ' Other children are written first and the PathPoints last in path order, so the points
        ' appear in the XML in the order they are drawn.
        Dim elements As ArrayList = New ArrayList(GraphicElements)
        For Each pp As PathPoint In PathPoints
            elements.Remove(pp)
        Next
        For Each ele As GraphicElement In elements
            ele.saveXML(writer)
        Next
        For Each pp As PathPoint In PathPoints
            pp.saveXML(writer)
        Next
        writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' IDs read by loadXMLAttributes are held here until postLoadingXML, since the target
    ''' ConnectionPoints may not exist yet while this element is being read.
    ''' </summary>
    Protected _startPointID As String = "" : Protected _endPointID As String = ""
    Public Overrides Sub postLoadingXML()
        ' An empty or unknown ID leaves the end free; an ID that resolves to a non-ConnectionPoint
        ' is ignored.
        If _startPointID IsNot Nothing AndAlso _startPointID.Length > 0 Then
            Dim ele As GraphicElement = CType(doc.loadHash(_startPointID), GraphicElement)
            If TypeOf ele Is ConnectionPoint Then
                Dim cp As ConnectionPoint = CType(ele, ConnectionPoint)
                Me.StartPathPoint.ConnectTo(cp)
            End If
        End If
        If _endPointID IsNot Nothing AndAlso _endPointID.Length > 0 Then
            Dim ele As GraphicElement = CType(doc.loadHash(_endPointID), GraphicElement)
            If TypeOf ele Is ConnectionPoint Then
                Dim cp As ConnectionPoint = CType(ele, ConnectionPoint)
                Me.EndPathPoint.ConnectTo(cp)
            End If
        End If
    End Sub
    Public Overrides Sub loadXMLAttributes(ByVal reader As XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        ' Missing attributes keep the current values; a malformed value makes Parse throw.
        If reader.GetAttribute("arrow") IsNot Nothing Then
            Arrow = CType(Integer.Parse(reader.GetAttribute("arrow")), ArrowType)
        End If
        If reader.GetAttribute("penSize") IsNot Nothing Then
            PenSize = Integer.Parse(reader.GetAttribute("penSize"))
        End If
        If reader.GetAttribute("dashed") IsNot Nothing Then
            Dashed = Boolean.Parse(reader.GetAttribute("dashed"))
        End If
        If reader.GetAttribute("startPointID") IsNot Nothing Then
            _startPointID = reader.GetAttribute("startPointID")
        End If
        If reader.GetAttribute("endPointID") IsNot Nothing Then
            _endPointID = reader.GetAttribute("endPointID")
        End If
    End Sub

    Public Overrides Sub doSnapToGrid()
        ' Each point snaps on its own, then Refresh rebuilds the bounds from the new midpoints.
        For Each pp As PathPoint In PathPoints
            pp.doSnapToGrid()
        Next
        Me.Refresh()
    End Sub


    ' *** *** *** *** *** *** ***
    ' *** reverse a path      ***
    ' *** *** *** *** *** *** ***
    Public Overridable Sub ReversePath()
        ' With fewer than two points there is nothing to reverse.
        If PathPoints.Count < 2 Then Return
        If Document IsNot Nothing Then
            Document.doEscape()
        End If
        Dim spp As PathPoint = StartPathPoint
        Dim epp As PathPoint = EndPathPoint
        Dim scp As ConnectionPoint = StartConnectionPoint
        Dim ecp As ConnectionPoint = EndConnectionPoint
        Dim vektor As ArrayList = New ArrayList(PathPoints)
        Dim saveScp As Boolean = False
        Dim saveEcp As Boolean = False
        ' Ends are detached and remembered before reordering, because the first and last points
        ' swap roles.
        If spp.isConnected Then
            saveScp = True
            spp.Disconnect()
        End If
        If epp.isConnected Then
            saveEcp = True
            epp.Disconnect()
        End If
        ' Inserting each point at position 0 reverses the order: A, B, C becomes C, B, A. This
        ' works on PathPoints.PathPoints directly rather than through the Add, Insert and Clear
        ' calls used elsewhere.
        PathPoints.PathPoints.Clear()
        For Each pp As PathPoint In vektor
            PathPoints.PathPoints.Insert(0, pp)
        Next
        If saveScp Then
            ' The old start connection goes to the new last point, which is the former first
            ' point, so each ConnectionPoint keeps the same physical point; the old end connection
            ' is handled the same way below.
            Me.EndPathPoint.ConnectTo(scp)
            scp.updateLocationOfConnectedPathPoints()
        End If
        If saveEcp Then
            Me.StartPathPoint.ConnectTo(ecp)
            ecp.updateLocationOfConnectedPathPoints()
        End If
        If Document IsNot Nothing Then
            Document.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Empty overridable hooks for connection changes; subclasses override them to react.
    ''' </summary>
    Public Overridable Sub OnConnecting(ByVal sender As GraphicElement, ByVal e As ConnectionEventArgs)

    End Sub
    Public Overridable Sub OnConnected(ByVal sender As GraphicElement, ByVal e As ConnectionEventArgs)

    End Sub
    Public Overridable Sub OnDisconnected(ByVal sender As GraphicElement, ByVal e As ConnectionEventArgs)

    End Sub
End Class
