' Implements a small square handle that resizes another graphic element when dragged. A mouse-down
' on the handle selects it and records the pointer position in document coordinates together with
' the target's bounds. Each mouse-move then rebuilds the target's bounds from that snapshot,
' changing only the edges that the handle's ResizeDirection controls. Mouse-up can snap those
' edges to the document grid, then reports the change as dirty. The target link survives cloning
' through the target's CloneHolder, and survives XML round trips as an ID that is resolved only
' after loading through doc.loadHash.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Command


Public Class SelectionPoint
    Inherits GraphicElement

    ''' <summary>
    ''' WithEvents lets ResizableChanged on the target refresh the cursor. Setting the field to
    ''' Nothing also detaches that handler.
    ''' </summary>
    Protected WithEvents _resizeTarget As GraphicElement = Nothing
    ''' <summary>
    ''' Chooses the cursor and the edges that a drag moves. NONE gives no cursor and makes
    ''' OnMouseDown skip resizing.
    ''' </summary>
    Protected resizeDir As ResizeDirection = ResizeDirection.NONE
    Protected isResizing As Boolean = False
    ''' <summary>
    ''' Snapshot of the target's bounds at mouse-down. Every drag step is computed from it, not from
    ''' the current bounds, so small mouse steps never accumulate.
    ''' </summary>
    Protected mouseOriginBounds As New Rectangle(0, 0, 0, 0)
    ''' <summary>
    ''' Target ID read from XML. It stays a string until postLoadingXML looks it up.
    ''' </summary>
    Protected _resizeTargetID As String = ""

    Public Property ResizeDirection() As ResizeDirection
        Get
            Return resizeDir
        End Get
        Set(ByVal Value As ResizeDirection)
            resizeDir = Value
        End Set
    End Property

    Public Property ResizeTarget() As GraphicElement
        Get
            Return _resizeTarget
        End Get
        Set(ByVal Value As GraphicElement)
            _resizeTarget = Value
        End Set
    End Property


    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)

        ' Without a target yet, createAll leaves the cursor cleared.
        createAll()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument, ByVal resizeDirection As ResizeDirection, ByVal resizeTarget As GraphicElement)
        MyBase.New(doc)
        Me.ResizeDirection = resizeDirection
        ' Assigning the target first lets createAll choose a real resize cursor.
        Me.ResizeTarget = resizeTarget

        createAll()
    End Sub


    Private Sub createAll()
        ForeColor = Color.Black

        SelectedForeColor = Color.Black
        HoverForeColor = Color.Black

        ' The handle is a fixed 8x8 block; OnDrawRegion and OnPaint both fill all of it.
        Size = New Size(8, 8)
        setCursorforResizeDirection()
    End Sub

    Public Overloads Overrides Sub Dispose()
        _resizeTarget = Nothing
        MyBase.Dispose()
    End Sub

    Public Overridable Sub setCursorforResizeDirection()
        ' A missing target, or one that is not resizable, gets no resize cursor, which matches the
        ' checks OnMouseDown makes before a drag.
        If _resizeTarget Is Nothing OrElse Not _resizeTarget.Resizable Then
            Cursor = Nothing
        Else
            Select Case ResizeDirection
                ' Opposite corners share one diagonal cursor, and opposite edges share one
                ' straight cursor.
                Case ResizeDirection.TOPLEFT
                    Cursor = Cursors.SizeNWSE
                Case ResizeDirection.TOP
                    Cursor = Cursors.SizeNS
                Case ResizeDirection.TOPRIGHT
                    Cursor = Cursors.SizeNESW
                Case ResizeDirection.LEFT
                    Cursor = Cursors.SizeWE
                Case ResizeDirection.RIGHT
                    Cursor = Cursors.SizeWE
                Case ResizeDirection.BOTTOMLEFT
                    Cursor = Cursors.SizeNESW
                Case ResizeDirection.BOTTOM
                    Cursor = Cursors.SizeNS
                Case ResizeDirection.BOTTOMRIGHT
                    Cursor = Cursors.SizeNWSE

                Case Else
                    Cursor = Nothing

            End Select
        End If

    End Sub

    Private Sub _resizeTarget_ResizableChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles _resizeTarget.ResizableChanged
        setCursorforResizeDirection()
    End Sub

    Public Overloads Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)


        grPath.AddRectangle(New Rectangle(0, 0, Width, Height))

    End Sub

    Public Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim fgCol As Color

        Dim g As Graphics = e.Graphics

        ' Hover color wins over selected color, which wins over the plain color. OnPrint repeats
        ' this order.
        If isMouseInside Then
            fgCol = HoverForeColor
        Else

            If Selected Then
                fgCol = SelectedForeColor
            Else
                fgCol = ForeColor
            End If
        End If

        Using br As New SolidBrush(fgCol)
            g.FillRectangle(br, 0, 0, Width, Height)
        End Using
    End Sub


    Public Overloads Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim fgCol As Color

        If isMouseInside Then
            fgCol = HoverForeColor
        Else
            If Selected Then
                fgCol = SelectedForeColor
            Else
                fgCol = ForeColor
            End If
        End If

        ' Both coordinate pairs are shifted by the print offsets. The second pair is the far
        ' corner (X+Width, Y+Height), not a size.
        doc.RenderDirectRectangle(X - offsetX, Y - offsetY, X - offsetX + Width, Y - offsetY + Height, fgCol, 0, fgCol)

    End Sub


    Public Overloads Overrides Sub OnMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        lastPressedButton = e.Button

        ' A right click returns before any selection change, so it never starts a resize.
        If lastPressedButton = Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If

        ' Shift toggles only this handle's selection. A plain click on an unselected handle clears
        ' every other selection first. A plain click on an already selected handle leaves the
        ' selection as it is.
        If Control.ModifierKeys = Keys.Shift Then
            Selected = Not Selected
        Else
            If Not Selected Then
                Document.deselectAll()
                Selected = True
            End If
        End If

        Dim args As SelectionChangedEventArgs = New SelectionChangedEventArgs()
        args.element = Me

        Document.fireSelectionChangedEvent(args)


        If Not ResizeTarget Is Nothing Then
            If ResizeTarget.Resizable Then
                If Me.ResizeDirection <> ResizeDirection.NONE Then
                    mouseOrigin.X = e.X
                    mouseOrigin.Y = e.Y

                    ' Stores the origin in document client coordinates so OnMouseMove can subtract
                    ' its document-space point from it.
                    mouseOrigin = Document.PointToClient(Me.PointToScreen(New Point(e.X, e.Y)))

                    mouseOriginBounds = ResizeTarget.Bounds

                    ' A Shift-click that deselects the handle arms no drag.
                    isResizing = Selected

                End If
            End If
        End If

    End Sub

    Public Overloads Overrides Sub OnMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If isResizing Then
            Dim mousePointInDocument As Point

            mousePointInDocument = PointToDocument(New Point(e.X, e.Y))

            ' Offset of the pointer since mouse-down, in document coordinates.
            Dim delta As Size = New Size(mousePointInDocument.X - mouseOrigin.X, mousePointInDocument.Y - mouseOrigin.Y)

            Dim x As Integer = ResizeTarget.X
            Dim y As Integer = ResizeTarget.Y
            Dim w As Integer = ResizeTarget.Width
            Dim h As Integer = ResizeTarget.Height

            Select Case Me.ResizeDirection
                ' Edges on the handle's side follow the pointer, and the opposite edges stay put.
                ' Example: with origin bounds (10,10,50,40) and delta (5,-3), the bounds become
                ' (15,7,45,43), so the bottom-right corner stays at (60,50).
                Case ResizeDirection.TOPLEFT
                    x = mouseOriginBounds.X + delta.Width
                    y = mouseOriginBounds.Y + delta.Height
                    w = mouseOriginBounds.Width - delta.Width
                    h = mouseOriginBounds.Height - delta.Height
                Case ResizeDirection.TOP
                    y = mouseOriginBounds.Y + delta.Height
                    h = mouseOriginBounds.Height - delta.Height
                Case ResizeDirection.TOPRIGHT
                    y = mouseOriginBounds.Y + delta.Height
                    h = mouseOriginBounds.Height - delta.Height
                    w = mouseOriginBounds.Width + delta.Width
                Case ResizeDirection.LEFT
                    x = mouseOriginBounds.X + delta.Width
                    w = mouseOriginBounds.Width - delta.Width
                ' Moving only right or bottom edges leaves x and y at the target's current values.
                Case ResizeDirection.RIGHT
                    w = mouseOriginBounds.Width + delta.Width
                Case ResizeDirection.BOTTOMLEFT
                    x = mouseOriginBounds.X + delta.Width
                    w = mouseOriginBounds.Width - delta.Width
                    h = mouseOriginBounds.Height + delta.Height
                Case ResizeDirection.BOTTOM
                    h = mouseOriginBounds.Height + delta.Height
                Case ResizeDirection.BOTTOMRIGHT
                    w = mouseOriginBounds.Width + delta.Width
                    h = mouseOriginBounds.Height + delta.Height
            End Select
            ' Width and height are not clamped, so dragging past the opposite edge can make them
            ' zero or negative.
            ResizeTarget.Bounds = New Rectangle(x, y, w, h)
            Document.Refresh()
        End If

    End Sub

    Public Overloads Overrides Sub OnMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If isResizing Then
            ' Snapping runs once, on release, after the free drag has ended.
            If Document.SnapToGrid Then
                doSnapToGridResizing()
            End If

            ' The dirty event fires only when a resize actually ran. A click that never armed a
            ' drag reports nothing.
            Document.fireDirtyChangedResizeEvent()
            isResizing = False
        End If

    End Sub

    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        MyBase.CloneDataImpl(master)
        ' master is the new copy that Clone passes in; the With block writes into it.
        Dim m As SelectionPoint = master
        With m
            If Not ResizeTarget Is Nothing Then
                ' Clones the target first if needed, so that its CloneHolder names the copy's
                ' counterpart. This relies on the target's Clone filling CloneHolder, as this
                ' class's own Clone does.
                If ResizeTarget.CloneHolder Is Nothing Then
                    ResizeTarget.Clone()
                End If
            End If
            If Not ResizeTarget Is Nothing Then
                ' The copy points at the cloned target, not the original one. Writing the field
                ' directly bypasses the cursor update.
                ._resizeTarget = ResizeTarget.CloneHolder
            End If
            .resizeDir = ResizeDirection
        End With

    End Sub

    Public Overloads Overrides Function Clone() As Object
        Dim newGrEl As SelectionPoint = New GraphicEditorLibIII.SelectionPoint(doc)
        ' CloneHolder is set before CloneDataImpl runs, so other elements cloned later can find
        ' this copy.
        CloneHolder = newGrEl
        CloneDataImpl(newGrEl)
        Return newGrEl
    End Function

    Public Overloads Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        If Not ResizeTarget Is Nothing Then
            writer.WriteAttributeString("resizeTargetID", ResizeTarget.ID)
        End If
        ' The direction is written as its integer value. loadXMLAttributes parses it back with
        ' Int32.Parse, which throws on non-numeric text.
        writer.WriteAttributeString("resizeDirection", "" & ResizeDirection)
    End Sub

    Public Overloads Overrides Sub postLoadingXML()
        If Not _resizeTargetID Is Nothing Then
            If _resizeTargetID.Length > 0 Then
                ' An unknown ID gives Nothing. The cursor is then cleared and OnMouseDown never
                ' starts a resize.
                Dim gr As GraphicElement = doc.loadHash(_resizeTargetID)
                If gr Is Nothing Then Console.Out.WriteLine("miss")
                _resizeTarget = gr
                setCursorforResizeDirection()
            End If
        End If
    End Sub

    Public Overloads Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        If Not reader.GetAttribute("resizeTargetID") Is Nothing Then
            _resizeTargetID = reader.GetAttribute("resizeTargetID")
        End If
        If Not reader.GetAttribute("resizeDirection") Is Nothing Then
            Me.resizeDir = System.Int32.Parse(reader.GetAttribute("resizeDirection"))
        End If
        ' The target is still unresolved at this point, so the cursor stays cleared until
        ' postLoadingXML runs.
        setCursorforResizeDirection()
    End Sub


    Public Overridable Sub doSnapToGridResizing()
        Dim point As Point
        Dim deltaX, deltaY As Integer


        ' The handle's HotSpot in document coordinates is the point that gets aligned to the grid.
        point = PointToDocument(HotSpot)


        deltaX = point.X Mod Document.GridSize.Width
        deltaY = point.Y Mod Document.GridSize.Height


        ' Rounds to the nearest grid line. Example with a grid of 10: X=23 gives remainder 3,
        ' which is at most 5, so the move is -3 and X becomes 20. X=27 gives remainder 7, so the
        ' move is +3 and X becomes 30.
        If deltaX <= CInt(Document.GridSize.Width / 2) Then
            deltaX = 0 - deltaX
        Else
            deltaX = Document.GridSize.Width - deltaX
        End If

        If deltaY <= CInt(Document.GridSize.Height / 2) Then
            deltaY = 0 - deltaY
        Else
            deltaY = Document.GridSize.Height - deltaY
        End If

        Dim delta As New Size(deltaX, deltaY)

        Dim x As Integer = ResizeTarget.X
        Dim y As Integer = ResizeTarget.Y
        Dim w As Integer = ResizeTarget.Width
        Dim h As Integer = ResizeTarget.Height

        ' The offset is applied to the current bounds, not to mouseOriginBounds, with the same
        ' edge choice per direction as OnMouseMove.
        Select Case Me.ResizeDirection
            Case ResizeDirection.TOPLEFT
                x = x + delta.Width
                y = y + delta.Height
                w = w - delta.Width
                h = h - delta.Height
            Case ResizeDirection.TOP
                y = y + delta.Height
                h = h - delta.Height
            Case ResizeDirection.TOPRIGHT
                y = y + delta.Height
                h = h - delta.Height
                w = w + delta.Width
            Case ResizeDirection.LEFT
                x = x + delta.Width
                w = w - delta.Width
            Case ResizeDirection.RIGHT
                w = w + delta.Width
            Case ResizeDirection.BOTTOMLEFT
                x = x + delta.Width
                w = w - delta.Width
                h = h + delta.Height
            Case ResizeDirection.BOTTOM
                h = h + delta.Height
            Case ResizeDirection.BOTTOMRIGHT
                w = w + delta.Width
                h = h + delta.Height
        End Select
        ResizeTarget.Bounds = New Rectangle(x, y, w, h)
        Document.Refresh()
    End Sub


End Class
