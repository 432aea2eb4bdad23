' Draws a scaled-down rendering of a GraphicDocument on a panel and passes mouse input back to
' that document. Setting Document wires the WithEvents fields to the document, its mouse puck
' control and its editor. Puck moves, editor resizes and the document's PreviewRefresh then
' repaint the panel, while a document Resize makes the owning RTPreviewControl recompute and
' recenter. OnPaint applies ScaleFactor first, then fills the document area, draws dashed page
' lines and paints each PaintJobs element at its own position. Mouse coordinates are divided by
' ScaleFactor before the document sees them, and a click picks the topmost element to set the
' owner's SelectedElement.
Imports GraphicEditorLibIII
Public Class RTPreviewContent
    Inherits System.Windows.Forms.Panel
    Protected WithEvents mousePuk As Control
    Protected WithEvents editor As GraphicEditor
    Protected WithEvents doc As GraphicDocument
    ''' <summary>
    ''' The brush is built from this colour only in the constructor, so assigning a new colour later
    ''' does not change what OnPaint fills unless the brush is replaced as well.
    ''' </summary>
    Public _backgroundColor As Color
    Public _backgroundBrush As Brush
    Public _pageLineColor As Color 'Farb für die gestrichelten A4 größen
    Public _pageLinePen As Pen 'stift für die gestrichelten A4 größen
    ''' <summary>
    ''' Owner control, used by the click handler and the document Resize handler; the constructor is
    ''' its only setter.
    ''' </summary>
    Public _previewCtrl As RTPreviewControl

    Sub New(ByVal previewCtrl As RTPreviewControl)
        'Schreibprogr oberfläche muss immer weis sein!
        _backgroundColor = Color.White
        _backgroundBrush = New SolidBrush(_backgroundColor)
        _pageLineColor = Color.Gray
        ' The pen must exist before createAll runs, because createAll sets its dash style.
        _pageLinePen = New Pen(_pageLineColor, 1)
        _previewCtrl = previewCtrl
        createAll()
    End Sub

    Public Sub createAll()
        ' Double buffering with user painting keeps the frequent Refresh calls from puck movement
        ' from flickering.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.DoubleBuffer, True)
        _pageLinePen.DashStyle = Drawing2D.DashStyle.Dash
    End Sub


    Public Property Document() As GraphicDocument
        Get
            Document = doc
        End Get
        Set(ByVal value As GraphicDocument)
            ' The previous reference is kept so that change handling and both notifications run
            ' only when a different document object is assigned.
            Dim old_doc As GraphicDocument = doc

            doc = value
            If value IsNot Nothing Then
                ' Reassigning a WithEvents field moves its Handles subscriptions from the old
                ' object to the new one, so the old document's events stop reaching this panel.
                mousePuk = value.MousePuk()
            Else
                mousePuk = Nothing
            End If
            If value IsNot Nothing AndAlso value.Editor IsNot Nothing Then
                editor = value.Editor
            Else
                editor = Nothing
            End If

            If old_doc IsNot value Then
                ' Dokument geändert
                If old_doc IsNot Nothing Then
                End If
                If value IsNot Nothing Then
                End If
                ' Event auslösen
                OnDocumentChanged(Me, New System.EventArgs())
                RaiseEvent DocumentChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Overridable Sub OnDocumentChanged(ByVal sender As RTPreviewContent, ByVal e As System.EventArgs)

    End Sub

    Public Event DocumentChanged(ByVal sender As RTPreviewContent, ByVal e As System.EventArgs)

    ''' <summary>
    ''' The same factor scales both axes. A value of zero makes the mouse handlers divide by zero,
    ''' and the resulting infinite coordinate fails when it is converted to the integer
    ''' MouseEventArgs expects.
    ''' </summary>
    Protected _scaleFactor As Double = 1.0
    Public Property ScaleFactor() As Double
        Get
            Return _scaleFactor
        End Get
        Set(ByVal value As Double)
            Dim old_value As Double = _scaleFactor
            _scaleFactor = value
            ' An exact comparison is used, so assigning the current value raises nothing.
            If old_value <> value Then
                ' Wert geändert, Event auslösen
                OnScaleFactorChanged(Me, New System.EventArgs())
                RaiseEvent ScaleFactorChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Overridable Sub OnScaleFactorChanged(ByVal sender As RTPreviewContent, ByVal e As System.EventArgs)

    End Sub

    Public Event ScaleFactorChanged(ByVal sender As RTPreviewContent, ByVal e As System.EventArgs)

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim lastTrans As Drawing2D.Matrix
        Dim transform As Drawing2D.Matrix
        Dim g As Graphics
        Dim seitenBreiteInPixel As Integer
        Dim seitenHoeheInPixel As Integer
        Dim anzAX As Integer
        Dim anzAY As Integer
        'Ist noch kein document geladen (initialize)
        If Document Is Nothing Then Exit Sub
        ' Hintergrund zeichnen
        g = e.Graphics

        ' ScaleTrans vorher mache! Wichtig für  ApplyTransform werte
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Scaling comes before every draw call, so everything below works in document units; with
        ' ScaleFactor 0.5, a document 800 wide fills 400 screen pixels.
        g.ScaleTransform(ScaleFactor, ScaleFactor)

        ' Whiteboard selbst in weis zeichnen
        e.Graphics.FillRectangle(_backgroundBrush, 0, 0, Document._maxWidth, Document._maxHeight)

        'in pixel für unseren PTDrawi
        seitenBreiteInPixel = Document._pixelProPageX
        seitenHoeheInPixel = Document._pixelProPageY

        'AnzahlX und Y der A4 Seiten
        anzAX = CInt(Document._maxWidth / seitenBreiteInPixel) + 1
        anzAY = CInt(Document._maxHeight / seitenHoeheInPixel) + 1

        'A4 Seiten innerhalb des AddPage Format mit einem kleinen versatz einfügen
        Dim i As Integer
        'Für vertikale zeichenlinien wird die Anzahl der Seiten für X gebraucht und die Anzahl der Aussmaße für Y (es gibt immer eine Seite mehr als Aussmaße)
        For i = 1 To anzAX
            ' Draws a horizontal dashed line at each multiple of the page height, across the full
            ' document width.
            e.Graphics.DrawLine(_pageLinePen, 0, i * seitenHoeheInPixel, Document._maxWidth, i * seitenHoeheInPixel)
        Next
        For i = 1 To anzAY
            ' Draws a vertical dashed line at each multiple of the page width, down the full
            ' document height.
            e.Graphics.DrawLine(_pageLinePen, i * seitenBreiteInPixel, 0, i * seitenBreiteInPixel, Document._maxHeight)
        Next

        ' Transform retten
        lastTrans = g.Transform
        ' Items in Viewec zeichnen
        For Each itm As GraphicElement In Document.PaintJobs
            ' Transform neu aufbauen
            transform = lastTrans.Clone()
            transform.Translate(itm.X, itm.Y)
            g.Transform = transform
            ' Eigentliches Zeichnen, zeichnet vom Control-eigenen Koordinaten-Nullpunkt
            itm.PaintImpl(e)
        Next
        ' Restores the plain scaled transform so later drawing on this Graphics is not shifted by
        ' the last element.
        g.Transform = lastTrans
    End Sub

    Private Sub mousePuk_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mousePuk.LocationChanged
        ' Refresh repaints at once, so the preview follows the puck while it moves.
        Me.Refresh()
    End Sub

    Private Sub editor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles editor.Resize
        Me.Refresh()
    End Sub

    Private Sub doc_PreviewRefresh(ByVal sender As GraphicDocument, ByVal e As System.EventArgs) Handles doc.PreviewRefresh
        Me.Refresh()
    End Sub

    Private Sub PreviewContent_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        'Ist noch kein document geladen (initialize)
        If Document Is Nothing Then Exit Sub

        Dim new_e As MouseEventArgs

        ' Converts panel pixels into document coordinates; with ScaleFactor 0.5, a pointer at X
        ' 100 reaches the document as 200.
        new_e = New MouseEventArgs(e.Button, e.Clicks, e.X / ScaleFactor, e.Y / ScaleFactor, e.Delta)
        Document.fireMouseMoveEvent(Document, new_e)
    End Sub

    Private Sub PreviewContent_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        'Ist noch kein document geladen (initialize)
        If Document Is Nothing Then Exit Sub
        Dim p As Point
        Dim new_e As MouseEventArgs

        ' MouseEnter carries no position, so the current cursor position is read and turned into
        ' client coordinates instead.
        p = Me.PointToClient(MousePosition)
        new_e = New MouseEventArgs(MouseButtons.None, 0, p.X / ScaleFactor, p.Y / ScaleFactor, 0)
        Document.fireMouseEnterEvent(Document, new_e)
    End Sub

    Private Sub PreviewContent_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        'Ist noch kein document geladen (initialize)
        If Document Is Nothing Then Exit Sub
        Dim p As Point
        Dim new_e As MouseEventArgs

        p = Me.PointToClient(MousePosition)
        ' Same conversion as for enter, reported with no button and no clicks.
        new_e = New MouseEventArgs(MouseButtons.None, 0, p.X / ScaleFactor, p.Y / ScaleFactor, 0)
        Document.fireMouseLeaveEvent(Document, new_e)
    End Sub

    Private Sub PreviewContent_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        'Ist noch kein document geladen (initialize)
        If Document Is Nothing Then Exit Sub

        Dim new_e As MouseEventArgs

        new_e = New MouseEventArgs(e.Button, e.Clicks, e.X / ScaleFactor, e.Y / ScaleFactor, e.Delta)
        Document.fireMouseWheelEvent(Document, new_e)
    End Sub

    Private Sub PreviewContent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        'Ist noch kein document geladen (initialize)
        If Document Is Nothing Then Exit Sub

        Dim p As Point
        Dim element As GraphicElement

        p = Me.PointToClient(MousePosition)
        ' Element ermitteln, das oben liegt
        element = Document.PaintJobs.getTopElementAt(p.X / ScaleFactor, p.Y / ScaleFactor)
        ' RTInput and RTElement are selected the same way; any other result, including no element,
        ' clears the selection.
        If TypeOf element Is RTInput Then
            _previewCtrl.SelectedElement = element
            ' Clearing all selections first leaves the clicked element as the only selected one.
            doc.deselectAll()
            element.SelectAll()
            Refresh()

        ElseIf TypeOf element Is RTElement Then
            _previewCtrl.SelectedElement = element
            doc.deselectAll()
            element.SelectAll()
            Refresh()
        Else
            ' The owner raises SelectedElementChanged only if this actually changes its reference.
            _previewCtrl.SelectedElement = Nothing
            doc.deselectAll()
            Refresh()
        End If
    End Sub

    Private Sub doc_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles doc.Resize
        ' The size must be recalculated before centering, because centering reads the content
        ' width that calculateContent sets.
        _previewCtrl.calculateContent()
        _previewCtrl.CenterContentOnControl()
    End Sub

End Class
