Imports C1.C1PrintDocument
Imports C1.C1Zip
Imports C1.Win.C1Command

''' <summary>
''' Implements the print preview contract through PrinterSettings, PageSettings, applyPageSetup,
''' documentRenderer and Dirty, so a preview form can read the layout, render the pages and see the
''' modified flag.
''' </summary>
Public Class GraphicDocument
    Implements PrintPreviewFormInterface

#Region "Debug printing"
    ''' <summary>
    ''' When set, exceptions caught while saving or loading are written to standard output; saveXML
    ''' still rethrows them, while the two section readers swallow them and loadXML shows them in a
    ''' message box.
    ''' </summary>
    Private _debug As Boolean = True
#End Region

#Region "Grafic Document Main Members"

    Protected _preview As PreviewControl

    ''' <summary>
    ''' The setter compares references before and after, so OnPreviewChanged and then PreviewChanged
    ''' run once per real change; assigning the same control again, or Nothing twice, raises
    ''' nothing.
    ''' </summary>
    Public Property Preview() As PreviewControl
        Get
            Return _preview
        End Get
        Set(ByVal Value As PreviewControl)
            Dim oldValue As PreviewControl = _preview
            Me._preview = Value
            'Only fire the event if the Preview reference changes
            If oldValue Is Value = False Then
                OnPreviewChanged(Me, New System.EventArgs)
                RaiseEvent PreviewChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Event PreviewChanged(ByVal sender As GraphicDocument, ByVal e As EventArgs)
    ''' <summary>
    ''' Empty hook that a subclass can override; it always runs before the PreviewChanged event
    ''' handlers.
    ''' </summary>
    Public Overridable Sub OnPreviewChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    End Sub

    Protected _property As PropertyControl
    ''' <summary>
    ''' Follows the same change-detection pattern as Preview. propertiesChangedOn and clear consult
    ''' this control, and they act on it only while its Document is this instance.
    ''' </summary>
    Public Property PropertyControl() As PropertyControl
        Get
            Return _property
        End Get
        Set(ByVal Value As PropertyControl)
            Dim oldValue As PropertyControl = _property
            Me._property = Value
            If oldValue Is Value = False Then
                OnPropertyViewChanged(Me, New System.EventArgs)
                RaiseEvent PropertyViewChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Event PropertyViewChanged(ByVal sender As GraphicDocument, ByVal e As EventArgs)
    Public Overridable Sub OnPropertyViewChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Friend, so other classes in the assembly assign it directly. The setter raises no event and
    ''' selects nothing; the value is only read as the source reported by the dirty helpers and by
    ''' propertiesChangedOn.
    ''' </summary>
    Friend _selectedElement As GraphicElement = Nothing
    Public Property SelectedElement() As GraphicElement
        Get
            Return Me._selectedElement
        End Get
        Set(ByVal Value As GraphicElement)
            Me._selectedElement = Value
        End Set
    End Property

    ''' <summary>
    ''' Refreshes the property panel only when three guards pass: a panel is attached, the panel
    ''' currently shows this document, and ge is the selected element. Changes reported by any other
    ''' element therefore leave the panel as it is.
    ''' </summary>
    Public Overridable Sub propertiesChangedOn(ByVal ge As GraphicElement)
        If PropertyControl Is Nothing Then Exit Sub
        If PropertyControl.Document Is Me = False Then Exit Sub
        If ge Is Me.SelectedElement = False Then Exit Sub
        PropertyControl.createAndShowPropertiesFrom(ge, True)
    End Sub

    Protected _hRuler As RulerControl
    ''' <summary>
    ''' The horizontal ruler receives e.X from the mouse handlers, but only while it is attached and
    ''' visible; VRulerControl receives e.Y under the same rule.
    ''' </summary>
    Public Property HRulerControl() As RulerControl
        Get
            Return _hRuler
        End Get
        Set(ByVal Value As RulerControl)
            Dim oldValue As RulerControl = _hRuler
            Me._hRuler = Value
            If oldValue Is Value = False Then
                OnHRulerChanged(Me, New System.EventArgs)
                RaiseEvent HRulerChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Event HRulerChanged(ByVal sender As GraphicDocument, ByVal e As EventArgs)
    Public Overridable Sub OnHRulerChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    End Sub

    Protected _vRuler As RulerControl
    Public Property VRulerControl() As RulerControl
        Get
            Return _vRuler
        End Get
        Set(ByVal Value As RulerControl)
            Dim oldValue As RulerControl = _vRuler
            Me._vRuler = Value
            If oldValue Is Value = False Then
                OnVRulerChanged(Me, New System.EventArgs)
                RaiseEvent VRulerChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Event VRulerChanged(ByVal sender As GraphicDocument, ByVal e As EventArgs)
    Public Overridable Sub OnVRulerChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    End Sub

#Region "GettingObject"
    ''' <summary>
    ''' Resolves a key by asking listeners: the args carry the key, OnGettingObject runs first, then
    ''' every GettingObject handler, and whatever value the last writer left is returned. If nobody
    ''' sets it, the result is Nothing.
    ''' </summary>
    Public Function getObject(ByVal key As String) As Object
        Dim e As New GettingObjectEventArgs
        With e
            .key = key
        End With
        fireGettingObjectEvent(e)
        Return e.value
    End Function

    Public Sub fireGettingObjectEvent(ByVal e As GettingObjectEventArgs)
        OnGettingObject(Me, e)
        RaiseEvent GettingObject(Me, e)
    End Sub

    Public Event GettingObject(ByVal sender As Object, ByVal e As GettingObjectEventArgs)
    Public Overridable Sub OnGettingObject(ByVal sender As Object, ByVal e As GettingObjectEventArgs)
    End Sub
#End Region

    Protected _editor As GraphicEditor
    ''' <summary>
    ''' Used by setMousePuk to scroll, which every mouse press and rubber-band move calls. The
    ''' parameterless constructor leaves it Nothing, so it has to be assigned before input arrives.
    ''' </summary>
    Public Property Editor() As GraphicEditor
        Get
            Return Me._editor
        End Get
        Set(ByVal Value As GraphicEditor)
            Me._editor = Value
        End Set
    End Property

    ''' <summary>
    ''' Exists only while isSelecting is True: MouseDown on empty space creates it and adds it as a
    ''' child control, MouseMove resizes it, and MouseUp removes it and sets it back to Nothing.
    ''' </summary>
    Protected selectionRect As SelectionRectangle
    Public Property SelectionRectangle() As SelectionRectangle
        Get
            Return selectionRect
        End Get
        Set(ByVal Value As SelectionRectangle)
            Me.selectionRect = Value
        End Set
    End Property

    Public Overridable Sub OnSelectionChanged(ByVal sender As GraphicDocument, ByVal e As SelectionChangedEventArgs)
    End Sub

    Public Event SelectionChanged(ByVal sender As GraphicDocument, ByVal e As SelectionChangedEventArgs)
    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can announce a selection change; the overridable
    ''' hook runs before the public event.
    ''' </summary>
    Friend Sub fireSelectionChangedEvent(ByVal e As SelectionChangedEventArgs)
        OnSelectionChanged(Me, e)
        RaiseEvent SelectionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The list's order is the paint order: OnPaint draws entries in enumeration order, so a later
    ''' entry covers an earlier one. WithEvents lets Handles clauses subscribe to the list's own
    ''' events.
    ''' </summary>
    Protected WithEvents _paintJobjs As PaintJobArrayList = New PaintJobArrayList
    Public Property PaintJobs() As PaintJobArrayList
        Get
            Return Me._paintJobjs
        End Get
        Set(ByVal Value As PaintJobArrayList)
            Me._paintJobjs = Value
        End Set
    End Property

    ''' <summary>
    ''' Both constructors run InitializeComponent and then createAll; this one also stores the
    ''' editor that setMousePuk scrolls with.
    ''' </summary>
    Public Sub New(ByVal editor As GraphicEditor)
        MyBase.New()
        Me.InitializeComponent()
        Me.Editor = editor
        Me.createAll()
    End Sub

#End Region

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        Me.createAll()
    End Sub

    Friend WithEvents _mousePuk As System.Windows.Forms.Control

    ''' <summary>
    ''' Double buffering together with UserPaint and AllPaintingInWmPaint makes OnPaint draw the
    ''' whole surface into a back buffer, which avoids flicker while elements are dragged. The
    ''' method ends by building page settings from the current printer and laying out the pages,
    ''' which also sizes the control.
    ''' </summary>
    Public Sub createAll()
        Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)

        ' A zero-size child control that follows the mouse. setMousePuk moves it and asks the
        ' editor to scroll it into view, so the view scrolls with the cursor. It is hidden, as Mono
        ' makes it one pixel large and it would catch the next press under the cursor; the
        ' document's KeyPress handler carries the Escape and delete keys.
        Me._mousePuk = New System.Windows.Forms.Control
        With Me._mousePuk
            .Size = New System.Drawing.Size(0, 0)
            .Visible = False
        End With
        Me.Controls.Add(Me._mousePuk)


        ' Replacing the field-initialised PageSettings goes through the property setter, whose
        ' default hook already calls applyPageSetup; the explicit call after it still lays out the
        ' pages when a subclass overrides OnPageSettingsChanged without calling the base.
        Me.PageSettings = New Printing.PageSettings(Me.PrinterSettings)
        Me.applyPageSetup()
    End Sub

    Public Overridable Sub Dispose2(ByVal disposing As Boolean)
    End Sub

    Public Function MousePuk() As Control
        Return Me._mousePuk
    End Function

    Public Sub setMousePuk(ByVal x As Integer, ByVal y As Integer)
        Me.setMousePuk(New Point(x, y))
    End Sub

    ''' <summary>
    ''' The point is in this control's client coordinates. Moving the hidden puk there and asking
    ''' Editor to scroll it into view keeps the area under the cursor visible while dragging past
    ''' the edge.
    ''' </summary>
    Public Sub setMousePuk(ByVal pt As Point)
        Me._mousePuk.Location = pt
        Me.Editor.ScrollControlIntoView(Me._mousePuk)
    End Sub

    ''' <summary>
    ''' Wired to both the puk and the document itself. The Handled check skips keys that another
    ''' handler has already consumed. Escape cancels the current operation through doEscape, while
    ''' backspace and a period character both delete the selection; any other character passes
    ''' through untouched.
    ''' </summary>
    Private Sub _mousePuk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _mousePuk.KeyPress, Me.KeyPress
        If e.Handled = True Then Exit Sub

        Dim cESC As Char = Microsoft.VisualBasic.ChrW(27)
        Dim cBackSpace As Char = Microsoft.VisualBasic.ChrW(8)
        Dim cDelete As Char = "."c

        If e.KeyChar = cESC Then
            e.Handled = True
            Me.doEscape()
        ElseIf e.KeyChar = cBackSpace Then
            e.Handled = True
            Me.Delete()
        ElseIf e.KeyChar = cDelete Then
            e.Handled = True
            Me.Delete()
        Else
        End If
    End Sub

#Region "grid"
    ''' <summary>
    ''' A size of (0, 0) means no grid is drawn.
    ''' </summary>
    Protected _gridSize As Size = New Size(0, 0)
    Public Property GridSize() As Size
        Get
            Return Me._gridSize
        End Get
        Set(ByVal Value As Size)
            Me._gridSize = Value
            If Value.Width <= 0 Or Value.Height <= 0 Then
                Me.BackgroundImage = Nothing
                Value.Width = 0
                Value.Height = 0
            Else
                Me.createGrid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds a white bitmap the size of one grid cell with a single gray pixel at its top-left
    ''' corner. Used as BackgroundImage under the default tile layout, it repeats, so a size of 20
    ''' by 10 yields gray dots at x = 0, 20, 40 and y = 0, 10, 20, and so on.
    ''' </summary>
    Private Sub createGrid()
        Dim bitmapVertex As System.Drawing.Bitmap
        With Me.GridSize
            bitmapVertex = New System.Drawing.Bitmap(.Width, .Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            For y As Integer = 0 To .Height - 1
                For x As Integer = 0 To .Width - 1
                    bitmapVertex.SetPixel(x, y, System.Drawing.Color.White)
                Next
            Next
            bitmapVertex.SetPixel(0, 0, System.Drawing.Color.Gray)
            Me.BackgroundImage = bitmapVertex
        End With

    End Sub

    ''' <summary>
    ''' Read when a new path point is placed; the point snaps itself through doSnapToGrid.
    ''' </summary>
    Friend _snapToGrid As Boolean = False
    Public Property SnapToGrid() As Boolean
        Get
            Return Me._snapToGrid
        End Get
        Set(ByVal Value As Boolean)
            Me._snapToGrid = Value
        End Set
    End Property
#End Region

#Region "PageSetup"
    Protected _pageLineColor As System.Drawing.Color = System.Drawing.Color.Gray
    ''' <summary>
    ''' The pen is built once from _pageLineColor, which field initialisation has already set
    ''' because it is declared above. Assigning _pageLineColor later does not recolour this pen.
    ''' </summary>
    Protected _pageLinePen As System.Drawing.Pen = New Pen(Me._pageLineColor, 1.0F)
    Protected _pageLinesVisible As Boolean = True
    ''' <summary>
    ''' Draws the page boundaries as lines every page height down and every page width across. For
    ''' example, with a page height of 1000 and _maxHeight of 2000, rows = CInt(2) + 1 = 3, so
    ''' horizontal lines lie at y = 1000, 2000 and 3000, each spanning 0 to _maxWidth. CInt rounds
    ''' halves to even, so a quotient of 2.5 would give 2.
    ''' </summary>
    Public Overridable Sub drawPageLines(ByVal e As PaintEventArgs)
        Dim pageX, pageY As Integer
        pageX = Me._pixelProPageX
        pageY = Me._pixelProPageY
        '   Seitengrenzen einzeichnen
        Dim i As Integer
        Dim rows, lines As Integer
        rows = CInt(Me._maxHeight / pageY) + 1
        lines = CInt(Me._maxWidth / pageX) + 1
        For i = 1 To rows
            e.Graphics.DrawLine(Me._pageLinePen, 0, i * pageY, Me._maxWidth, i * pageY)
        Next
        For i = 1 To lines
            e.Graphics.DrawLine(Me._pageLinePen, i * pageX, 0, i * pageX, Me._maxHeight)
        Next
    End Sub
    ''' <summary>
    ''' The setter repaints immediately, so toggling the page lines shows at once.
    ''' </summary>
    Public Property PageLinesVisible() As Boolean
        Get
            Return Me._pageLinesVisible
        End Get
        Set(ByVal Value As Boolean)
            Me._pageLinesVisible = Value
            Me.Refresh()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Raised at the end of every paint, including paints requested through drawOn, so a preview
    ''' listening to it redraws in step with the document.
    ''' </summary>
    Public Event PreviewRefresh(ByVal sender As GraphicDocument, ByVal e As EventArgs)

    ''' <summary>
    ''' Lets outside code paint the document onto any Graphics wrapped in PaintEventArgs, using
    ''' exactly the same drawing as the control's own paint.
    ''' </summary>
    Public Sub drawOn(ByVal e As System.Windows.Forms.PaintEventArgs)
        Me.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Paint order matters: page lines come first so they lie beneath everything, then each element
    ''' in list order, then the rubber line of a path being built. The line runs from the active end
    ''' of the path, either end or start depending on addPathPointToEndOfPath, to the current
    ''' pointer position.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        With e.Graphics
            If Me.PageLinesVisible = True Then Me.drawPageLines(e)
            .SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
            Dim m As Drawing.Drawing2D.Matrix = .Transform
            For Each g As GraphicElement In Me.PaintJobs
                ' Each element gets a fresh clone of the original matrix, translated by its own X
                ' and Y. Translating m itself would add every element's offset to the next one,
                ' and PaintImpl works in the element's local coordinates.
                Dim mn As Drawing.Drawing2D.Matrix = m.Clone
                mn.Translate(g.X, g.Y)
                .Transform = mn
                g.PaintImpl(e)
            Next
            ' Restores the original transform so the construction line below is drawn in document
            ' coordinates.
            .Transform = m
            If Me.isPathConstructing = True Then
                If Me.pathUnderConstruction Is Nothing = False Then
                    Dim pt As Point
                    If Me.addPathPointToEndOfPath = True Then
                        pt = Me.pathUnderConstruction.EndPathPoint.MidPoint
                    Else
                        pt = Me.pathUnderConstruction.StartPathPoint.MidPoint
                    End If
                    ' The path point's MidPoint is in path-local coordinates; converting it to
                    ' document coordinates matches it with the pointer position taken from
                    ' PointToClient.
                    pt = Me.pathUnderConstruction.PointToDocument(pt)
                    Dim ptClient As Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
                    Using linePen As New Pen(System.Drawing.Color.Gray)
                        .DrawLine(linePen, pt, ptClient)
                    End Using
                End If
            End If
            RaiseEvent PreviewRefresh(Me, New EventArgs)
        End With
    End Sub

#Region "globale Selektionen"
    ''' <summary>
    ''' Selects every element the paint list reports for the rectangle and then brings that whole
    ''' group to the front together.
    ''' </summary>
    Public Sub selectElementsByRect(ByVal rect As System.Drawing.Rectangle)
        Dim arr As ArrayList = Me.PaintJobs.getElementsByRect(rect)
        Dim g As GraphicElement
        For Each g In arr
            g.SelectAll()
        Next
        Me.PaintJobs.ToFront(arr)
    End Sub

    Public Sub deselectElementsByRect(ByVal rect As System.Drawing.Rectangle)
        Dim arr As ArrayList = Me.PaintJobs.getElementsByRect(rect)
        Dim g As GraphicElement
        For Each g In arr
            g.DeselectAll()
        Next
    End Sub

    ''' <summary>
    ''' Deselects everything the rectangle does not report. MouseUp calls this before
    ''' selectElementsByRect, which makes a rubber band without Shift replace the selection instead
    ''' of extending it.
    ''' </summary>
    Public Sub deselectNonElementsByRect(ByVal rect As System.Drawing.Rectangle)
        Dim arr As ArrayList = Me.PaintJobs.getInverseOfElementsByRect(rect)
        Dim g As GraphicElement
        For Each g In arr
            g.DeselectAll()
        Next
    End Sub

    Public Sub selectAll()
        Me.PaintJobs.selectAll()
    End Sub

    Public Sub deselectAll()
        Me.PaintJobs.deselectAll()
    End Sub

    Public Sub selectElementsIn(ByVal arr As ArrayList)
        Dim g As GraphicElement
        For Each g In arr
            g.SelectAll()
        Next
    End Sub

    Public Sub deselectElementsIn(ByVal arr As ArrayList)
        Dim g As GraphicElement
        For Each g In arr
            g.DeselectAll()
        Next
    End Sub

    ''' <summary>
    ''' The selected set is captured before anything changes, so each element is flipped according
    ''' to its state on entry rather than according to flips already made in this loop. The loop
    ''' walks a shallow copy of the paint list.
    ''' </summary>
    Public Sub inverseSelection()
        Dim selectedElements As ArrayList = Me.PaintJobs.getSelectedElements
        Dim arr As ArrayList = Me.PaintJobs.PaintJobs.Clone
        For Each ge As GraphicElement In arr
            If selectedElements.Contains(ge) = True Then
                ge.DeselectAll()
            Else
                ge.SelectAll()
            End If
        Next
    End Sub

    Public Function getSelectedElements() As ArrayList
        Return Me.PaintJobs.getSelectedElements()
    End Function

    Public Function getNonSelectedElements() As ArrayList
        Return Me.PaintJobs.getNonSelectedElements()
    End Function

#End Region

    Protected _contextMenu As C1ContextMenu

    ''' <summary>
    ''' A Nothing menu means a right click on empty space opens no menu, although
    ''' OnOpeningContextMenu and the event still run.
    ''' </summary>
    Public Property ContextMenu2() As C1ContextMenu
        Get
            Return Me._contextMenu
        End Get
        Set(ByVal Value As C1ContextMenu)
            Me._contextMenu = Value
        End Set
    End Property

    Public Event OpeningContextMenu(ByVal sender As GraphicDocument, ByVal cm As C1ContextMenu, ByVal x As Integer, ByVal y As Integer)
    Public Overridable Sub OnOpeningContextMenu(ByVal sender As GraphicDocument, ByVal cm As C1ContextMenu, ByVal x As Integer, ByVal y As Integer)
    End Sub
    ''' <summary>
    ''' The menu reference is read before the hook and the event, so handlers can change its items,
    ''' but assigning ContextMenu2 there does not affect this opening. The caller context records
    ''' the click point for the menu's commands. Caller Nothing stands for the document itself, and
    ''' the document coordinates equal the client coordinates because the document is the drawing
    ''' surface.
    ''' </summary>
    Friend Sub ShowContextMenu(ByVal sender As GraphicDocument, ByVal x As Integer, ByVal y As Integer)
        Dim menu As C1ContextMenu = Me.ContextMenu2
        Me.OnOpeningContextMenu(sender, menu, x, y)
        RaiseEvent OpeningContextMenu(sender, menu, x, y)
        If menu Is Nothing Then Exit Sub
        With Me.ContextMenuCallerContext
            .caller = Nothing
            .clientX = x
            .clinetY = y
            .documentX = x
            .docuemntY = y
        End With
        Dim pt As System.Drawing.Point = New Point(x, y)
        menu.ShowContextMenu(Me, pt)
    End Sub

    Protected _contextMenuCallerContext As ContextMenuCallerContext = New ContextMenuCallerContext
    Public Property ContextMenuCallerContext() As ContextMenuCallerContext
        Get
            Return Me._contextMenuCallerContext
        End Get
        Set(ByVal Value As ContextMenuCallerContext)
            Me._contextMenuCallerContext = Value
        End Set
    End Property

#Region "mouse management"
    ''' <summary>
    ''' The element that received the last press. Until the release it gets every move, even after
    ''' the pointer has left its bounds.
    ''' </summary>
    Friend mouseDestination As GraphicElement = Nothing
    ''' <summary>
    ''' If a press is still pending, synthesises a release at (0, 0) with the last pressed button
    ''' and runs it through the full MouseUp path, so the element ends its gesture cleanly before
    ''' the reference is dropped.
    ''' </summary>
    Public Sub clearMouseDestination()
        If Not mouseDestination Is Nothing Then
            Dim e As MouseEventArgs = New MouseEventArgs(Me.lastPressedButton, 0, 0, 0, 0)
            Me.fireMouseUpEvent(Me, e)
        End If
        Me.mouseDestination = Nothing
    End Sub

    ''' <summary>
    ''' Anchor corner of the rubber band, set on the press that started it.
    ''' </summary>
    Friend mouseOrigin As New Point(0, 0)
    Friend isSelecting As Boolean = False
    ''' <summary>
    ''' The element currently under the pointer while no button is held; it pairs enter and leave
    ''' calls so each element gets exactly one leave for each enter.
    ''' </summary>
    Friend mouseTarget As GraphicElement = Nothing
    ''' <summary>
    ''' The leave runs through fireMouseLeaveEvent, which also hides the ruler cursors.
    ''' </summary>
    Public Sub clearMouseTarget()
        If Not mouseTarget Is Nothing Then
            Dim e As MouseEventArgs = New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0)
            Me.fireMouseLeaveEvent(Me, e)
        End If
        Me.mouseTarget = Nothing
    End Sub

    ''' <summary>
    ''' Remembered from MouseDown because the Click event carries no button; ClickImpl uses it to
    ''' decide whether a click on empty space opens the context menu.
    ''' </summary>
    Friend lastPressedButton As MouseButtons = MouseButtons.None
    ''' <summary>
    ''' The public fire methods let other code inject synthetic mouse events into the same handlers
    ''' that real input uses, so both take identical paths.
    ''' </summary>
    Public Sub fireMouseDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_MouseDown(sender, e)
    End Sub
    ''' <summary>
    ''' The press is handled in a fixed order. First the button is recorded and the puk moved. A
    ''' forced move stops here, since the following release ends it. Any open inline editor is
    ''' committed. Then the press either adds a path point or, outside path construction, goes to
    ''' the element under the pointer or starts a rubber band on empty space.
    ''' </summary>
    Private Sub GraphicDocument_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Me.lastPressedButton = e.Button
        Me.setMousePuk(e.X, e.Y)

        If Me.forcedMove = True Then Exit Sub
        If Me.isMouseEditing = True Then
            Me.StopEditor()
        End If

        If Me.isPathConstructing = True Then
            Dim pp As PathPoint
            If Me.addPathPointToEndOfPath = True Then
                Me.addNewPathPointAtEndToPathUnderConstruction(e.X, e.Y)
                ' The point factory ends construction when it produces no point, leaving
                ' pathUnderConstruction Nothing, so the handler must stop here.
                If Me.pathUnderConstruction Is Nothing Then Exit Sub
                pp = Me.pathUnderConstruction.EndPathPoint
            Else
                Me.addNewPathPointAtBeginningToPathUnderConstruction(e.X, e.Y)
                If Me.pathUnderConstruction Is Nothing Then Exit Sub
                pp = Me.pathUnderConstruction.StartPathPoint
            End If
            ' testConnectability takes coordinates local to the path point, so the document point
            ' is converted through that point first.
            Dim ptLocal As Point = pp.PointFromDocument(New Point(e.X, e.Y))
            Dim cp As ConnectionPoint = pp.testConnectability(ptLocal.X, ptLocal.Y)
            If Not cp Is Nothing Then
                ' Stop building and connect!
                pp.ConnectTo(cp)
                ' The drop goes to dragTarget, which DragDispatcher set during the preceding mouse
                ' moves to the element under the path's free end. Construction then ends with the
                ' finished path selected.
                Me.DropDispatcher(Me.pathUnderConstruction, e.X, e.Y, pp)
                Me.pathUnderConstruction.SelectAll()
                Me.clearPathUnderConstruction()
            End If
        Else
            Dim ge As GraphicElement = Me.PaintJobs.getTopElementAt(e.X, e.Y)
            If ge Is Nothing Then
                'Selektionsrechteck aufziehen
                If e.Button = MouseButtons.Right Then Exit Sub
                Me.mouseDestination = Nothing
                Me.mouseOrigin = New Point(e.X, e.Y)
                Me.selectionRect = New SelectionRectangle()
                With Me.selectionRect
                    .Location = New Point(e.X, e.Y)
                    .Size = New Size(0, 0)
                End With
                ' Added as a child control so the rectangle draws above the document's own
                ' painting.
                Me.Controls.Add(Me.selectionRect)
                Me.isSelecting = True
            Else
                'Mouseevent auch wirklich weiterleiten!
                Me.mouseDestination = ge
                Me.mouseDestination.MouseDownDispatcher(sender, e)
                Me.Refresh()
            End If
        End If
    End Sub

    Public Sub fireMouseMoveEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_MouseMove(sender, e)
    End Sub
    ''' <summary>
    ''' Every move updates the visible rulers first. After that exactly one mode applies: path
    ''' construction, rubber band, a pressed element, or plain hover tracking.
    ''' </summary>
    Private Sub GraphicDocument_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not Me.HRulerControl Is Nothing AndAlso Me.HRulerControl.Visible = True Then Me.HRulerControl.CursorPosition = e.X
        If Not Me.VRulerControl Is Nothing AndAlso Me.VRulerControl.Visible = True Then Me.VRulerControl.CursorPosition = e.Y

        If Me.isPathConstructing = True Then
            ' The path being built is passed as the dragged object, so elements under its free end
            ' receive drag enter, move and leave; the repaint redraws the rubber line to the
            ' pointer.
            Me.DragDispatcher(Me.pathUnderConstruction, e.X, e.Y)
            Me.Refresh()
        Else
            If Me.isSelecting = True Then 'Bereichsselektion
                Me.setMousePuk(e.X, e.Y)
                ' Normalises the band so its location is always the top-left corner. For example,
                ' origin (100, 50) and pointer (60, 80) give dx = -40, so x becomes 60 and dx
                ' becomes 40; dy = 30 keeps y at 50. The bounds are then (60, 50, 41, 31), and the
                ' +1 makes a drag of zero still one pixel wide.
                Dim dx As Integer = e.X - Me.mouseOrigin.X
                Dim dy As Integer = e.Y - Me.mouseOrigin.Y
                Dim x As Integer = Me.mouseOrigin.X
                Dim y As Integer = Me.mouseOrigin.Y
                If dx < 0 Then
                    x = Me.mouseOrigin.X + dx
                    dx = dx * -1
                End If
                If dy < 0 Then
                    y = Me.mouseOrigin.Y + dy
                    dy = dy * -1
                End If
                Me.selectionRect.Bounds = New Rectangle(x, y, dx + 1, dy + 1)
            ElseIf Not Me.mouseDestination Is Nothing Then  'anderes mouse move event
                Me.mouseDestination.MouseMoveDispatcher(sender, e)
                Me.setMousePuk(e.X, e.Y)
                Me.Refresh()
            Else    'Direkte Verarbeitung
                'mouseOver
                Dim ge As GraphicElement = Me.PaintJobs.getTopElementAt(e.X, e.Y)    'muß die selbe reihenfolgen luegk, wie das Paint-Event haben!
                ' On a change of hovered element the old one hears leave before the new one hears
                ' enter, and the new target is stored only after both calls.
                If Me.mouseTarget Is ge = False Then
                    'mouseTarget Rückgabe, leave auslösen und mouseTarget neu Setzen!
                    If Not Me.mouseTarget Is Nothing Then
                        Me.mouseTarget.MouseLeaveDispatcher(sender, e)
                    End If
                    If Not ge Is Nothing Then
                        ge.MouseEnterDispatcher(sender, e)
                    End If
                    Me.mouseTarget = ge
                End If
                If Not ge Is Nothing Then   'Maus MoveDispatcher an die Stelle einhängen
                    ge.MouseMoveDispatcher(sender, e)
                Else
                    ' Restores the cursor only when it differs, which avoids reassigning it on
                    ' every move over empty space.
                    If Not Me.Cursor Is Me.DefaultCursor Then Me.Cursor = Me.DefaultCursor
                End If
            End If
        End If
    End Sub

    Public Sub fireMouseUpEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_MouseUp(sender, e)
    End Sub

    Friend forcedMove As Boolean = False
    ''' <summary>
    ''' forcedMove is cleared first, so any release ends a forced move. A rubber band is then turned
    ''' into a selection, and otherwise the release goes to the pressed element, which is then
    ''' forgotten.
    ''' </summary>
    Private Sub GraphicDocument_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Me.forcedMove = False

        If Me.isSelecting = True Then
            ' ModifierKeys is compared as a whole, so Shift together with Control counts as not
            ' Shift and replaces the selection; only Shift alone adds to it.
            If System.Windows.Forms.Control.ModifierKeys <> Keys.Shift Then
                Me.deselectNonElementsByRect(Me.selectionRect.Bounds)
            End If
            Me.selectElementsByRect(Me.selectionRect.Bounds)
            Me.Controls.Remove(Me.selectionRect)
            Me.selectionRect = Nothing
            Me.isSelecting = False
            ' The args carry no element, because a rubber band can select any number of elements.
            Dim selectionEvent As New SelectionChangedEventArgs
            Me.fireSelectionChangedEvent(selectionEvent)
            Me.Refresh()
        ElseIf Not Me.mouseDestination Is Nothing Then
            Me.mouseDestination.MouseUpDispatcher(sender, e)
            Me.mouseDestination = Nothing
            Me.Refresh()
        End If
    End Sub

    Public Sub fireMouseEnterEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_MouseEnterImpl(sender, e)
    End Sub
    ''' <summary>
    ''' Shows the ruler cursors at the entry point and resolves the hover target there, using
    ''' synthetic args with no button, so an element lying under the edge gets its enter right away.
    ''' </summary>
    Private Sub GraphicDocument_MouseEnterImpl(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Me.HRulerControl Is Nothing AndAlso Me.HRulerControl.Visible = True Then
            Me.HRulerControl.ShowCursor = True
            Me.HRulerControl.CursorPosition = e.X
        End If
        If Not Me.VRulerControl Is Nothing AndAlso Me.VRulerControl.Visible = True Then
            Me.VRulerControl.ShowCursor = True
            Me.VRulerControl.CursorPosition = e.Y
        End If
        Dim ge As GraphicElement = Me.PaintJobs.getTopElementAt(e.X, e.Y)
        Dim newEvent As New System.Windows.Forms.MouseEventArgs(MouseButtons.None, 0, e.X, e.Y, 0)
        If Me.mouseTarget Is ge = False Then
            'mouseTarget Rückgabe, leave auslösen und mouseTarget neu Setzen!
            If Not Me.mouseTarget Is Nothing Then
                Me.mouseTarget.MouseLeaveDispatcher(Me, newEvent)
            End If
            If Not ge Is Nothing Then
                ge.MouseEnterDispatcher(Me, newEvent)
            End If
            Me.mouseTarget = ge
        End If
        If ge Is Nothing Then
            If Not Me.Cursor Is Me.DefaultCursor Then Me.Cursor = Me.DefaultCursor
        End If
    End Sub
    ''' <summary>
    ''' The control's MouseEnter carries no coordinates, so the pointer's screen position is
    ''' converted to client coordinates before forwarding.
    ''' </summary>
    Private Sub GraphicDocument_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Dim pt As System.Drawing.Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim newEvent As New System.Windows.Forms.MouseEventArgs(MouseButtons.None, 0, pt.X, pt.Y, 0)
        Me.fireMouseEnterEvent(sender, newEvent)
    End Sub

    Public Sub fireMouseLeaveEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_MouseLeaveImpl(sender, e)
    End Sub
    ''' <summary>
    ''' Hides the ruler cursors and parks them at -100, outside the visible scale. A hovered element
    ''' gets its leave and is forgotten, so re-entering the document fires a fresh enter.
    ''' </summary>
    Private Sub GraphicDocument_MouseLeaveImpl(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Me.HRulerControl Is Nothing AndAlso Me.HRulerControl.Visible = True Then
            Me.HRulerControl.ShowCursor = False
            Me.HRulerControl.CursorPosition = -100
        End If
        If Not Me.VRulerControl Is Nothing AndAlso Me.VRulerControl.Visible = True Then
            Me.VRulerControl.ShowCursor = False
            Me.VRulerControl.CursorPosition = -100
        End If
        If Me.mouseTarget Is Nothing = False Then
            Dim newEvent As New System.Windows.Forms.MouseEventArgs(MouseButtons.None, 0, e.X, e.Y, 0)
            Me.mouseTarget.MouseLeaveDispatcher(Me, newEvent)
            Me.mouseTarget = Nothing
        End If
    End Sub
    Private Sub GraphicDocument_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Dim pt As System.Drawing.Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim newEvent As New System.Windows.Forms.MouseEventArgs(MouseButtons.None, 0, pt.X, pt.Y, 0)
        Me.fireMouseLeaveEvent(sender, newEvent)
    End Sub

    Public Sub fireMouseWheelEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_MouseWheel(sender, e)
    End Sub
    ''' <summary>
    ''' The wheel goes only to the element under the pointer; the document itself handles no wheel
    ''' input here.
    ''' </summary>
    Private Sub GraphicDocument_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim ge As GraphicElement = Me.PaintJobs.getTopElementAt(e.X, e.Y)
        If ge Is Nothing = False Then ge.MouseWheelDispatcher(sender, e)
    End Sub

    Public Sub fireMouseClickEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_ClickImpl(sender, e)
    End Sub
    ''' <summary>
    ''' A click on an element is forwarded with the current button state and a click count of 1. A
    ''' click on empty space opens the context menu only when the last press was the right button,
    ''' placed at the pointer's present position.
    ''' </summary>
    Private Sub GraphicDocument_ClickImpl(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ge As GraphicElement = Me.PaintJobs.getTopElementAt(e.X, e.Y)
        If Not ge Is Nothing Then
            Dim ee As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.Control.MouseButtons, 1, e.X, e.Y, 0)
            ge.MouseClickDispatcher(sender, ee)
        Else
            If Me.lastPressedButton = MouseButtons.Right Then
                Dim pt As System.Drawing.Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
                Me.ShowContextMenu(Me, pt.X, pt.Y)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The plain Click event carries no position, so the pointer position is read and a
    ''' MouseEventArgs with a count of 1 is built; DoubleClick below does the same with a count of
    ''' 2.
    ''' </summary>
    Private Sub GraphicDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim pt As System.Drawing.Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim newEvent As New System.Windows.Forms.MouseEventArgs(Windows.Forms.Control.MouseButtons, 1, pt.X, pt.Y, 0)
        Me.fireMouseClickEvent(sender, newEvent)
    End Sub

    Public Sub fireMouseDoubleClickEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.GraphicDocument_DoubleClickImpl(sender, e)
    End Sub
    Private Sub GraphicDocument_DoubleClickImpl(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ge As GraphicElement = Me.PaintJobs.getTopElementAt(e.X, e.Y)
        If Not ge Is Nothing Then
            Dim ee2 As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.Control.MouseButtons, 2, e.X, e.Y, 0)
            ge.MouseDoubleClickDispatcher(sender, ee2)
        End If
    End Sub
    Private Sub GraphicDocument_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim pt As System.Drawing.Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim newEvent As New System.Windows.Forms.MouseEventArgs(Windows.Forms.Control.MouseButtons, 2, pt.X, pt.Y, 0)
        Me.fireMouseDoubleClickEvent(sender, newEvent)
    End Sub

    'Dragndrop
    Friend dragTarget As GraphicElement = Nothing
    ''' <summary>
    ''' When a target exists, DragDispatcher runs at (0, 0) with the document as the dragged object.
    ''' The old target gets a drag leave unless it is also the top element at that corner; whatever
    ''' element lies there gets enter and move. dragTarget is then cleared in every case.
    ''' </summary>
    Public Sub clearDragTarget()
        If Not dragTarget Is Nothing Then
            Dim e As MouseEventArgs = New MouseEventArgs(Me.lastPressedButton, 0, 0, 0, 0)
            Me.DragDispatcher(Me, 0, 0)
        End If
        dragTarget = Nothing
    End Sub

    ''' <summary>
    ''' Tracks the element under a dragged object the way MouseMove tracks hover: leave goes to the
    ''' old target, then enter to the new one. The move call goes to the new target, which is
    ''' stored last.
    ''' </summary>
    Public Sub DragDispatcher(ByVal sender As Object, ByVal x As Integer, ByVal y As Integer)
        Dim newTarget As GraphicElement = Me.PaintJobs.getTopElementAt(x, y, sender)
        Dim newEvent As New MouseEventArgs(MouseButtons.None, 0, x, y, 0)
        If newTarget Is Me.dragTarget = False Then
            'dragTarget Rückgabe, leave auslösen und mouseTarget neu Setzen!
            If Not Me.dragTarget Is Nothing Then
                Me.dragTarget.MouseDragLeaveDispatcher(Me, newEvent, sender)
            End If
            If Not newTarget Is Nothing Then
                newTarget.MouseDragEnterDispatcher(Me, newEvent, sender)
            End If
        End If
        If Not newTarget Is Nothing Then   'Maus MoveDispatcher an die Stelle einhängen
            newTarget.MouseDragMoveDispatcher(Me, newEvent, sender)
        End If
        ' Stored even when Nothing, so ending a drag over empty space means a later drop reaches
        ' no element.
        Me.dragTarget = newTarget
    End Sub

    ''' <summary>
    ''' Delivers the drop to the last target DragDispatcher recorded, with the dragged object and
    ''' the dropped element. The target is then cleared, so a second drop without new drag moves
    ''' reaches nobody.
    ''' </summary>
    Public Sub DropDispatcher(ByVal sender As Object, ByVal x As Integer, ByVal y As Integer, ByVal droppedObj As GraphicElement)
        If Not Me.dragTarget Is Nothing Then
            Dim newEvent As New System.Windows.Forms.MouseEventArgs(MouseButtons.None, 0, x, y, 0)
            Me.dragTarget.MouseDropDispatcher(Me, newEvent, sender, droppedObj)
        End If
        Me.dragTarget = Nothing
    End Sub
#End Region

#Region "insert && edit element"
    'painting feedback new object
    Friend pathUnderConstruction As PathElement
    ''' <summary>
    ''' True while a path is being built; addPathPointToEndOfPath chooses which end new points join,
    ''' with True meaning they are appended after the last point.
    ''' </summary>
    Friend isPathConstructing As Boolean = False
    Friend addPathPointToEndOfPath As Boolean = True
    ''' <summary>
    ''' Ends construction but leaves the path in the paint list; the direction flag is reset to
    ''' append at the end.
    ''' </summary>
    Public Sub clearPathUnderConstruction()
        Me.pathUnderConstruction = Nothing
        Me.isPathConstructing = False
        Me.addPathPointToEndOfPath = True
    End Sub
    Public Function getPathUnderConstruction() As PathElement
        Return Me.pathUnderConstruction
    End Function
    ''' <summary>
    ''' TypeOf Nothing Is PathElement is False, so passing Nothing ends construction. The direction
    ''' flag is left unchanged.
    ''' </summary>
    Public Sub setPathUnderConstruction(ByVal path As PathElement)
        Me.pathUnderConstruction = path
        Me.isPathConstructing = TypeOf (path) Is PathElement
    End Sub

    Public Event CreateNewPath(ByVal sender As Object, ByVal e As PathEventArgs)
    Friend Sub fireCreateNewPathEvent(ByVal e As PathEventArgs)
        OnCreateNewPath(Me, e)
        RaiseEvent CreateNewPath(Me, e)
    End Sub
    ''' <summary>
    ''' The default creates a plain path for this document. An override replaces it, and the
    ''' CreateNewPath handlers that run afterwards may replace it again or set it to Nothing, which
    ''' cancels the new path.
    ''' </summary>
    Public Overridable Sub OnCreateNewPath(ByVal sender As Object, ByVal e As PathEventArgs)
        e.path = New PathElement(Me)
    End Sub

    ''' <summary>
    ''' The path joins the paint list at once, so it is painted and hit-tested while it is built;
    ''' its points are added by later presses in MouseDown.
    ''' </summary>
    Public Sub newPathUnderConstruction()
        Dim e As New PathEventArgs
        Me.fireCreateNewPathEvent(e)
        Dim path As PathElement = e.path
        If Not path Is Nothing Then
            Me.PaintJobs.Add(path)
            Me.pathUnderConstruction = path
            Me.isPathConstructing = True
            Me.addPathPointToEndOfPath = True
        End If
    End Sub

    Public Event CreateNewPathPoint(ByVal sender As Object, ByVal e As PathEventArgs)
    Friend Sub fireCreateNewPathPointEvent(ByVal e As PathEventArgs)
        OnCreateNewPathPoint(Me, e)
        RaiseEvent CreateNewPathPoint(Me, e)
    End Sub
    ''' <summary>
    ''' The default point is a round point created invisible.
    ''' </summary>
    Public Overridable Sub OnCreateNewPathPoint(ByVal sender As Object, ByVal e As PathEventArgs)
        e.pp = New RoundPathPoint(Me)
        e.pp.Visible = False
    End Sub

    ''' <summary>
    ''' The document point is converted into the path's local coordinates before it is stored, and
    ''' snapping, if enabled, runs after that. A factory that yields no point ends construction
    ''' instead.
    ''' </summary>
    Public Sub addNewPathPointAtEndToPathUnderConstruction(ByVal x As Integer, ByVal y As Integer)
        Dim e As New PathEventArgs
        Me.fireCreateNewPathPointEvent(e)
        Dim pp As PathPoint = e.pp
        If Not pp Is Nothing Then
            Me.pathUnderConstruction.GraphicElements.Add(pp)
            pp.MidPoint = Me.pathUnderConstruction.PointFromDocument(New Point(x, y))
            If Me.SnapToGrid = True Then pp.doSnapToGrid()
        Else
            Me.clearPathUnderConstruction()
        End If
    End Sub

    Public Sub addNewPathPointAtBeginningToPathUnderConstruction(ByVal x As Integer, ByVal y As Integer)
        Dim e As New PathEventArgs
        Me.fireCreateNewPathPointEvent(e)
        Dim pp As PathPoint = e.pp
        If Not pp Is Nothing Then
            ' The point is removed from PathPoints and reinserted at index 0. Whether or not
            ' adding it to GraphicElements also placed it in PathPoints, it ends up there exactly
            ' once and first.
            Me.pathUnderConstruction.GraphicElements.Insert(0, pp)
            Me.pathUnderConstruction.PathPoints.PathPoints.Remove(pp)
            Me.pathUnderConstruction.PathPoints.PathPoints.Insert(0, pp)
            pp.MidPoint = Me.pathUnderConstruction.PointFromDocument(New Point(x, y))
            If Me.SnapToGrid = True Then pp.doSnapToGrid()
        Else
            Me.clearPathUnderConstruction()
        End If
    End Sub

    ''' <summary>
    ''' State of the inline editor: the element being edited owns its editor control, which is added
    ''' to this document's children while editing runs.
    ''' </summary>
    Public isMouseEditing As Boolean = False
    Public mouseEditingElement As GraphicElement

    ''' <summary>
    ''' An editor that is already open is committed before the new one starts; this happens even
    ''' when ge turns out not to be editable. Focusing the new editor control sends keystrokes to it
    ''' rather than to the document's KeyPress handler.
    ''' </summary>
    Public Sub StartEditorOn(ByVal ge As GraphicElement, ByVal docX As Integer, ByVal docY As Integer)
        If Me.isMouseEditing = True AndAlso Not Me.mouseEditingElement Is Nothing Then Me.StopEditor()
        If ge.Editable = True Then
            Dim editorControl As System.Windows.Forms.Control = ge.CreateEditorImpl(Me, docX, docY)
            Me.Controls.Add(editorControl)
            editorControl.Focus()
            Me.isMouseEditing = True
            Me.mouseEditingElement = ge
        End If
    End Sub

    ''' <summary>
    ''' Commits the edit: the editor control is removed before the element is told the edit stopped,
    ''' and focus returns to the document so its KeyPress handler gets keys again. CancelEditor
    ''' follows the same steps but notifies EditorCanceledImpl.
    ''' </summary>
    Public Sub StopEditor()
        If Me.isMouseEditing = True AndAlso Not Me.mouseEditingElement Is Nothing Then
            Me.Controls.Remove(Me.mouseEditingElement.Editor)
            Me.mouseEditingElement.EditorStoppedImpl(Me, New EventArgs)
            Me.Focus()
            Me.isMouseEditing = False
            Me.mouseEditingElement = Nothing
        End If
    End Sub

    Public Sub CancelEditor()
        If Me.isMouseEditing = True AndAlso Not Me.mouseEditingElement Is Nothing Then
            Me.Controls.Remove(Me.mouseEditingElement.Editor)
            Me.mouseEditingElement.EditorCanceledImpl(Me, New EventArgs)
            Me.Focus()
            Me.isMouseEditing = False
            Me.mouseEditingElement = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each element writes its own XML in list order; loadContentXML reads them back in the same
    ''' order, which preserves the z-order.
    ''' </summary>
    Public Overridable Sub saveContentXML(ByVal writer As System.Xml.XmlTextWriter, ByVal contentToSave As ArrayList)
        For Each ge As GraphicElement In contentToSave
            ge.saveXML(writer)
        Next
    End Sub

    ''' <summary>
    ''' Writes a compressed XML file: a document root whose application and version attributes must
    ''' match the arguments of loadXML exactly, then metadata, then content. Without contentToSave
    ''' the whole paint list is saved in paint order. Errors are written to the console when _debug
    ''' is set and are passed on to the caller.
    ''' </summary>
    Public Overridable Sub saveXML(ByVal filePath As String, Optional ByVal contentToSave As ArrayList = Nothing, Optional ByVal appName As String = "Dokument", Optional ByVal versionMajor As Integer = 1, Optional ByVal versionMinor As Integer = 0)
        Dim arr As ArrayList = contentToSave
        If arr Is Nothing = True Then arr = Me.PaintJobs.PaintJobs
        Dim fileStream As System.IO.FileStream = Nothing
        Dim writerStream As C1ZStreamWriter = Nothing
        Dim writer As System.Xml.XmlTextWriter = Nothing
        Try
            ' FileMode.Create truncates an existing file first, so a failure partway through
            ' leaves an incomplete file at filePath.
            fileStream = New System.IO.FileStream(filePath, IO.FileMode.Create)
            writerStream = New C1ZStreamWriter(fileStream, CompressionLevelEnum.DefaultCompression)
            ' With no encoding given, XmlTextWriter writes UTF-8. The compressing stream sits
            ' between the XML writer and the file.
            writer = New System.Xml.XmlTextWriter(writerStream, Nothing)
            writer.Formatting = System.Xml.Formatting.Indented

            writer.WriteStartDocument()
            writer.WriteStartElement("document")
            writer.WriteAttributeString("application", appName)
            ' The concatenation turns the number into text, for example 2 becomes "2"; loadXML
            ' builds the expected value the same way before comparing.
            writer.WriteAttributeString("version-major", "" & versionMajor)
            writer.WriteAttributeString("version-minor", "" & versionMinor)
            writer.WriteAttributeString("copyright", "Example Author")
            writer.WriteStartElement("metadata")
            Me.saveMetaDataXMLImpl(writer)
            writer.WriteEndElement()
            writer.WriteStartElement("content")
            Me.saveContentXML(writer, arr)
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()
            ' The writer is closed here on success and again in Finally; the second close sits
            ' inside its own Try so it cannot mask the first.
            writer.Close()

        Catch ex As Exception
            If Me._debug = True Then System.Console.Out.WriteLine(ex.ToString)
            Throw
        Finally
            ' Streams that were never created when opening failed are skipped.
            Try
                If Not writer Is Nothing Then writer.Close()
                If Not writerStream Is Nothing Then writerStream.Close()
                If Not fileStream Is Nothing Then fileStream.Close()
            Catch ex As Exception
            End Try
            fileStream = Nothing
            writerStream = Nothing
            writer = Nothing
        End Try
    End Sub

    Public Event PostLoading(ByVal sender As Object, ByVal ge As GraphicElement)
    Public Overridable Sub OnPostLoading(ByVal sender As Object, ByVal ge As GraphicElement)
    End Sub
    ''' <summary>
    ''' Friend, so code elsewhere in the assembly raises PostLoading; the hook runs before the
    ''' event.
    ''' </summary>
    Friend Sub firePostLoadingEvent(ByVal sender As Object, ByVal ge As GraphicElement)
        OnPostLoading(sender, ge)
        RaiseEvent PostLoading(sender, ge)
    End Sub

    ''' <summary>
    ''' Expects the reader on the content start tag and walks node by node until it reaches the
    ''' content end tag, or returns at once for an empty content element. Each node that carries
    ''' both assembly and class attributes is instantiated by reflection, given this document, and
    ''' told to read itself. Nodes without those attributes are skipped, and a failure on one
    ''' element is caught so the remaining elements still load.
    ''' </summary>
    Public Overridable Function loadContentXML(ByVal reader As System.Xml.XmlTextReader) As PaintJobArrayList
        Dim jobs As New PaintJobArrayList

        Do
            If reader.Name.Equals("content") = True Then
                If reader.IsStartElement() = False OrElse reader.IsEmptyElement = True Then
                    Return jobs
                End If
            End If
            Try 'einfügen neuer elementinformationen
                Dim asmName As String = reader.GetAttribute("assembly")
                Dim className As String = reader.GetAttribute("class")
                If asmName Is Nothing Or className Is Nothing Then
                Else
                    ' With throwOnError True, an unknown class or assembly raises here and the
                    ' element is skipped in the Catch below. Types that do not derive from
                    ' GraphicElement are ignored silently.
                    Dim flexType As System.Type = System.Type.GetType(className & ", " & asmName, True)
                    If GetType(GraphicElement).IsAssignableFrom(flexType) Then
                        Dim ge As GraphicElement = CType(System.Activator.CreateInstance(flexType), GraphicElement)
                        ' The document is assigned before loadXML so the element's own loading can
                        ' already reach document services such as the ID events and loadHash.
                        ge.Document = Me
                        ge.loadXML(reader)
                        jobs.Add(ge)
                    End If
                End If
            Catch ex As Exception
                If Me._debug = True Then System.Console.Out.WriteLine(ex.ToString)
            End Try

            reader.Read()
        Loop
    End Function

    Public Event LoadMetaDataXML(ByVal reader As System.Xml.XmlTextReader, ByVal e As MetaDataLoadedEventArgs)
    Public Overridable Sub OnLoadMetaDataXML(ByVal reader As System.Xml.XmlTextReader, ByVal e As MetaDataLoadedEventArgs)
    End Sub
    ''' <summary>
    ''' Starts from fresh printer and page settings, which are placed in e.PageSettings at once so a
    ''' partly read section still yields complete settings. paperSet first holds the current
    ''' printer's sizes and is switched to the saved printer's sizes when that printer is installed.
    ''' Element names this method does not know are handed to OnLoadMetaDataXML and the
    ''' LoadMetaDataXML event, so subclasses can read their own metadata.
    ''' </summary>
    Public Overridable Sub loadMetaDataXMLImpl(ByVal reader As System.Xml.XmlTextReader, ByVal e As MetaDataLoadedEventArgs)
        Dim printerSet As Printing.PrinterSettings.StringCollection = Printing.PrinterSettings.InstalledPrinters
        Dim ps As New Printing.PrinterSettings()
        Dim pageSet As New Printing.PageSettings(ps)
        Dim paperSet As Printing.PrinterSettings.PaperSizeCollection = Me.PrinterSettings.PaperSizes
        With e
            .PageSettings = pageSet
        End With
        Do
            If reader.Name.Equals("metadata") = True Then
                If reader.IsStartElement() = False OrElse reader.IsEmptyElement = True Then
                    Exit Do
                End If
            End If
            Try
                If reader.Name.Equals("printerSettings") = True Then
                    If Not reader.GetAttribute("printerName") Is Nothing Then
                        Dim pName As String = reader.GetAttribute("printerName")
                        ' i counts the printers passed before a match, so reaching Count means no
                        ' installed printer has the saved name. For example, three installed
                        ' printers and no match give i = 3, which sets invalidPrinterLoaded.
                        Dim i As Integer = 0
                        For Each p As String In printerSet
                            If p.Equals(pName) = True Then
                                ps.PrinterName = pName
                                paperSet = ps.PaperSizes
                                Exit For
                            End If
                            i += 1
                        Next
                        If i >= printerSet.Count Then
                            'alter Drucker nicht vorhanden!
                            e.invalidPrinterLoaded = True
                        End If
                    End If
                ElseIf reader.Name.Equals("pageSettings") = True Then
                    If Not reader.GetAttribute("paperName") Is Nothing Then
                        ' The paper lookup relies on printerSettings coming before pageSettings in
                        ' the file, as saveMetaDataXMLImpl writes them, so paperSet already lists
                        ' the saved printer's sizes.
                        Dim w As Integer = Integer.Parse(reader.GetAttribute("paperWidth"))
                        Dim h As Integer = Integer.Parse(reader.GetAttribute("paperHeight"))
                        Dim pName As String = Me.PageSettings.PaperSize.PaperName
                        Dim i As Integer = 0
                        ' Paper is matched by width and height only, to the hundredth of an inch
                        ' that rounding a millimetre size may differ by (A4 is 826 or 827 wide);
                        ' the saved name only triggers the lookup. An unmatched size becomes a
                        ' custom size with the saved dimensions and sets invalidPaperSizeLoaded.
                        For Each p As Printing.PaperSize In paperSet
                            If Math.Abs(w - p.Width) <= 1 AndAlso Math.Abs(h - p.Height) <= 1 Then
                                pageSet.PaperSize = p
                                Exit For
                            End If
                            i += 1
                        Next
                        ' As with the printers, a loop that ran through the whole list without
                        ' Exit For leaves i equal to Count.
                        If i >= paperSet.Count Then
                            e.invalidPaperSizeLoaded = True
                            pageSet.PaperSize = New Printing.PaperSize("Unbekannt", w, h)
                        End If
                    End If
                    ' Each attribute is optional; an absent one keeps the value of the fresh
                    ' PageSettings. A value that fails to parse throws, and the Catch then skips
                    ' the remaining attributes of this element.
                    If Not reader.GetAttribute("landscape") Is Nothing Then pageSet.Landscape = Boolean.Parse(reader.GetAttribute("landscape"))
                    If Not reader.GetAttribute("marginTop") Is Nothing Then pageSet.Margins.Top = Integer.Parse(reader.GetAttribute("marginTop"))
                    If Not reader.GetAttribute("marginBottom") Is Nothing Then pageSet.Margins.Bottom = Integer.Parse(reader.GetAttribute("marginBottom"))
                    If Not reader.GetAttribute("marginLeft") Is Nothing Then pageSet.Margins.Left = Integer.Parse(reader.GetAttribute("marginLeft"))
                    If Not reader.GetAttribute("marginRight") Is Nothing Then pageSet.Margins.Right = Integer.Parse(reader.GetAttribute("marginRight"))
                    ' Page counts go into e and reach the document only when loadXML applies the
                    ' metadata.
                    If Not reader.GetAttribute("verticalCount") Is Nothing Then e.verticalPageCount = Integer.Parse(reader.GetAttribute("verticalCount"))
                    If Not reader.GetAttribute("horizontalCount") Is Nothing Then e.horizontalPageCount = Integer.Parse(reader.GetAttribute("horizontalCount"))
                ElseIf reader.Name.Equals("description") = True Then
                    If Not reader.GetAttribute("text") Is Nothing Then e.description = reader.GetAttribute("text")
                ElseIf reader.Name.Equals("gridSettings") = True Then
                    If Not reader.GetAttribute("width") Is Nothing Then e.gridSize.Width = Integer.Parse(reader.GetAttribute("width"))
                    If Not reader.GetAttribute("height") Is Nothing Then e.gridSize.Height = Integer.Parse(reader.GetAttribute("height"))
                    If Not reader.GetAttribute("snapToGrid") Is Nothing Then e.snapToGrid = Boolean.Parse(reader.GetAttribute("snapToGrid"))
                ElseIf reader.Name.Equals("hRulerSettings") = True Then
                    If Not reader.GetAttribute("visible") Is Nothing Then e.hRulerVisible = Boolean.Parse(reader.GetAttribute("visible"))
                    ' The unit is stored as the enum's integer value, matching the CInt conversion
                    ' in saveMetaDataXMLImpl.
                    If Not reader.GetAttribute("unit") Is Nothing Then e.hRulerUnit = CType(Integer.Parse(reader.GetAttribute("unit")), RulerUnits)
                ElseIf reader.Name.Equals("vRulerSettings") = True Then
                    If Not reader.GetAttribute("visible") Is Nothing Then e.vRulerVisible = Boolean.Parse(reader.GetAttribute("visible"))
                    If Not reader.GetAttribute("unit") Is Nothing Then e.vRulerUnit = CType(Integer.Parse(reader.GetAttribute("unit")), RulerUnits)
                Else
                    OnLoadMetaDataXML(reader, e)
                    RaiseEvent LoadMetaDataXML(reader, e)
                End If
            Catch ex As Exception
                If Me._debug = True Then System.Console.Out.WriteLine(ex.ToString)
            End Try
            reader.Read()
        Loop
    End Sub

    ''' <summary>
    ''' A factory, so subclasses can supply derived args that carry extra metadata, filled in
    ''' through OnLoadMetaDataXML.
    ''' </summary>
    Public Overridable Function createMetaDataLoadedEventArgs() As MetaDataLoadedEventArgs
        Return New MetaDataLoadedEventArgs
    End Function
    ''' <summary>
    ''' Returns the loaded elements without adding them to the paint list; the caller decides what
    ''' to do with them. If the header does not match, Nothing is returned before anything is read.
    ''' Read errors are shown in a message box instead of being rethrown. Saved metadata is applied
    ''' to the document only when e.canApply is True after MetaDataLoaded has run.
    ''' </summary>
    Public Overridable Function loadXML(ByVal filePath As String, _
        Optional ByVal appName As String = "Dokument", _
        Optional ByVal versionMajor As Integer = 1, Optional ByVal versionMinor As Integer = 0) As PaintJobArrayList
        Dim e As MetaDataLoadedEventArgs = Me.createMetaDataLoadedEventArgs()
        ' The table lives only for this call; elements can use it during loadXML and
        ' postLoadingXMLImpl, and it is set back to Nothing at the end.
        Me.loadHash = New Hashtable()
        Dim jobs As PaintJobArrayList = Nothing
        Dim fileStream As System.IO.FileStream = Nothing
        Dim readerStream As C1ZStreamReader = Nothing
        Dim reader As System.Xml.XmlTextReader = Nothing
        Try
            fileStream = New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
            readerStream = New C1ZStreamReader(fileStream)
            reader = New System.Xml.XmlTextReader(readerStream)
            ' With no resolver, the reader fetches no external resources such as DTDs.
            reader.XmlResolver = Nothing
            Reset()
            reader.MoveToContent()
            ' Each header attribute must match exactly: for example, a file saved with
            ' version-minor 1 is not loaded when versionMinor is 0. A missing attribute makes
            ' Equals fail on Nothing, and that exception is handled by the Catch below.
            If reader.Name.Equals("document") = False Then Return jobs
            If reader.GetAttribute("application").Equals(appName) = False Then Return jobs
            If reader.GetAttribute("version-major").Equals("" & versionMajor) = False Then Return jobs
            If reader.GetAttribute("version-minor").Equals("" & versionMinor) = False Then Return jobs
            If reader.GetAttribute("copyright").Equals("Example Author") = False Then Return jobs
            reader.Read()

            'Metadata für eventuelles Canceln laden
            Dim description As String = ""
            Dim [date] As String = ""

            ' Sections are found by name at any position. While content loads, SuppressNewID makes
            ' createNewIDFactory return early, so loaded elements keep their saved IDs instead of
            ' requesting new ones.
            Do Until reader.EOF = True
                If reader.Name.Equals("metadata") = True Then
                    If reader.IsStartElement() Then loadMetaDataXMLImpl(reader, e)
                End If

                If reader.Name.Equals("content") = True Then
                    If reader.IsStartElement() Then
                        Me.SuppressNewID = True
                        jobs = Me.loadContentXML(reader)
                        Me.SuppressNewID = False
                    End If
                End If
                reader.Read()
            Loop
        Catch ex As Exception
            If Me._debug = True Then System.Console.Out.WriteLine(ex.ToString)
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Fehler")
        Finally
            Try
                fileStream.Close()
                readerStream.Close()
                reader.Close()
            Catch ex As Exception
            End Try
            fileStream = Nothing
            readerStream = Nothing
            reader = Nothing
        End Try
        'nodeList auf Document Ebene
        If Not jobs Is Nothing Then
            ' Runs after the streams are closed and every element exists, so an element's
            ' post-loading step can resolve references to elements that were read after it.
            For Each ge As GraphicElement In jobs
                ge.postLoadingXMLImpl()
            Next

        End If
        If Not e Is Nothing Then
            OnMetaDataLoaded(Me, e)
            RaiseEvent MetaDataLoaded(Me, e)
            If e.canApply = True Then 'Änderungen übernehmen
                ' The message chosen depends on which lookup failed; when both the printer and the
                ' paper were missing, one combined message is shown.
                If e.invalidPrinterLoaded = True AndAlso e.invalidPaperSizeLoaded = True Then
                    MsgBox("Der voreingestellte Drucker und das Papierformat wurden nicht gefunden!" & vbNewLine & "Stellen Sie bitte ggf. den Drucker und das Papierformat manuell ein.", _
                        MsgBoxStyle.OkOnly, "Unbekannte Voreinstellungen")
                ElseIf e.invalidPrinterLoaded = True Then
                    MsgBox("Der voreingestellte Drucker wurde nicht gefunden!" & vbNewLine & "Stellen Sie bitte ggf. den Drucker manuell ein.", _
                        MsgBoxStyle.OkOnly, "Unbekanner Drucker")
                ElseIf e.invalidPaperSizeLoaded = True Then
                    MsgBox("Das voreingestellte Papierformat wurde nicht gefunden!" & vbNewLine & _
                        "Stellen Sie bitte ggf. das Papierformat manuell ein.", MsgBoxStyle.OkOnly, "Unbekanntes Papierformat")
                End If
                ' The page counts are set before PageSettings and applyPageSetup, because the
                ' layout multiplies the page size by them. PrinterSettings then takes the settings
                ' object held inside the loaded page settings.
                Me._horizontalPageCount = e.horizontalPageCount
                Me._verticalPageCount = e.verticalPageCount
                If Not e.PageSettings Is Nothing Then
                    Me.PageSettings = e.PageSettings
                    Me.PrinterSettings = e.PageSettings.PrinterSettings
                End If
                Me.applyPageSetup()
                ' Concatenating with "" turns a Nothing description into empty text, because the
                ' Description setter calls Value.Equals.
                Me.Description = "" & e.description
                Me.GridSize = e.gridSize
                Me.SnapToGrid = e.snapToGrid
                If Not Me.HRulerControl Is Nothing Then
                    Me.HRulerControl.Unit = e.hRulerUnit
                    Me.HRulerControl.Visible = e.hRulerVisible
                End If
                If Not Me.VRulerControl Is Nothing Then
                    Me.VRulerControl.Unit = e.vRulerUnit
                    Me.VRulerControl.Visible = e.vRulerVisible
                End If
            End If
        End If

        Me.loadHash = Nothing
        Return jobs
    End Function

    Public loadHash As Hashtable
    Public Event MetaDataLoaded(ByVal sender As GraphicDocument, ByVal e As MetaDataLoadedEventArgs)
    Public Overridable Sub OnMetaDataLoaded(ByVal sender As GraphicDocument, ByVal e As MetaDataLoadedEventArgs)
    End Sub
    Public Event SaveMetaDataXML(ByVal writer As System.Xml.XmlTextWriter)
    Public Overridable Sub OnSaveMetaDataXML(ByVal writer As System.Xml.XmlTextWriter)
    End Sub
    ''' <summary>
    ''' Writes printerSettings, pageSettings, description, gridSettings, hRulerSettings and
    ''' vRulerSettings in that order; the loader depends on the printer coming before the page
    ''' settings. Ruler elements are written even without a ruler, just without attributes, so
    ''' loading them changes nothing. Subclass metadata follows through the hook and the event,
    ''' still inside the metadata element.
    ''' </summary>
    Public Overridable Sub saveMetaDataXMLImpl(ByVal writer As System.Xml.XmlTextWriter)
        'Drucker einstellungen:
        writer.WriteStartElement("printerSettings")
        writer.WriteAttributeString("printerName", Me.PrinterSettings.PrinterName)
        writer.WriteEndElement()    'printerSettings
        'Seiteneinstellungen
        writer.WriteStartElement("pageSettings")
        writer.WriteAttributeString("paperName", Me.PageSettings.PaperSize.PaperName)
        writer.WriteAttributeString("paperWidth", Me.PageSettings.PaperSize.Width.ToString())
        writer.WriteAttributeString("paperHeight", Me.PageSettings.PaperSize.Height.ToString())
        ' Boolean.ToString gives "True" or "False", which Boolean.Parse in the loader accepts.
        writer.WriteAttributeString("landscape", Me.PageSettings.Landscape.ToString())
        writer.WriteAttributeString("marginTop", Me.PageSettings.Margins.Top.ToString())
        writer.WriteAttributeString("marginBottom", Me.PageSettings.Margins.Bottom.ToString())
        writer.WriteAttributeString("marginLeft", Me.PageSettings.Margins.Left.ToString())
        writer.WriteAttributeString("marginRight", Me.PageSettings.Margins.Right.ToString())
        writer.WriteAttributeString("horizontalCount", Me._horizontalPageCount.ToString())
        writer.WriteAttributeString("verticalCount", Me._verticalPageCount.ToString())
        writer.WriteEndElement()    'pageSettings
        'Beschreibung
        writer.WriteStartElement("description")
        writer.WriteAttributeString("text", Me.Description)
        writer.WriteEndElement()    'description
        'Gridsettings
        writer.WriteStartElement("gridSettings")
        writer.WriteAttributeString("width", Me.GridSize.Width.ToString())
        writer.WriteAttributeString("height", Me.GridSize.Height.ToString())
        writer.WriteAttributeString("snapToGrid", Me.SnapToGrid.ToString())
        writer.WriteEndElement()    'gridSettings
        'Raster ob horizontal und vertikal vorhanden?
        writer.WriteStartElement("hRulerSettings")
        If Not Me.HRulerControl Is Nothing Then
            writer.WriteAttributeString("visible", Me.HRulerControl.Visible.ToString())
            writer.WriteAttributeString("unit", CInt(Me.HRulerControl.Unit).ToString())
        End If
        writer.WriteEndElement()    'hRulerSettings
        writer.WriteStartElement("vRulerSettings")
        If Not Me.VRulerControl Is Nothing Then
            writer.WriteAttributeString("visible", Me.VRulerControl.Visible.ToString())
            writer.WriteAttributeString("unit", CInt(Me.VRulerControl.Unit).ToString())
        End If
        writer.WriteEndElement()    'vRulerSettings
        Me.OnSaveMetaDataXML(writer)
        RaiseEvent SaveMetaDataXML(writer)
    End Sub
#End Region

#Region "Mouse Pointer"
    Protected _defaultCursor As System.Windows.Forms.Cursor = Cursors.Default
    ''' <summary>
    ''' Shadows the control's DefaultCursor. The mouse handlers restore the cursor to this value
    ''' whenever the pointer is over empty space.
    ''' </summary>
    Public Shadows Property DefaultCursor() As System.Windows.Forms.Cursor
        Get
            Return Me._defaultCursor
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            Me._defaultCursor = Value
        End Set
    End Property
#End Region

#Region "Move and Z-Order"
    ''' <summary>
    ''' All three move phases use the same order: selected path elements first, then the other
    ''' selected elements.
    ''' </summary>
    Public Sub MoveRelativeStart_AllSelected()
        Dim arr As ArrayList = Me.PaintJobs.getSelectedPathElements
        For Each ge As GraphicElement In arr
            ge.moveRelativeStart()
        Next
        arr = Me.PaintJobs.getSelectedNonPathElements
        For Each ge As GraphicElement In arr
            ge.moveRelativeStart()
        Next
    End Sub

    ''' <summary>
    ''' Marks the document dirty with a move action only when the delta is non-zero, so a (0, 0)
    ''' step leaves the Dirty events quiet.
    ''' </summary>
    Public Sub MoveRelative_AllSelected(ByVal sender As GraphicElement, ByVal delta As Size)
        Dim arr As ArrayList = Me.PaintJobs.getSelectedPathElements
        For Each ge As GraphicElement In arr
            ge.moveRelative(delta.Width, delta.Height)
        Next
        arr = Me.PaintJobs.getSelectedNonPathElements
        For Each ge As GraphicElement In arr
            ge.moveRelative(delta.Width, delta.Height)
        Next
        If delta.Width <> 0 OrElse delta.Height <> 0 Then Me.fireDirtyChangedMoveEvent()
    End Sub

    Public Sub MoveRelativeEnd_AllSelected()
        Dim arr As ArrayList = Me.PaintJobs.getSelectedPathElements
        For Each ge As GraphicElement In arr
            ge.moveRelativeEnd()
        Next
        arr = Me.PaintJobs.getSelectedNonPathElements
        For Each ge As GraphicElement In arr
            ge.moveRelativeEnd()
        Next
    End Sub

    ''' <summary>
    ''' Acts on the element's root, so picking a nested element raises its whole top-level element.
    ''' </summary>
    Public Overridable Sub ToFront(ByVal ge As GraphicElement)
        Dim root As GraphicElement = ge.RootElement()
        Me.PaintJobs.ToFront(root)
    End Sub

    ''' <summary>
    ''' Each element's root is brought to the front in turn, so the last one processed ends up
    ''' frontmost.
    ''' </summary>
    Public Overridable Sub ToFront(ByVal c As ICollection)
        For Each ge As GraphicElement In c
            Me.ToFront(ge)
        Next
    End Sub

    Public Overridable Sub ToBack(ByVal ge As GraphicElement)
        Dim root As GraphicElement = ge.RootElement()
        Me.PaintJobs.ToBack(root)
    End Sub

    ''' <summary>
    ''' Walks the collection backwards so the first element is sent back last and lies backmost. For
    ''' example, [A, B, C] is processed as C, B, A, which leaves A, B, C in that order at the back.
    ''' </summary>
    Public Overridable Sub ToBack(ByVal c As ICollection)
        Dim arr As ArrayList = New ArrayList(c)
        Dim ge As GraphicElement
        For i As Integer = 0 To arr.Count - 1
            ge = arr(arr.Count - 1 - i)
            Me.ToBack(ge)
        Next
    End Sub
#End Region

#Region "Clipboard Operations"
    ''' <summary>
    ''' An internal list of clones owned by the document, not the system clipboard.
    ''' </summary>
    Protected _clipboard As PaintJobArrayList = New PaintJobArrayList
    Public Property Clipboard() As PaintJobArrayList
        Get
            Return Me._clipboard
        End Get
        Set(ByVal Value As PaintJobArrayList)
            Me._clipboard = Value
        End Set
    End Property

    Protected _suppressNewID As Boolean = False
    Protected _suppressDestroyID As Boolean = False
    ''' <summary>
    ''' Cloning runs in two passes. First every selected path element, then every other selected
    ''' element, gets a clone in its CloneHolder unless it already has one, and each clone is bound
    ''' to this document. Then the clones are collected in the order getSelectedElements returns,
    ''' the holders on the originals are cleared so the next copy starts fresh, and the clones are
    ''' appended to toList.
    ''' </summary>
    Friend Sub CopySelectedImpl(ByVal fromList As PaintJobArrayList, ByVal toList As PaintJobArrayList)
        Dim arrPathellements As ArrayList = fromList.getSelectedPathElements
        Dim arrPathUnselected As ArrayList = fromList.getSelectedNonPathElements
        Dim ge As GraphicElement

        For Each ge In arrPathellements
            ' The clone is reached through CloneHolder afterwards rather than through the return
            ' value.
            If ge.CloneHolder Is Nothing = True Then ge.Clone()
            ge.CloneHolder.Document = Me
        Next
        For Each ge In arrPathUnselected
            If ge.CloneHolder Is Nothing = True Then ge.Clone()
            ge.CloneHolder.Document = Me
        Next

        Dim arr As ArrayList = fromList.getSelectedElements
        Dim arrCloneHolder As ArrayList = New ArrayList
        'Kopieren und Sortierung beibehalten
        For Each ge In arr
            arrCloneHolder.Add(ge.CloneHolder)
        Next
        For Each ge In arr
            ge.clearCloneHolder()
        Next
        toList.AddRange(arrCloneHolder)
    End Sub

    Public Sub Copy(ByVal fromList As PaintJobArrayList, ByVal toList As PaintJobArrayList)
        Me.CopySelectedImpl(fromList, toList)
    End Sub

    ''' <summary>
    ''' With nothing selected, the clipboard stays untouched. Otherwise any pending operation is
    ''' ended first, the old clipboard contents are disposed and removed, and the selection is
    ''' cloned into it. SuppressNewID stays True during cloning, so clipboard copies do not request
    ''' new IDs.
    ''' </summary>
    Public Sub Copy()
        If Me.PaintJobs.getSelectedElements.Count < 1 Then
            Exit Sub
        End If
        Me.doEscape()
        Me.Clipboard.Dispose()
        Me.Clipboard.Clear()
        Me.SuppressNewID = True
        Me.CopySelectedImpl(Me.PaintJobs, Me.Clipboard)
        Dim ge As GraphicElement
        For Each ge In Me.Clipboard
            ge.populateDestroyID(False)
            ge.postCloning(Nothing)
        Next
        Me.SuppressNewID = False
    End Sub

    ''' <summary>
    ''' The ends of selected paths are disconnected first, so connected elements stop referring to
    ''' them. Then every selected element is removed from the list before any is disposed, which
    ''' means no element is disposed while still in the list. A garbage collection is forced at the
    ''' end.
    ''' </summary>
    Friend Sub DeleteImpl(ByVal list As PaintJobArrayList)
        Dim arrPathellements As ArrayList = list.getSelectedPathElements
        Dim arr As ArrayList = list.getSelectedElements
        For Each pathEle As PathElement In arrPathellements
            If Not pathEle.StartPathPoint Is Nothing Then
                pathEle.StartPathPoint.Disconnect()
            End If
            If Not pathEle.EndPathPoint Is Nothing Then
                pathEle.EndPathPoint.Disconnect()
            End If
        Next
        For Each ge As GraphicElement In arr
            'alle Referenzen auf das Objekt abbrechen
            list.Remove(ge)
        Next
        For Each ge As GraphicElement In arr
            ge.Dispose()
        Next
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' doEscape runs first, so an editor, a path under construction or a forced move is resolved
    ''' before deleting. SelectionChanged and a structure change are reported even when nothing was
    ''' selected.
    ''' </summary>
    Public Sub Delete()
        Me.doEscape()
        Me.DeleteImpl(Me.PaintJobs)
        Dim selectionEvent As New SelectionChangedEventArgs
        Me.fireSelectionChangedEvent(selectionEvent)
        Me.fireDirtyChangeStructureChangedEvent()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' When nothing is selected, Copy returns early, but Delete still runs and reports its events.
    ''' </summary>
    Public Sub Cut()
        Me.Copy()
        Me.Delete()
    End Sub

    ''' <summary>
    ''' Returns the centre of the bounding box of all elements. For example, A at (10, 20) sized 30
    ''' by 40 and B at (100, 0) sized 20 by 10 give a box from (10, 0) to (120, 60), so the result
    ''' is (10 + 55, 0 + 30) = (65, 30). An empty list returns (0, 0), and CInt rounds a half-pixel
    ''' centre to the even value.
    ''' </summary>
    Public Function evalMidPointOf(ByVal list As ArrayList) As Point
        Dim first As Boolean = True
        Dim maxX, maxY, minX, minY As Integer
        Dim ge As GraphicElement
        For Each ge In list
            If first = True Then
                minX = ge.X
                minY = ge.Y
                maxX = ge.X + ge.Width
                maxY = ge.Y + ge.Height
                first = False
            Else
                If ge.X < minX Then minX = ge.X
                If ge.Y < minY Then minY = ge.Y
                If ge.X + ge.Width > maxX Then maxX = ge.X + ge.Width
                If ge.Y + ge.Height > maxY Then maxY = ge.Y + ge.Height
            End If
        Next
        Dim pt As Point = New System.Drawing.Point
        With pt
            .X = minX + CInt((maxX - minX) / 2)
            .Y = minY + CInt((maxY - minY) / 2)
        End With
        Return pt
    End Function

    ''' <summary>
    ''' Requires a non-empty list. The first element becomes the mouse destination, so the following
    ''' mouse moves are routed to it, and it starts a forced move as if the left button had been
    ''' pressed at the group's centre, converted to its local coordinates.
    ''' </summary>
    Public Sub ForceMoveOf(ByVal arr As ArrayList)
        Dim ge As GraphicElement = arr(0)
        Me.mouseDestination = ge
        Dim pt As Point = Me.evalMidPointOf(arr)
        pt = ge.PointFromDocument(pt)
        Dim e As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, pt.X, pt.Y, 0)
        ge.ForceMoving(Me, e)
    End Sub

    ''' <summary>
    ''' The clipboard is cloned again on every paste, so it can be pasted repeatedly; only clipboard
    ''' entries that report as selected are copied. SuppressNewID is False here, so pasted elements
    ''' obtain new IDs.
    ''' </summary>
    Public Sub Paste(Optional ByVal moveMode As Boolean = True)
        If Clipboard.Count > 0 = False Then Exit Sub
        Me.doEscape()
        'CloneHolder erzeugen
        Dim arr As PaintJobArrayList = New PaintJobArrayList
        Me.SuppressNewID = False
        'Kopieren und Sortierung beibehalten
        Me.CopySelectedImpl(Me.Clipboard, arr)
        Dim ge As GraphicElement
        For Each ge In arr
            ge.populateDestroyID(True) 'ID Management-zwar kopierte Elemente aus dem Clipboard doch das sind neue!
        Next
        ' The existing selection is cleared so afterwards only the pasted elements are selected.
        ' They are appended to the paint list and therefore lie on top.
        Me.deselectAll()
        Me.PaintJobs.AddRange(arr)
        For Each ge In arr
            ge.Document = Me
            ge.SelectAll()
            'aus Cloneholder umkopieren in neue Objekte
            ge.postCloning(Me)
        Next
        'EinfügeMode
        'Neue Objekte an der aktuellen Mausposition selektieren zum verschieben
        If moveMode = True Then
            Me.ForceMoveOf(arr.PaintJobs)
        Else
            Me.Refresh()
        End If
        Dim selectionEvent As New SelectionChangedEventArgs
        ' The args name an element only when exactly one was pasted.
        If arr.Count = 1 Then selectionEvent.element = arr(0)
        Me.fireSelectionChangedEvent(selectionEvent)
        Me.fireDirtyChangeStructureChangedEvent()
    End Sub
#End Region

#Region "SerializationState and ID"

    ''' <summary>
    ''' While True, createNewIDFactory returns without raising CreateNewID. SuppessDestroyID
    ''' suppresses destroyIDFactory in the same way, but forceKillIDFactory ignores it.
    ''' </summary>
    Public Property SuppressNewID() As Boolean
        Get
            Return _suppressNewID
        End Get
        Set(ByVal value As Boolean)
            Me._suppressNewID = value
        End Set
    End Property
    Public Property SuppessDestroyID() As Boolean
        Get
            Return _suppressDestroyID
        End Get
        Set(ByVal Value As Boolean)
            Me._suppressDestroyID = Value
        End Set
    End Property

#Region "externIDPool Management"
    ''' <summary>
    ''' The document stores no IDs itself; the pool lives with whoever handles these events. This
    ''' call asks that pool to forget every ID, and clear uses it.
    ''' </summary>
    Friend Sub clearIDsFactory()
        Me.OnClearIDs(Me, New EventArgs)
        RaiseEvent ClearIDs(Me, New EventArgs)
    End Sub
    Public Overridable Sub OnClearIDs(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Public Event ClearIDs(ByVal sender As Object, ByVal e As System.EventArgs)

    Friend Sub createNewIDFactory(ByVal forGe As GraphicElement)
        If Me._suppressNewID = True Then Exit Sub
        Me.OnCreateNewID(Me, forGe)
        RaiseEvent CreateNewID(Me, forGe)
    End Sub
    Public Overridable Sub OnCreateNewID(ByVal sender As Object, ByVal forGe As GraphicElement)
    End Sub
    Public Event CreateNewID(ByVal sender As Object, ByVal forGe As GraphicElement)

    ''' <summary>
    ''' Skips elements whose ID is Nothing or empty, and otherwise raises DestroyID regardless of
    ''' the suppression flag; destroyIDFactory below respects the flag.
    ''' </summary>
    Friend Sub forceKillIDFactory(ByVal forGe As GraphicElement)
        If forGe.ID Is Nothing = True OrElse forGe.ID.Length = 0 Then Exit Sub
        Me.OnDestroyID(Me, forGe)
        RaiseEvent DestroyID(Me, forGe)
    End Sub
    Friend Sub destroyIDFactory(ByVal forGe As GraphicElement)
        If Me._suppressDestroyID = True Then Exit Sub
        If forGe.ID Is Nothing = True OrElse forGe.ID.Length = 0 Then Exit Sub
        Me.OnDestroyID(Me, forGe)
        RaiseEvent DestroyID(Me, forGe)
    End Sub
    Public Overridable Sub OnDestroyID(ByVal sender As Object, ByVal forGe As GraphicElement)
    End Sub
    Public Event DestroyID(ByVal sender As Object, ByVal forGe As GraphicElement)

    Friend Sub registerIDFactory(ByVal forGE As GraphicElement)
        If forGE.ID Is Nothing = True OrElse forGE.ID.Length = 0 Then Exit Sub
        Me.OnRegisterID(Me, forGE)
        RaiseEvent RegisterID(Me, forGE)
    End Sub
    Public Overridable Sub OnRegisterID(ByVal sender As Object, ByVal forGe As GraphicElement)
    End Sub
    Public Event RegisterID(ByVal sender As Object, ByVal forGe As GraphicElement)
    ''' <summary>
    ''' An empty or Nothing id returns Nothing without asking anyone. Otherwise listeners fill
    ''' e.element, and Nothing comes back if none does.
    ''' </summary>
    Public Function getElementByID(ByVal id As String) As GraphicElement
        If id Is Nothing = True OrElse id.Length = 0 Then Return Nothing
        Dim e As New IDEventArgs
        e.id = id
        Me.OnElementByID(Me, e)
        RaiseEvent ElementByID(Me, e)
        Return e.element
    End Function
    Public Overridable Sub OnElementByID(ByVal sender As Object, ByVal e As IDEventArgs)
    End Sub
    Public Event ElementByID(ByVal sender As Object, ByVal e As IDEventArgs)
#End Region
#End Region

#Region "clear"
    ''' <summary>
    ''' Returns the document to an empty state. Any open editor is cancelled without moving focus, a
    ''' path under construction is disposed, and the property panel is emptied if it shows this
    ''' document. Then the elements are disposed, the external ID pool is cleared, and every
    ''' mouse-tracking field is reset so no stale element receives later events.
    ''' </summary>
    Public Sub clear()
        If Me.isMouseEditing = True Then
            Me.Controls.Remove(Me.mouseEditingElement.Editor)
            Me.mouseEditingElement.EditorCanceledImpl(Me, New EventArgs)
            Me.isMouseEditing = False
            Me.mouseEditingElement = Nothing
        End If
        If Not Me.pathUnderConstruction Is Nothing Then
            Me.pathUnderConstruction.Dispose()
            Me.pathUnderConstruction = Nothing
            Me.isPathConstructing = False
        End If
        If Me.isSelecting = True Then
            Me.selectionRect = Nothing
            Me.isSelecting = False
        End If
        If Not Me._property Is Nothing AndAlso Me._property.Document Is Me Then
            Me._property.createAndShowPropertiesFrom(Nothing, False)
        End If

        Me.PaintJobs.Dispose()
        Me.clearIDsFactory()

        Me.mouseDestination = Nothing
        Me.mouseOrigin = New Point(0, 0)
        Me.isSelecting = False
        Me.mouseTarget = Nothing
        Me.lastPressedButton = MouseButtons.None
        Me.forcedMove = False
        Me.dragTarget = Nothing
    End Sub
#End Region

#Region "Drucken"
    ''' <summary>
    ''' Starts from default settings; createAll replaces it with settings built for the current
    ''' printer.
    ''' </summary>
    Protected _pageSettings As Printing.PageSettings = New Printing.PageSettings

    ''' <summary>
    ''' There is no separate printer field; the property reads and writes the printer settings held
    ''' inside the current PageSettings, and raises its change notifications only when Equals
    ''' reports a difference.
    ''' </summary>
    Public Property PrinterSettings() As System.Drawing.Printing.PrinterSettings Implements PrintPreviewFormInterface.PrinterSettings
        Get
            Return Me._pageSettings.PrinterSettings
        End Get
        Set(ByVal Value As System.Drawing.Printing.PrinterSettings)
            Dim oldValue As System.Drawing.Printing.PrinterSettings = Me.PageSettings.PrinterSettings
            Me._pageSettings.PrinterSettings = Value
            If oldValue.Equals(Value) = False Then
                OnPrinterSettingsChanged(Me, Value)
                RaiseEvent PrinterSettingsChanged(Me, Value)
            End If
        End Set
    End Property

    Public Event PrinterSettingsChanged(ByVal sender As GraphicDocument, ByVal ps As System.Drawing.Printing.PrinterSettings)
    Public Overridable Sub OnPrinterSettingsChanged(ByVal sender As GraphicDocument, ByVal ps As System.Drawing.Printing.PrinterSettings)
    End Sub

    ''' <summary>
    ''' The value must stay non-Nothing, because the next assignment calls Equals on the old value.
    ''' A change runs the hook, whose default lays the pages out again, and then the event.
    ''' </summary>
    Public Property PageSettings() As System.Drawing.Printing.PageSettings Implements PrintPreviewFormInterface.PageSettings
        Get
            Return Me._pageSettings
        End Get
        Set(ByVal Value As System.Drawing.Printing.PageSettings)
            Dim oldValue As Printing.PageSettings = Me._pageSettings
            Me._pageSettings = Value
            If oldValue.Equals(Value) = False Then
                OnPageSettingsChanged(Me, Value)
                RaiseEvent PageSettingsChanged(Me, Value)
            End If
        End Set
    End Property

    Public Event PageSettingsChanged(ByVal sender As GraphicDocument, ByVal ps As System.Drawing.Printing.PageSettings)
    ''' <summary>
    ''' Overrides should call the base, or applyPageSetup themselves, otherwise the control size no
    ''' longer follows the page settings.
    ''' </summary>
    Public Overridable Sub OnPageSettingsChanged(ByVal sender As GraphicDocument, ByVal ps As System.Drawing.Printing.PageSettings)
        Me.applyPageSetup()
    End Sub
    Public _horizontalPageCount As Integer = 1
    Public _verticalPageCount As Integer = 1
    ''' <summary>
    ''' The per-page size until applyPageSetup runs; the two extents below are computed from these
    ''' defaults and the page counts of 1, giving 670 by 1000.
    ''' </summary>
    Public _pixelProPageX As Integer = 670
    Public _pixelProPageY As Integer = 1000
    Public _maxWidth As Integer = Me._pixelProPageX * Me._horizontalPageCount
    Public _maxHeight As Integer = Me._pixelProPageY * Me._verticalPageCount

    ''' <summary>
    ''' The printable area is the paper size minus the margins, both in hundredths of an inch, and
    ''' it is used directly as pixels; landscape swaps which paper side sets the page width. For
    ''' example, paper 827 by 1169 with 100 on every margin gives 627 by 969 in portrait, and with
    ''' two horizontal pages the control becomes 1254 by 969. In landscape the page would be 969
    ''' wide and 627 high.
    ''' </summary>
    Public Sub applyPageSetup() Implements PrintPreviewFormInterface.applyPageSetup
        If Me.PageSettings Is Nothing Then Exit Sub
        With Me.PageSettings
            If .Landscape = True Then
                Me._pixelProPageY = .PaperSize.Width - .Margins.Left - .Margins.Right
                Me._pixelProPageX = .PaperSize.Height - .Margins.Top - .Margins.Bottom
            Else
                Me._pixelProPageX = .PaperSize.Width - .Margins.Left - .Margins.Right
                Me._pixelProPageY = .PaperSize.Height - .Margins.Top - .Margins.Bottom
            End If
            Me._maxWidth = Me._pixelProPageX * Me._horizontalPageCount
            Me._maxHeight = Me._pixelProPageY * Me._verticalPageCount
            Me.Size = New Size(Me._maxWidth, Me._maxHeight)
            Me.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Page counts are recovered from the extents. For example, 1254 / 627 = 2 gives horiz = 1, so
    ''' columns 0 and 1 are printed. Pages go row by row; on each page every element prints itself
    ''' with the offset of that cell, and four white rectangles then cover the margins so drawing
    ''' that spills out of the printable area is hidden.
    ''' </summary>
    Public Sub renderIntoDocument(ByVal doc As C1.C1PrintDocument.C1PrintDocument)
        'zu druckende Seiten ermitteln:
        With doc
            .DefaultUnit = UnitTypeEnum.Pixel
            Dim horiz As Integer = CInt(Me._maxWidth / Me._pixelProPageX) - 1
            Dim vert As Integer = CInt(Me._maxHeight / Me._pixelProPageY) - 1
            For y As Integer = 0 To vert
                For x As Integer = 0 To horiz
                    Dim offsetX As Integer = x * Me._pixelProPageX
                    Dim offsetY As Integer = y * Me._pixelProPageY
                    For Each ge As GraphicElement In Me.PaintJobs
                        ge.PrintImpl(doc, offsetX, offsetY)
                    Next
                    'rah men freimachen - Ränder nicht bedrucken
                    If doc.PageSettings.Landscape = True Then
                        doc.RenderDirectRectangle(0 - doc.PageSettings.Margins.Top, 0 - doc.PageSettings.Margins.Left, 0, doc.PageSettings.PaperSize.Width, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                        doc.RenderDirectRectangle(doc.PageSettings.PaperSize.Height - doc.PageSettings.Margins.Top - doc.PageSettings.Margins.Bottom, 0 - doc.PageSettings.Margins.Left, doc.PageSettings.PaperSize.Height + doc.PageSettings.Margins.Top, doc.PageSettings.PaperSize.Width, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                        doc.RenderDirectRectangle(0 - doc.PageSettings.Margins.Bottom, 0 - doc.PageSettings.Margins.Left, doc.PageSettings.PaperSize.Height, 0, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                        doc.RenderDirectRectangle(0 - doc.PageSettings.Margins.Bottom, Me._pixelProPageY + 1, doc.PageSettings.PaperSize.Height, doc.PageSettings.PaperSize.Width, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                    Else
                        doc.RenderDirectRectangle(0 - doc.PageSettings.Margins.Left, 0 - doc.PageSettings.Margins.Top, 0, doc.PageSettings.PaperSize.Height, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                        doc.RenderDirectRectangle(doc.PageSettings.PaperSize.Width - doc.PageSettings.Margins.Left - doc.PageSettings.Margins.Right, 0 - doc.PageSettings.Margins.Top, doc.PageSettings.PaperSize.Width + doc.PageSettings.Margins.Right, doc.PageSettings.PaperSize.Height, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                        doc.RenderDirectRectangle(0 - doc.PageSettings.Margins.Left, 0 - doc.PageSettings.Margins.Top, doc.PageSettings.PaperSize.Width, 0, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                        doc.RenderDirectRectangle(0 - doc.PageSettings.Margins.Left, Me._pixelProPageY + 1, doc.PageSettings.PaperSize.Width, doc.PageSettings.PaperSize.Height, System.Drawing.Color.White, 1, System.Drawing.Color.White)
                    End If
                    If x <= horiz AndAlso y <= vert Then
                        ' A new page follows every cell except the last, where x = horiz and y =
                        ' vert, so the document ends without a blank page.
                        If x <> horiz OrElse y <> vert Then doc.NewPage()
                    End If
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' The print document gets a copy of the page settings, so changes made to it do not reach this
    ''' document's settings.
    ''' </summary>
    Public Function documentRenderer() As C1.C1PrintDocument.C1PrintDocument Implements PrintPreviewFormInterface.documentRenderer
        Dim doc As New C1.C1PrintDocument.C1PrintDocument
        doc.PageSettings = Me.PageSettings.Clone
        doc.StartDoc()
        Me.renderIntoDocument(doc)
        doc.EndDoc()
        Return doc
    End Function
#End Region

#Region "Dirty"
    Protected _dirty As Boolean = False
    ''' <summary>
    ''' The getter ignores e. The setter raises DirtyChanged on every assignment, even when the
    ''' value does not change; without args it reports action NONE with no source.
    ''' </summary>
    Public Property Dirty(Optional ByVal e As DirtyChangeEventArgs = Nothing) As Boolean Implements PrintPreviewFormInterface.Dirty
        Get
            Return Me._dirty
        End Get
        Set(ByVal Value As Boolean)
            Dim oldValue As Boolean = Me._dirty
            Me._dirty = Value
            If e Is Nothing = True Then
                e = New DirtyChangeEventArgs()
                With e
                    .source = Nothing
                    .action = DirtyChangeAction.NONE
                    .dirty = Value
                End With
            End If
            Me.fireDirtyChangedEvent(e)
        End Set
    End Property
    Public Event DirtyChanged(ByVal sender As GraphicDocument, ByVal e As DirtyChangeEventArgs)
    Public Overridable Sub OnDirtyChanged(ByVal sender As GraphicDocument, ByVal e As DirtyChangeEventArgs)
    End Sub
    Public Sub fireDirtyChangedEvent(ByVal e As DirtyChangeEventArgs)   'wird nur auf Ebene DOcument aufgerufen
        Me.OnDirtyChanged(Me, e)
        RaiseEvent DirtyChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Reports the current flag without changing it.
    ''' </summary>
    Public Sub fireDirtyChangedEvent()
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Nothing
            .action = DirtyChangeAction.NONE
            .dirty = Me.Dirty()
        End With
        Me.fireDirtyChangedEvent(e)
    End Sub
    ''' <summary>
    ''' Like the other helpers below, this sets the flag to True with a specific action, and names
    ''' as source whatever SelectedElement holds at that moment, which may be Nothing.
    ''' </summary>
    Public Sub fireDirtyChangedMoveEvent()
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Me.SelectedElement
            .action = DirtyChangeAction.MOVE
            .dirty = True
        End With
        Me.Dirty(e) = True
    End Sub
    Public Sub fireDirtyChangedResizeEvent()
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Me.SelectedElement
            .action = DirtyChangeAction.RESIZE
            .dirty = True
        End With
        Me.Dirty(e) = True
    End Sub
    ''' <summary>
    ''' A z-order change is reported with the PROPERTYCHANGE action.
    ''' </summary>
    Public Sub fireDirtyChangeZSerieChangedEvent()
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Me.SelectedElement
            .action = DirtyChangeAction.PROPERTYCHANGE
            .dirty = True
        End With
        Me.Dirty(e) = True
    End Sub
    Public Sub fireDirtyChangePropertyChangedEvent(ByVal prop As Object)
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Me.SelectedElement
            .action = DirtyChangeAction.PROPERTYCHANGE
            .dirty = True
            .userData = prop
        End With
        Me.Dirty(e) = True
    End Sub
    Public Sub fireDirtyChangeStructureChangedEvent()
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Me.SelectedElement
            .action = DirtyChangeAction.STRUCTURECHANGE
            .dirty = True
        End With
        Me.Dirty(e) = True
    End Sub
    ''' <summary>
    ''' The strings "FileName" and "Description" produce action NONE, and anything else, string or
    ''' not, produces STRUCTURECHANGE; in every case the document becomes dirty. For example,
    ''' "GridSize" yields STRUCTURECHANGE.
    ''' </summary>
    Public Sub fireDirtyChangeMetaDataChangedEvent(ByVal prop As Object)
        Dim e As New DirtyChangeEventArgs
        With e
            .source = Me.SelectedElement
            If TypeOf (prop) Is String Then
                If CStr(prop).Equals("FileName") = True OrElse CStr(prop).Equals("Description") = True Then
                    .action = DirtyChangeAction.NONE
                Else
                    .action = DirtyChangeAction.STRUCTURECHANGE
                End If
            Else
                .action = DirtyChangeAction.STRUCTURECHANGE
            End If
            .dirty = True
            .userData = prop
        End With
        Me.Dirty(e) = True
    End Sub
#End Region

#Region "Properties"
    Friend _description As String = ""
    ''' <summary>
    ''' The value must not be Nothing, because the setter calls Value.Equals. A real change runs the
    ''' hook and the event and then marks the document dirty with PROPERTYCHANGE and "Description";
    ''' setting the same text again does nothing.
    ''' </summary>
    Public Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal Value As String)
            Dim oldValue As String = Me._description
            Me._description = Value
            If Value.Equals(oldValue) = False Then
                OnDescriptionChanged(Me, New System.EventArgs)
                RaiseEvent DescriptionChanged(Me, New System.EventArgs)
                Me.fireDirtyChangePropertyChangedEvent("Description")
            End If
        End Set
    End Property
    Public Event DescriptionChanged(ByVal sender As GraphicDocument, ByVal e As EventArgs)
    Public Overridable Sub OnDescriptionChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    End Sub

    Friend _fileName As String = ""
    ''' <summary>
    ''' A real change marks the document dirty through the metadata helper with action NONE, so
    ''' listeners can tell a rename apart from an edit of the content.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return Me._fileName
        End Get
        Set(ByVal Value As String)
            Dim oldValue As String = Me._fileName
            Me._fileName = Value
            If Value.Equals(oldValue) = False Then
                OnFileNameChanged(Me, New System.EventArgs)
                RaiseEvent FileNameChanged(Me, New System.EventArgs)
                Me.fireDirtyChangeMetaDataChangedEvent("FileName")
            End If
        End Set
    End Property
    Public Event FileNameChanged(ByVal sender As GraphicDocument, ByVal e As EventArgs)
    Public Overridable Sub OnFileNameChanged(ByVal sender As GraphicDocument, ByVal e As System.EventArgs)
    End Sub
#End Region

    ''' <summary>
    ''' Cancels pending operations in a fixed order: first a forced move, then the inline editor,
    ''' then a path under construction, and finally repaints. A path with fewer than two points is
    ''' removed; for example, one click followed by Escape leaves a single point, so that path is
    ''' dropped.
    ''' </summary>
    Public Sub doEscape()
        If Me.forcedMove = True Then
            ' The synthetic release from clearMouseDestination already clears forcedMove, so the
            ' doEscape that Delete calls skips this branch. Delete then removes the pasted
            ' elements, which are still the selection.
            Me.clearMouseDestination()
            Me.clearDragTarget()
            Me.forcedMove = False
            Me.Delete()
        End If
        If Me.isMouseEditing = True Then
            Me.CancelEditor()
        End If
        If Me.getPathUnderConstruction Is Nothing = False Then
            Dim path As PathElement = Me.getPathUnderConstruction
            path.SelectAll()
            Me.clearPathUnderConstruction()
            If path.PathPoints.Count < 2 Then
                'lösche angefangenen Pfad!
                Me.PaintJobs.Remove(path)
            Else
                path.Refresh()
            End If
        End If


        Me.Refresh()
    End Sub
End Class
