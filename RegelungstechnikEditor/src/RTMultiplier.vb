' Defines a fixed 40 by 40 diagram element, drawn as a square with a centred dot, with connection
' points at the four edge midpoints. The points stay hidden until the element is selected, hovered
' or dragged over, and a one-second timer hides them again after a drag. A transformation number
' is saved to and loaded from XML and carried over to clones. It is turned into substitution rule
' strings that map an m-prefixed identifier to the element's ID or name.
Imports GraphicEditorLibIII
Imports System.Drawing
Imports C1.Win.C1Command
Imports C1.C1PrintDocument
Imports System.Windows.Forms
Imports System.Xml

Public Class RTMultiplier
  Inherits BaseElementConnectable
  ''' <summary>
  ''' This is a one-shot delay: it is started on drag leave or drag end, and stopped by drag enter
  ''' or by its own first tick.
  ''' </summary>
  Protected WithEvents connectionPointTimer As New System.Windows.Forms.Timer
  Friend topCP, leftCP, rightCP, bottomCP As RTConnectionPoint
  Friend pen As New Pen(Color.Black, 2)
  Friend _transformationIDNumber As Integer = 0

  Public Sub New()
    MyBase.New()
    createAll()
  End Sub 'New

  Public Sub New(ByVal doc As GraphicDocument)
    MyBase.New(doc)
    createAll()
  End Sub 'New

  Public Sub createAll()
    connectionPointTimer.Interval = 1000
    Me.Size = New Size(40, 40)

    Me.ForeColor = System.Drawing.Color.Black
    Me.SelectedForeColor = System.Drawing.Color.Black
    Me.HoverForeColor = System.Drawing.Color.Black
    Me.BackColor = System.Drawing.Color.White
    Me.SelectedBackColor = System.Drawing.Color.Yellow
    Me.HoverBackColor = System.Drawing.Color.Yellow

    Me.Resizable = False
  End Sub

  Public Sub initializeComponents()
    Dim cp As RTConnectionPoint
    cp = New RTConnectionPoint(Me.Document)
    cp.MidPoint() = New Point(Me.Width / 2, 0)
    cp.Visible = False
    GraphicElements.Add(cp)
    topCP = cp

    cp = New RTConnectionPoint(Me.Document)
    cp.MidPoint() = New Point(0, Me.Height / 2)
    cp.Visible = False
    GraphicElements.Add(cp)
    leftCP = cp

    cp = New RTConnectionPoint(Me.Document)
    cp.MidPoint() = New Point(Me.Width, Me.Height / 2)
    cp.Visible = False
    GraphicElements.Add(cp)
    rightCP = cp

    cp = New RTConnectionPoint(Me.Document)
    cp.MidPoint() = New Point(Me.Width / 2, Me.Height)
    cp.Visible = False
    GraphicElements.Add(cp)
    bottomCP = cp
  End Sub

  Friend Sub attachConnectionPoints()
    ' Binds the fields by position, with 0 to 3 as top, left, right and bottom, the same order
    ' initializeComponents creates them in. With fewer than four points, the fields keep their
    ' previous values.
    If Me.ConnectionPoints.Count >= 4 Then
      topCP = ConnectionPoints(0)
      leftCP = ConnectionPoints(1)
      rightCP = ConnectionPoints(2)
      bottomCP = ConnectionPoints(3)
    End If
  End Sub

  Public Overloads Overrides Sub Dispose()
    topCP = Nothing
    leftCP = Nothing
    rightCP = Nothing
    bottomCP = Nothing
    ' Stopped before disposal so that no pending hide tick is raised afterwards.
    connectionPointTimer.Stop()
    connectionPointTimer.Dispose()
    MyBase.Dispose()
  End Sub

  Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

    Dim gr As Graphics = e.Graphics
    Dim fcolor As Color
    Dim bcolor As Color
    ' Hover or drag state takes priority over selection, and OnPrint repeats the same colour
    ' choice.
    If Me.isMouseInside Or Me.isDragging Then
      fcolor = HoverForeColor
      bcolor = HoverBackColor
    ElseIf Me.Selected Then
      fcolor = SelectedForeColor
      bcolor = SelectedBackColor
    Else
      fcolor = ForeColor
      bcolor = BackColor
    End If

    Dim pen As New Pen(fcolor, 2)
    Dim bBrush As New SolidBrush(bcolor)
    Dim fBrush As New SolidBrush(fcolor)

    gr.FillRectangle(bBrush, New Rectangle(0, 0, Me.Width, Me.Height))
    gr.DrawRectangle(pen, New Rectangle(0, 0, Me.Width, Me.Height))

    ' This is a 6 by 6 dot centred on the element; for 40 by 40, its box starts at 17,17.
    Dim eR As Rectangle = New Rectangle(CInt(Me.Width / 2) - 3, CInt(Me.Height / 2) - 3, 6, 6)
    gr.FillEllipse(fBrush, eR)
    fBrush.Dispose()
    bBrush.Dispose()
    pen.Dispose()

  End Sub

  Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
    grPath.AddRectangle(New Rectangle(0, 0, Me.Width, Me.Height))
  End Sub


  Public Overrides Sub OnPrint(ByVal doc As C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)

    Dim fcolor As Color
    Dim bcolor As Color
    If Me.isMouseInside Or Me.isDragging Then
      fcolor = HoverForeColor
      bcolor = HoverBackColor
    ElseIf Me.Selected Then
      fcolor = SelectedForeColor
      bcolor = SelectedBackColor
    Else
      fcolor = ForeColor
      bcolor = BackColor
    End If

    ' Coordinates are shifted by the offsets so the element prints relative to the caller's
    ' origin.
    doc.RenderDirectRectangle(Me.X - offsetX, Me.Y - offsetY, _
                            Me.X - offsetX + Me.Width, Me.Y - offsetY + Me.Height, _
                            fcolor, 2, bcolor)
    doc.RenderDirectEllipse(Me.X - offsetX + CInt(Me.Width / 2) - 3, Me.Y - offsetY + CInt(Me.Height / 2) - 3, _
                            6, 6, fcolor, 0, fcolor)
  End Sub

  Private Sub RTBranchPoint_SelectedChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.SelectedChanged
    Dim ge As GraphicElement

    ' Selection shows every child element and brings this element to the front. Deselection hides
    ' them all again.
    If Me.Selected Then
      For Each ge In GraphicElements
        ge.Visible = True
      Next
      Me.Document.ToFront(Me)
    Else
      For Each ge In GraphicElements
        ge.Visible = False
      Next
    End If
  End Sub

  Private Sub RTBranchPoint_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseEnter
    Dim cp As ConnectionPoint
    ' Hover only toggles the connection points, and is skipped while the element is selected,
    ' because selection already shows them.
    If Not Me.Selected Then
      For Each cp In ConnectionPoints
        cp.Visible = True
      Next
      Me.Document.Refresh()
    End If
  End Sub

  Private Sub RTBranchPoint_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseLeave
    Dim cp As ConnectionPoint
    If Not Me.Selected Then
      For Each cp In ConnectionPoints
        cp.Visible = False
      Next
      Me.Document.Refresh()
    End If
  End Sub

  Private Sub RTBranchPoint_Connecting(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles Me.Connecting
    Dim P As PathElement = e.pp.Parent
  End Sub

  Private Sub RTBranchPoint_DragEnter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.DragEnter
    ' Cancels a pending hide so that points shown by a new drag-over are not hidden by an earlier
    ' timer.
    connectionPointTimer.Stop()
    Dim cp As ConnectionPoint
    If Not Me.Selected Then
      For Each cp In ConnectionPoints
        cp.Visible = True
      Next
      Me.Document.Refresh()
    End If
  End Sub

  Private Sub RTBranchPoint_DragLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.DragLeave
    If Not Me.Selected Then
      connectionPointTimer.Start()
    End If
  End Sub

  Private Sub RTBranchPoint_DragEnd(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement) Handles Me.DragEnd
    If Not Me.Selected Then
      connectionPointTimer.Start()
    End If
  End Sub

  Private Sub connectionPointTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles connectionPointTimer.Tick
    ' Stopped first, so each Start yields exactly one hide.
    connectionPointTimer.Stop()
    Dim cp As ConnectionPoint
    If Not Me.Selected Then
      For Each cp In ConnectionPoints
        cp.Visible = False
      Next
      Me.Document.Refresh()
    End If
  End Sub

  Private Sub RTBranchPoint_OpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1ContextMenu, ByVal x As Integer, ByVal y As Integer) Handles Me.OpeningContextMenu
    Dim id As String = "RTBranchPoint - " & sender.ID
  End Sub

  Public Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
    MyBase.saveXMLAttributes(writer)
    writer.WriteAttributeString("transformationIDNum", "" & Me.TransformationIDNumber)
  End Sub

  Public Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
    MyBase.loadXMLAttributes(reader)
    ' A missing attribute keeps the current number, which is 0 for a new element. A non-numeric
    ' value makes Integer.Parse throw.
    If reader.GetAttribute("transformationIDNum") IsNot Nothing Then
      Me.TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
    End If
  End Sub

  Public Overrides Sub postLoadingXML()
    ' Rebinds the four fields from the loaded connection points so that Resize can reposition
    ' them.
    attachConnectionPoints()
  End Sub

  Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
    MyBase.CloneDataImpl(master)
    ' Here master is the new copy that Clone passes in. The copy rebinds its own connection points
    ' and receives this element's number.
    Dim m As RTMultiplier = master
    With m
      .attachConnectionPoints()
      .TransformationIDNumber = Me.TransformationIDNumber
    End With
  End Sub

  Public Overrides Function Clone() As Object
    Dim m As RTMultiplier = New RTMultiplier(Me.Document)

    CloneHolder = m
    CloneDataImpl(m)

    Return m
  End Function

  Private Sub RTBranchPoint_Resize(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles MyBase.Resize
    ' Width / 2 is a Double that is converted to Integer with round-half-to-even. A width of 40
    ' gives 20, and an odd width of 41 gives 20.5, which rounds to 20. Null fields are skipped, as
    ' happens after an attach with fewer than four points.
    If Not topCP Is Nothing Then
      topCP.MidPoint = New Point(Me.Width / 2, 0)
    End If

    If Not leftCP Is Nothing Then
      leftCP.MidPoint = New Point(0, Me.Height / 2)
    End If

    If Not rightCP Is Nothing Then
      rightCP.MidPoint = New Point(Me.Width, Me.Height / 2)
    End If

    If Not bottomCP Is Nothing Then
      bottomCP.MidPoint = New Point(Me.Width / 2, Me.Height)
    End If
  End Sub

  Public Property TransformationIDNumber() As Integer
    Get
      Return _transformationIDNumber
    End Get
    Set(ByVal Value As Integer)
      _transformationIDNumber = Value
    End Set
  End Property

  Public Function getInnerTransformationID() As String
    ' With number 3 this returns \!\(m\_3\); both substitution builders start from this string.
    Return "\!\(m\_" & TransformationIDNumber & "\)"
  End Function

  Public Function getSubstitutionFromInnerTransformationIDToID() As String
    Return getInnerTransformationID() & " -> " & Me.ID
  End Function

  Public Function getSubstitutionFromInnerTransformationIDToName() As String
    Dim str As String = getInnerTransformationID() & " -> "
    ' A null or empty name falls back to the ID, placed inside the same m-prefixed wrapper.
    If Me.Name IsNot Nothing AndAlso Me.Name.Length > 0 Then
      str = str & Me.Name
    Else
      str = str & "\!\(m\_" & Me.ID & "\)"
    End If

    Return str
  End Function

End Class
