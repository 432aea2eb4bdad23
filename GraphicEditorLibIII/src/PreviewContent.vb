' Draws a scaled-down view of a GraphicDocument on a double-buffered panel and turns mouse input
' on it back into document events. Painting applies ScaleFactor once, so the background, page
' grid, paint jobs, selection rectangle, the rubber line of a path under construction and the
' editor's visible frame are all drawn in document coordinates. Setting Document rebinds the
' WithEvents fields doc, mousePuk and editor, whose LocationChanged, Resize and PreviewRefresh
' events trigger a repaint, and links the document's Preview to the owning PreviewControl. Mouse
' coordinates are divided by ScaleFactor before they reach the document's fire methods.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class PreviewContent
    Inherits System.Windows.Forms.Panel

    Public Event DocumentChanged(ByVal sender As PreviewContent, ByVal e As EventArgs)
    Public Event ScaleFactorChanged(ByVal sender As PreviewContent, ByVal e As EventArgs)

    Public _backgroundColor As Color = Color.White
    ''' <summary>
    ''' Built once from the initial _backgroundColor; assigning a new color later does not change
    ''' this brush, and the pens below follow the same rule.
    ''' </summary>
    Public _backgroundBrush As Brush = New SolidBrush(_backgroundColor)
    Protected _mouseSelectionRectangleColor As Color = Color.Black
    Protected _mouseSelectionRectangleDrawingPen As Pen = New Pen(_mouseSelectionRectangleColor, 1)
    Public _viewFrameColor As Color = Color.Blue
    Public _viewFramePen As Pen = New Pen(_viewFrameColor, 2)
    Public _viewFrameRect As Rectangle = New Rectangle(0, 0, 0, 0)
    Public _pageLineColor As Color = Color.Gray
    Public _pageLinePen As Pen = New Pen(_pageLineColor, 1)
    Public _previewCtrl As PreviewControl

    Public Sub New(ByVal previewCtrl As PreviewControl)
        Me._previewCtrl = previewCtrl
        Me.createAll()
    End Sub

    Public Sub createAll()
        ' Double buffering with all painting done in WM_PAINT keeps the frequent Refresh calls
        ' from the puck, editor and document from flickering.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.DoubleBuffer Or _
                 ControlStyles.UserPaint, True)

        _viewFramePen.DashStyle = Drawing2D.DashStyle.Dot
        _mouseSelectionRectangleDrawingPen.DashStyle = DashStyle.Dot
        _pageLinePen.DashStyle = DashStyle.Dot
    End Sub

    ''' <summary>
    ''' Assigning these WithEvents fields in the Document setter detaches the handlers from the
    ''' previous objects and attaches them to the new ones.
    ''' </summary>
    Protected WithEvents doc As GraphicDocument
    Protected WithEvents mousePuk As System.Windows.Forms.Control
    Protected WithEvents editor As GraphicEditor

    Public Property Document() As GraphicDocument
        Get
            Return Me.doc
        End Get
        Set(ByVal Value As GraphicDocument)
            ' The fields are rebound on every set, but the Preview link and the change
            ' notifications happen only when the document instance actually differs.
            Dim tmpDoc As GraphicDocument = Me.doc

            Me.doc = Value
            If Value IsNot Nothing Then
                Me.mousePuk = Value.MousePuk
            Else
                Me.mousePuk = Nothing
            End If
            If Value IsNot Nothing AndAlso Value.Editor IsNot Nothing Then
                Me.editor = Value.Editor
            Else
                Me.editor = Nothing
            End If

            If tmpDoc IsNot Value Then
                If tmpDoc IsNot Nothing Then
                    ' The old document is unlinked before the new one is linked, so at most one of
                    ' them points back to this preview control.
                    tmpDoc.Preview = Nothing
                End If
                If Value IsNot Nothing Then
                    Value.Preview = _previewCtrl
                End If
                OnDocumentChanged(Me, New EventArgs)
                RaiseEvent DocumentChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Overridable Sub OnDocumentChanged(ByVal sender As PreviewContent, ByVal e As EventArgs)
    End Sub

    Protected _scaleFactor As Double = 1

    Public Property ScaleFactor() As Double
        Get
            Return _scaleFactor
        End Get
        Set(ByVal Value As Double)
            Dim tmpFactor As Double = _scaleFactor
            _scaleFactor = Value
            ' Notifies only on a real change; OnScaleFactorChanged runs before the public event.
            If tmpFactor <> Value Then
                OnScaleFactorChanged(Me, New EventArgs)
                RaiseEvent ScaleFactorChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Overridable Sub OnScaleFactorChanged(ByVal sender As PreviewContent, ByVal e As EventArgs)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim maxMarginsCountX As Integer
        Dim maxMarginsCountY As Integer
        Dim x As Integer
        Dim y As Integer

        If Document Is Nothing Then Exit Sub

        Dim g As Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Everything drawn after this is in document units; with ScaleFactor 0.25 a document 800
        ' wide fills 200 pixels.
        g.ScaleTransform(ScaleFactor, ScaleFactor)
        e.Graphics.FillRectangle(_backgroundBrush, 0, 0, Document._maxWidth, Document._maxHeight)

        'Setzen der Hintergrundraster
        x = Document._pixelProPageX
        y = Document._pixelProPageY

        ' The Double quotient is rounded when stored, so a 1000-wide document with 300-pixel pages
        ' gives 3.33 + 1, rounded to 4 vertical lines at 300, 600, 900 and 1200; both page sizes
        ' must be nonzero.
        maxMarginsCountX = (Document._maxWidth / x) + 1
        maxMarginsCountY = (Document._maxHeight / y) + 1

        For cnt As Integer = 1 To maxMarginsCountY
            e.Graphics.DrawLine(_pageLinePen, 0, cnt * y, Document._maxWidth, cnt * y)
        Next
        For cnt As Integer = 1 To maxMarginsCountX
            e.Graphics.DrawLine(_pageLinePen, cnt * x, 0, cnt * x, Document._maxHeight)
        Next

        'Punkte zeichnen
        Dim tmpCloneTransform As Matrix, paintJob As GraphicElement
        ' g.Transform returns a copy, so tm keeps the scale-only matrix; each job gets a clone
        ' translated by its X and Y so PaintImpl draws relative to its own origin, and the
        ' scale-only matrix is restored afterwards for the overlays below.
        Dim tm As Drawing2D.Matrix = g.Transform
        For Each paintJob In Document.PaintJobs
            tmpCloneTransform = tm.Clone
            tmpCloneTransform.Translate(paintJob.X, paintJob.Y)
            g.Transform = tmpCloneTransform
            paintJob.PaintImpl(e)
            tmpCloneTransform.Dispose()
        Next
        g.Transform = tm
        tm.Dispose()

        'Selektionsrect zeichnen
        If Document.SelectionRectangle IsNot Nothing Then
            e.Graphics.DrawRectangle(_mouseSelectionRectangleDrawingPen, Document.SelectionRectangle.Bounds)
        End If

        'aktuellen Pfad hinzufügen:
        If Document.getPathUnderConstruction IsNot Nothing Then
            Dim startpoint As Point
            If Document.addPathPointToEndOfPath Then
                startpoint = Document.getPathUnderConstruction.EndPathPoint.MidPoint
            Else
                startpoint = Document.getPathUnderConstruction.StartPathPoint.MidPoint
            End If
            startpoint = Document.getPathUnderConstruction.PointToDocument(startpoint)
            Dim endpoint As Point = Document.PointToClient(Control.MousePosition)
            Using grayPen As New Pen(Color.Gray)
                g.DrawLine(grayPen, startpoint, endpoint)
            End Using
        End If

        'Viewframe zeichnen
        If Document.Editor Is Nothing Then Exit Sub
        ' AutoScrollPosition is negative when scrolled, so negating it gives the document offset
        ' of the editor's visible top-left; for example (-120, -40) places the frame at (120, 40).
        _viewFrameRect.X = 0 - Document.Editor.AutoScrollPosition.X
        _viewFrameRect.Y = 0 - Document.Editor.AutoScrollPosition.Y
        ' Width drops by 15 instead of 1 while the vertical scrollbar is visible, and height
        ' likewise for the horizontal one.
        If doc.Editor.VScrollVisible Then
            _viewFrameRect.Width = Document.Editor.Width - 15
        Else
            _viewFrameRect.Width = Document.Editor.Width - 1
        End If
        If doc.Editor.HScrollVisible Then
            _viewFrameRect.Height = Document.Editor.Height - 15
        Else
            _viewFrameRect.Height = Document.Editor.Height - 1
        End If

        ' Clamps the frame to the preview's extent in document units; Width 201 at ScaleFactor
        ' 0.25 gives 800, so a frame at X 600 with width 400 is cut to 200.
        If (_viewFrameRect.X + _viewFrameRect.Width) > CInt((1 / ScaleFactor) * (Me.Width - 1)) Then
            _viewFrameRect.Width = CInt((1 / ScaleFactor) * (Me.Width - 1)) - _viewFrameRect.X
        End If
        If (_viewFrameRect.Y + _viewFrameRect.Height) > CInt((1 / ScaleFactor) * (Me.Height - 1)) Then
            _viewFrameRect.Height = CInt((1 / ScaleFactor) * (Me.Height - 1)) - _viewFrameRect.Y
        End If

        g.DrawRectangle(_viewFramePen, _viewFrameRect)
    End Sub

    ''' <summary>
    ''' A moved puck, a resized editor or a PreviewRefresh from the document all change what the
    ''' preview shows, so each forces an immediate repaint.
    ''' </summary>
    Private Sub mousePuk_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mousePuk.LocationChanged
        Refresh()
    End Sub

    Private Sub editor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles editor.Resize
        Refresh()
    End Sub

    Private Sub doc_PreviewRefresh(ByVal sender As GraphicDocument, ByVal e As EventArgs) Handles doc.PreviewRefresh
        Refresh()
    End Sub

    Private Sub PreviewContent_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If Document Is Nothing Then Exit Sub
        ' Control pixels are divided by ScaleFactor to get document coordinates, rounded to
        ' Integer for MouseEventArgs; e.X 50 at ScaleFactor 0.25 becomes 200.
        Document.fireMouseDownEvent(Document, New MouseEventArgs(e.Button, e.Clicks, e.X / ScaleFactor, e.Y / ScaleFactor, e.Delta))
    End Sub

    Private Sub PreviewContent_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If Document Is Nothing Then Exit Sub
        Document.fireMouseMoveEvent(Document, New MouseEventArgs(e.Button, e.Clicks, e.X / ScaleFactor, e.Y / ScaleFactor, e.Delta))
    End Sub

    Private Sub PreviewContent_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If Document Is Nothing Then Exit Sub
        Document.fireMouseUpEvent(Document, New MouseEventArgs(e.Button, e.Clicks, e.X / ScaleFactor, e.Y / ScaleFactor, e.Delta))
    End Sub

    Private Sub PreviewContent_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        If Document Is Nothing Then Exit Sub
        ' MouseEnter carries no position, so the current screen position is converted to client
        ' coordinates; Nothing as the button gives MouseButtons.None.
        Dim relMousePos As Point = Me.PointToClient(Control.MousePosition)
        Document.fireMouseEnterEvent(Document, New MouseEventArgs(Nothing, 0, relMousePos.X / ScaleFactor, relMousePos.Y / ScaleFactor, 0))
    End Sub

    Private Sub PreviewContent_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        If Document Is Nothing Then Exit Sub
        Dim relMousePos As Point = Me.PointToClient(Control.MousePosition)
        Document.fireMouseLeaveEvent(Document, New MouseEventArgs(Nothing, 0, relMousePos.X / ScaleFactor, relMousePos.Y / ScaleFactor, 0))
    End Sub

    Private Sub PreviewContent_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        If Document Is Nothing Then Exit Sub
        Document.fireMouseWheelEvent(Document, New MouseEventArgs(e.Button, e.Clicks, e.X / ScaleFactor, e.Y / ScaleFactor, e.Delta))
    End Sub

    Private Sub PreviewContent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        If Document Is Nothing Then Exit Sub
        Dim relMousePos As Point = Me.PointToClient(Control.MousePosition)
        ' Click has no mouse data either, so the buttons currently held are read and the click
        ' count is fixed at 1, and at 2 for DoubleClick.
        Document.fireMouseClickEvent(Document, New MouseEventArgs(Control.MouseButtons, 1, relMousePos.X / ScaleFactor, relMousePos.Y / ScaleFactor, 0))
    End Sub

    Private Sub PreviewContent_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        If Document Is Nothing Then Exit Sub
        Dim relMousePos As Point = Me.PointToClient(Control.MousePosition)
        Document.fireMouseDoubleClickEvent(Document, New MouseEventArgs(Control.MouseButtons, 2, relMousePos.X / ScaleFactor, relMousePos.Y / ScaleFactor, 0))
    End Sub

    Private Sub doc_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles doc.Resize
        ' calculateContent must run first, because centering uses the content width it sets.
        _previewCtrl.calculateContent()
        _previewCtrl.CenterContentOnControl()
    End Sub
End Class
