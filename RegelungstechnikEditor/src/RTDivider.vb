' Draws a square block crossed by a diagonal that carries four connection points at the midpoints
' of its edges. The points stay hidden until the block is hovered, dragged over or selected. After
' a drag leaves or ends, a one-second timer hides them again unless the block is selected.
' Incoming paths are split by the point they end on: top and left form one group, right and bottom
' the other. An integer ID number is saved as an XML attribute and turned into text substitution
' strings.
Imports GraphicEditorLibIII
Imports C1.Win.C1Command 
Imports System.Windows.Forms

Public Class RTDivider
    Inherits BaseElementConnectable


    ''' <summary>
    ''' Delays hiding the connection points after a drag; its Tick hides them, and DragEnter stops
    ''' it so a quick re-entry keeps them visible.
    ''' </summary>
    Protected WithEvents connectionPointTimer As Timer
#Region "Properties"



#End Region
#Region "Variables"
    ''' <summary>
    ''' Set by initializeComponents when the points are first built, or by attachConnectionPoints
    ''' after loading or cloning; they can be Nothing before either runs.
    ''' </summary>
    Friend topCP As RTConnectionPoint
    Friend leftCP As RTConnectionPoint
    Friend rightCP As RTConnectionPoint
    Friend bottomCP As RTConnectionPoint

    Friend pen As Pen
    ''' <summary>
    ''' Backing field for TransformationIDNumber, stored under the transformationIDNum attribute.
    ''' </summary>
    Friend _transformationIDNumber As Integer

#End Region
#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' The timer and pen must exist before createAll runs, because createAll sets the timer
        ' interval.
        connectionPointTimer = New Windows.Forms.Timer()
        pen = New System.Drawing.Pen(Color.Black, 2)
        _transformationIDNumber = 0
        createAll()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        connectionPointTimer = New Windows.Forms.Timer()
        pen = New System.Drawing.Pen(Color.Black, 2)
        _transformationIDNumber = 0
        createAll()
    End Sub

    Public Sub createAll()
        ' 1000 ms is the delay before the points hide again after a drag.
        connectionPointTimer.Interval = 1000

        ' Fixed 40x40 and not resizable, so the points normally sit at (20,0), (0,20), (40,20) and
        ' (20,40).
        Me.Size = New System.Drawing.Size(40, 40)

        Me.ForeColor = Color.Black
        Me.SelectedForeColor = Color.Black
        Me.HoverForeColor = Color.Black
        Me.BackColor = Color.White
        Me.SelectedBackColor = Color.Yellow
        Me.HoverBackColor = Color.Yellow
        Me.Resizable = False
    End Sub


#End Region
#Region "Public Functions"
    Public Sub initializeComponents()


        Dim cp As RTConnectionPoint = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New System.Drawing.Point(Me.Width / 2, 0)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        topCP = cp

        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New System.Drawing.Point(0, Me.Height / 2)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        leftCP = cp

        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New System.Drawing.Point(Me.Width, Me.Height / 2)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        rightCP = cp

        cp = New RTConnectionPoint(Me.Document)
        cp.MidPoint = New System.Drawing.Point(Me.Width / 2, Me.Height)
        cp.Visible = False
        Me.GraphicElements.Add(cp)
        bottomCP = cp

    End Sub
    Friend Sub attachConnectionPoints()
        ' Assumes the first four entries are in the order initializeComponents creates them: top,
        ' left, right, bottom. With fewer than four entries the fields are left unchanged.
        If Me.ConnectionPoints.Count >= 4 Then
            topCP = Me.ConnectionPoints(0)
            leftCP = Me.ConnectionPoints(1)
            rightCP = Me.ConnectionPoints(2)
            bottomCP = Me.ConnectionPoints(3)
        End If
    End Sub
    Public Overrides Sub Dispose()

        topCP = Nothing
        leftCP = Nothing
        rightCP = Nothing
        bottomCP = Nothing

        ' Stopping before disposing keeps a pending Tick from running against a disposed divider.
        connectionPointTimer.Stop()
        connectionPointTimer.Dispose()
        pen.Dispose()

        MyBase.Dispose()
    End Sub

    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim graph As Graphics = e.Graphics
        Dim currentAditionalBackColor As Color
        Dim currentAditionalForeColor As Color
        Dim blackPen As Pen

        ' Hover or drag wins over selection, and selection wins over the default colours; OnPrint
        ' uses the same order.
        If isMouseInside OrElse isDragging Then
            currentAditionalForeColor = Me.HoverForeColor
            currentAditionalBackColor = Me.HoverBackColor
        ElseIf Me.Selected Then
            currentAditionalForeColor = Me.SelectedForeColor
            currentAditionalBackColor = Me.SelectedBackColor
        Else
            currentAditionalForeColor = Me.ForeColor
            currentAditionalBackColor = Me.BackColor
        End If

        blackPen = New Pen(currentAditionalForeColor, 2)

        ' Fill first, then outline and diagonal, so the lines are drawn on top of the background.
        Using backBrush As New SolidBrush(currentAditionalBackColor)
            graph.FillRectangle(backBrush, New Rectangle(0, 0, Me.Width, Me.Height))
        End Using
        graph.DrawRectangle(blackPen, New Rectangle(0, 0, Me.Width, Me.Height))

        ' The diagonal runs from the bottom-left to the top-right corner.
        graph.DrawLine(blackPen, 0, Me.Height, Me.Width, 0)
        blackPen.Dispose()


    End Sub

    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        ' Hit testing covers the whole square, not just the drawn lines.
        grPath.AddRectangle(New Rectangle(0, 0, Me.Width, Me.Height))
    End Sub
    Public Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim currentAditionalBackColor As Color
        Dim currentAditionalForeColor As Color

        If isMouseInside OrElse isDragging Then
            currentAditionalForeColor = Me.HoverForeColor
            currentAditionalBackColor = Me.HoverBackColor
        ElseIf Me.Selected Then
            currentAditionalForeColor = Me.SelectedForeColor
            currentAditionalBackColor = Me.SelectedBackColor
        Else
            currentAditionalForeColor = Me.ForeColor
            currentAditionalBackColor = Me.BackColor
        End If

        ' Page coordinates are the element position minus the offset, given as two corners; with
        ' X=100, offsetX=20 and Width=40 the rectangle spans 80 to 120 horizontally.
        doc.RenderDirectRectangle(Me.X - offsetX, Me.Y - offsetY, Me.X - offsetX + Me.Width, Me.Y - offsetY + Me.Height, currentAditionalForeColor, 2, currentAditionalBackColor)
        ' Same diagonal as on screen, but printed one unit wide instead of two.
        doc.RenderDirectLine(Me.X - offsetX, Me.Y - offsetY + Me.Height, Me.X - offsetX + Me.Width, Me.Y - offsetY, currentAditionalForeColor, 1)


    End Sub

#End Region
#Region "Private Helpers"
    Private Sub RTBranchPoint_SelectedChanged(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles Me.SelectedChanged
        ' Selecting shows every child element and brings the divider to the front; deselecting
        ' hides them all again.
        If Me.Selected Then
            For Each ele As GraphicElement In GraphicElements
                ele.Visible = True
            Next
            Me.Document.ToFront(Me)
        Else
            For Each ele As GraphicElement In GraphicElements
                ele.Visible = False
            Next
        End If
    End Sub

    Private Sub RTBranchPoint_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseEnter
        ' While selected the points are already visible, so hovering changes nothing.
        If Not Me.Selected Then
            For Each cp As ConnectionPoint In Me.ConnectionPoints
                cp.Visible = True
            Next
            Me.Document.Refresh()
        End If
    End Sub
    Private Sub RTBranchPoint_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseLeave
        If Not Me.Selected Then
            For Each cp As ConnectionPoint In Me.ConnectionPoints
                cp.Visible = False
            Next
            Me.Document.Refresh()
        End If
    End Sub

    Private Sub RTBranchPoint_Connecting(ByVal sender As Object, ByVal e As GraphicEditorLibIII.ConnectionEventArgs) Handles Me.Connecting
        Dim directPath As PathElement = e.pp.Parent
    End Sub
    Private Sub RTBranchPoint_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.DragEnter
        connectionPointTimer.Stop()
        ' The timer is stopped even when selected, so a hide scheduled by an earlier DragLeave
        ' cannot fire.
        If Not Me.Selected Then
            For Each cp As ConnectionPoint In Me.ConnectionPoints
                cp.Visible = True
            Next
            Me.Document.Refresh()
        End If


    End Sub
    Private Sub RTBranchPoint_DragLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.DragLeave
        If Not Me.Selected Then
            connectionPointTimer.Start()
            
        End If
    End Sub
    Private Sub RTBranchPoint_DragEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal exclude As GraphicEditorLibIII.GraphicElement) Handles Me.DragEnd
        If Not Me.Selected Then
            connectionPointTimer.Start()
           
        End If
    End Sub


    Private Sub connectionPointTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles connectionPointTimer.Tick
        connectionPointTimer.Stop()
        ' Selection is checked again at tick time; selecting the block during the delay keeps the
        ' points visible.
        If Not Me.Selected Then
            For Each cp As ConnectionPoint In Me.ConnectionPoints
                cp.Visible = False
            Next
            Me.Document.Refresh()
        End If
    End Sub

    Public Function ZInputConnections() As ArrayList
        Dim verbindungen As ArrayList = New ArrayList
        Dim directPath As RTPathElement
        Dim input As ArrayList = Me.InputConnections(Nothing)
        ' Each entry is cast to RTPathElement, so an input connection of any other type throws
        ' InvalidCastException.
        For Each directPath In input
            ' Only paths ending on the left or top point are included; NInputConnections takes the
            ' right and bottom points.
            If directPath.EndConnectionPoint Is leftCP OrElse directPath.EndConnectionPoint Is topCP Then
                verbindungen.Add(directPath)
            End If
        Next
        Return verbindungen

    End Function

    Public Function NInputConnections() As ArrayList
        Dim verbindungen As ArrayList = New ArrayList
        Dim directPath As RTPathElement
        Dim input As ArrayList = Me.InputConnections(Nothing)
        For Each directPath In input
            If directPath.EndConnectionPoint Is rightCP OrElse directPath.EndConnectionPoint Is bottomCP Then
                verbindungen.Add(directPath)
            End If
        Next
        Return verbindungen

    End Function

    Private Sub RTBranchPoint_OpeningContextMenu(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal x As Integer, ByVal y As Integer) Handles Me.OpeningContextMenu
        Dim s As String = "RTBranchPoint - " & sender.ID
    End Sub

#End Region
#Region "Load/Save"

    Public Overloads Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)

        ' Written as the decimal text of the number; loadXMLAttributes reads it back under the
        ' same name.
        writer.WriteAttributeString("transformationIDNum", "" & TransformationIDNumber)

    End Sub

    Public Overloads Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)

        ' A missing attribute leaves the current value (0 from the constructor); a non-numeric
        ' value makes Integer.Parse throw.
        If reader.GetAttribute("transformationIDNum") IsNot Nothing Then Me.TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))

    End Sub

    Public Overrides Sub postLoadingXML()
        ' After loading, the four fields are rebound to the loaded points by their position in
        ' ConnectionPoints.
        attachConnectionPoints()
    End Sub
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicEditorLibIII.GraphicElement)
        MyBase.CloneDataImpl(master)
        ' The argument is the copy being filled (Clone passes the new divider), so its fields are
        ' rebound to its own connection points and it receives this divider's ID number.
        Dim ele As RTDivider = master
        With ele
            .attachConnectionPoints()
            .TransformationIDNumber = Me.TransformationIDNumber
        End With

    End Sub
    Public Overrides Function Clone() As Object
        Dim ele As RTDivider = New RTDivider(Document)

        ' CloneHolder is set to the new divider before any data is copied into it.
        MyBase.CloneHolder = ele
        Me.CloneDataImpl(ele)

        Return ele
        
    End Function

    Private Sub RTBranchPoint_Resize(ByVal sender As GraphicEditorLibIII.GraphicElement, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps each point at an edge midpoint. Dividing with / gives a Double that is rounded to
        ' even on conversion, so a width of 41 places the top point at x=20.
        If topCP IsNot Nothing Then topCP.MidPoint = New System.Drawing.Point(Me.Width / 2, 0)
        If leftCP IsNot Nothing Then leftCP.MidPoint = New System.Drawing.Point(0, Me.Height / 2)
        If rightCP IsNot Nothing Then rightCP.MidPoint = New System.Drawing.Point(Me.Width, Me.Height / 2)
        If bottomCP IsNot Nothing Then bottomCP.MidPoint = New System.Drawing.Point(Me.Width / 2, Me.Height)
    End Sub
#End Region

    Public Property TransformationIDNumber() As Integer
        Get
            Return _transformationIDNumber
        End Get
        Set(ByVal value As Integer)
            _transformationIDNumber = value
        End Set
    End Property

    Public Function getInnerTransformationID() As String
        ' Embeds the number in a fixed pattern; for 3 the result is \!\(d\_3\).
        Dim temp1 As String = "\!\(d\_" & TransformationIDNumber & "\)"
        Return temp1
    End Function

    Public Function getSubstitutionFromInnerTransformationIDToID() As String
        ' Produces "pattern -> ID", for example \!\(d\_3\) -> followed by this element's ID.
        Dim temp1 As String = getInnerTransformationID() & " -> " & Me.ID
        Return temp1
    End Function

    Public Function getSubstitutionFromInnerTransformationIDToName() As String
        Dim temp1 As String = getInnerTransformationID() & " -> "
        ' Uses the name when it is non-empty; otherwise the ID is wrapped in the same pattern as
        ' the ID number.
        If Me.Name IsNot Nothing AndAlso Me.Name.Length > 0 Then
            temp1 &= Me.Name
        Else
            temp1 &= "\!\(d\_" & Me.ID & "\)"
        End If

        Return temp1
    End Function


End Class
