' Draws a small filled circle that acts as a branch point, with four hidden connection points at
' the midpoints of its top, left, right and bottom edges. Two dropdown property entries choose
' whether and on which side the ID and the name are shown. Their change handlers store the choice
' and call updateInfoStrings, which builds one array of text lines per side; paintID_Name draws
' these arrays on screen and printID_Name renders them for printing. Connection points appear
' while the element is hovered, dragged over or selected, and a one-second timer hides them after
' a drag leaves or ends. The display settings and a transformation number are saved as XML
' attributes, and after loading, postLoadingXML rebinds the four point fields before rebuilding
' the text.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports GraphicEditorLibIII
Imports System.Windows.Forms
Imports MyMath
Imports MathLib
Imports BondGraphsLib
Imports C1.Win.C1Command
Imports C1.C1PrintDocument
Imports System.Threading
Imports System.Xml


''' <summary>
''' Connectable editor element whose only own children are the four connection points, created in
''' initializeComponents or rebound in attachConnectionPoints.
''' </summary>
Public Class RTBranchPoint
    Inherits BaseElementConnectable

    ''' <summary>
    ''' Where the ID label goes. Its integer value is used directly as an index into the dropdown
    ''' items, so the item order Nein, Oben, Unten, Links, Rechts has to agree with the enum's
    ''' numeric values for the right entry to be shown.
    ''' </summary>
    Friend _showID As TextAlignment
    Public Property PropertyListEntryShowID() As PropertyListEntry
    Get
        Return _entryShowID
    End Get
    Set(ByVal Value As PropertyListEntry)
        _entryShowID = Value
    End Set
    End Property
    Friend WithEvents _entryShowID As PropertyListEntry
    ''' <summary>
    ''' Maps the German dropdown label to a side; any other string leaves the default None, so the
    ''' ID is hidden. The labels are then rebuilt and the document refreshed.
    ''' </summary>
    Private Sub _entryShowID_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowID.PropertyChanged
        Dim nv As String = e.NewValue
        Dim ta As TextAlignment = TextAlignment.None
        If nv.Equals("Nein") Then
            ta = TextAlignment.None
        ElseIf nv.Equals("Oben") Then
            ta = TextAlignment.Top
        ElseIf nv.Equals("Unten") Then
            ta = TextAlignment.Bottom
        ElseIf nv.Equals("Links") Then
            ta = TextAlignment.Left
        ElseIf nv.Equals("Rechts") Then
            ta = TextAlignment.Right
        End If
        _showID = ta
        updateInfoStrings()
    End Sub

    Friend _showName As TextAlignment
    Public Property PropertyListEntryShowName() As PropertyListEntry
    Get
        Return _entryShowName
    End Get
    Set(ByVal Value As PropertyListEntry)
        _entryShowName = Value
    End Set
    End Property
    Friend WithEvents _entryShowName As PropertyListEntry
    ''' <summary>
    ''' Same label-to-side mapping as for the ID, applied to the name; both selections feed the same
    ''' per-side line arrays.
    ''' </summary>
    Private Sub _entryShowName_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowName.PropertyChanged
        Dim nv As String = e.NewValue
        Dim ta As TextAlignment = TextAlignment.None
        If nv.Equals("Nein") Then
            ta = TextAlignment.None
        ElseIf nv.Equals("Oben") Then
            ta = TextAlignment.Top
        ElseIf nv.Equals("Unten") Then
            ta = TextAlignment.Bottom
        ElseIf nv.Equals("Links") Then
            ta = TextAlignment.Left
        ElseIf nv.Equals("Rechts") Then
            ta = TextAlignment.Right
        End If
        _showName = ta
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Adds the two display dropdowns to the general category after the base properties. The
    ''' DropDownList style keeps the user to the five listed labels, which are exactly the ones the
    ''' change handlers recognise.
    ''' </summary>
    Public Overrides Sub createProperties()
        MyBase.createProperties()

        PropertyListEntryShowID = New PropertyListEntry(Nothing, "Zeige ID", "Nein")
        With PropertyListEntryShowID
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")
            ' Selects the item at the stored alignment's integer value; for example, a loaded
            ' showID of 2 selects the third entry, "Unten".
            Dim s As String = .ListProperty.Items(_showID)
            .Value = s
        End With
        PropertyCategoryAllgemein.addElement(PropertyListEntryShowID)

        PropertyListEntryShowName = New PropertyListEntry(Nothing, "Zeige Name", "Nein")
        With PropertyListEntryShowName
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")
            Dim s As String = .ListProperty.Items(_showName)
            .Value = s
        End With
        PropertyCategoryAllgemein.addElement(PropertyListEntryShowName)

    End Sub

    ''' <summary>
    ''' One-shot timer that hides the connection points one second after a drag leaves or ends.
    ''' DragEnter stops it, so a quick return keeps the points visible.
    ''' </summary>
    Protected WithEvents connectionPointTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' References to the four child connection points, used by the Resize handler to keep them on
    ''' the edge midpoints; each may be Nothing before initialisation or after Dispose.
    ''' </summary>
    Friend topCP As RTConnectionPoint
    Friend leftCP As RTConnectionPoint
    Friend rightCP As RTConnectionPoint
    Friend bottomCP As RTConnectionPoint

    Friend pen As New Pen(Color.Black, 2)
    ''' <summary>
    ''' Each array always keeps at least one element, because String.Split on an empty string
    ''' returns one empty entry; a side with nothing to show therefore paints one empty line.
    ''' </summary>
    Friend _topStrings() As String = {""}
    Friend _bottomStrings() As String = {""}
    Friend _leftStrings() As String = {""}
    Friend _rightStrings() As String = {""}

    ''' <summary>
    ''' Number embedded in the strings built by getInnerTransformationID; it is saved and copied on
    ''' cloning.
    ''' </summary>
    Friend _transformationIDNumber As Integer = 0

    Public Sub New()
        MyBase.New()
        createAll()
    End Sub
    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)
        createAll()
    End Sub

    ''' <summary>
    ''' Sets the fixed 12 by 12 non-resizable look and resets both labels to hidden. The property
    ''' entries may not exist yet during construction, so they are only synced when present.
    ''' </summary>
    Public Sub createAll()
        connectionPointTimer.Interval = 1000
        Me.Size = New Size(12, 12)
        Me.ForeColor = Color.Black
        Me.SelectedForeColor = Color.Black
        Me.HoverForeColor = Color.Black
        Me.BackColor = Color.White
        Me.SelectedBackColor = Color.Yellow
        Me.HoverBackColor = Color.Yellow
        Me.Resizable = False

        Me.Font = New Font("Arial", 10, FontStyle.Regular)
        _showID = TextAlignment.None
        _showName = TextAlignment.None
        If Not PropertyListEntryShowID Is Nothing Then _
                PropertyListEntryShowID.Value = PropertyListEntryShowID.ListProperty.Items(_showID)
        If Not PropertyListEntryShowName Is Nothing Then _
                PropertyListEntryShowName.Value = PropertyListEntryShowName.ListProperty.Items(_showName)
    End Sub

    Public Sub initializeComponents()
        Dim cp As RTConnectionPoint

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width / 2, 0)
        cp.Visible = False
        GraphicElements.Add(cp)
        topCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(0, Height / 2)
        cp.Visible = False
        GraphicElements.Add(cp)
        leftCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width, Height / 2)
        cp.Visible = False
        GraphicElements.Add(cp)
        rightCP = cp

        cp = New RTConnectionPoint(Document)
        cp.MidPoint = New Point(Width / 2, Height)
        cp.Visible = False
        GraphicElements.Add(cp)
        bottomCP = cp
    End Sub

    ''' <summary>
    ''' Rebinds the point fields by position and relies on the first four connection points being in
    ''' top, left, right, bottom order, which is the order initializeComponents adds them. With
    ''' fewer than four points, the fields keep their previous values.
    ''' </summary>
    Friend Sub attachConnectionPoints()
        If ConnectionPoints.Count >= 4 Then
            topCP = ConnectionPoints(0)
            leftCP = ConnectionPoints(1)
            rightCP = ConnectionPoints(2)
            bottomCP = ConnectionPoints(3)
        End If
    End Sub

    ''' <summary>
    ''' Drops the references to the child points before the base class disposes the element.
    ''' </summary>
    Public Overrides Sub Dispose()
        topCP = Nothing
        leftCP = Nothing
        rightCP = Nothing
        bottomCP = Nothing

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Hover or drag colours take precedence over selection colours, which take precedence over the
    ''' normal colours. The circle fills the element's local bounds.
    ''' </summary>
    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim col, textCol As Color
        If isMouseInside OrElse isDragging Then
            col = HoverForeColor
            textCol = HoverTextColor
        ElseIf Selected Then
            col = SelectedForeColor
            textCol = SelectedTextColor
        Else
            col = ForeColor
            textCol = TextColor
        End If

        Using br As New SolidBrush(col)
            g.FillEllipse(br, New Rectangle(0, 0, Width, Height))
        End Using

        ' The label frame is the bounds grown by 10 px on every side; for the 12 by 12 default it
        ' is (-10, -10, 32, 32), so the text sits 10 px away from the circle.
        paintID_Name(g, New Rectangle(-10, -10, Width + 20, Height + 20), Font, textCol)
    End Sub

    ''' <summary>
    ''' Builds the text for each side from the two alignment settings. The ID is placed first, and a
    ''' name on the same side goes on the next line, so with both set to Top the top array becomes
    ''' the ID followed by the name.
    ''' </summary>
    Public Sub updateInfoStrings()
        Dim strTop As String = ""
        Dim strBottom As String = ""
        Dim strLeft As String = ""
        Dim strRight As String = ""

        ' handle ID
        Select Case _showID
            Case TextAlignment.None
            Case TextAlignment.Top
                ' In the ID block every string is still empty, so the Else branch only matters in
                ' the name block below, when the name shares a side with the ID.
                If strTop.Length = 0 Then
                    strTop = ID
                Else
                    strTop = strTop & vbCrLf & ID
                End If
            Case TextAlignment.Bottom
                If strBottom.Length = 0 Then
                    strBottom = ID
                Else
                    strBottom = strBottom & vbCrLf & ID
                End If
            Case TextAlignment.Left
                If strLeft.Length = 0 Then
                    strLeft = ID
                Else
                    strLeft = strLeft & vbCrLf & ID
                End If
            Case TextAlignment.Right
                If strRight.Length = 0 Then
                    strRight = ID
                Else
                    strRight = strRight & vbCrLf & ID
                End If
        End Select

        'handle name
        Select Case _showName
            Case TextAlignment.None
            Case TextAlignment.Top
                If strTop.Length = 0 Then
                    strTop = Name
                Else
                    strTop = strTop & vbCrLf & Name
                End If
            Case TextAlignment.Bottom
                If strBottom.Length = 0 Then
                    strBottom = Name
                Else
                    strBottom = strBottom & vbCrLf & Name
                End If
            Case TextAlignment.Left
                If strLeft.Length = 0 Then
                    strLeft = Name
                Else
                    strLeft = strLeft & vbCrLf & Name
                End If
            Case TextAlignment.Right
                If strRight.Length = 0 Then
                    strRight = Name
                Else
                    strRight = strRight & vbCrLf & Name
                End If
        End Select

        ' Splits at the line feed, so each vbCrLf joining the ID and the name produces a separate
        ' array entry.
        Dim sepSign() As Char = vbLf.ToCharArray
        _topStrings = strTop.Split(sepSign)
        _bottomStrings = strBottom.Split(sepSign)
        _leftStrings = strLeft.Split(sepSign)
        _rightStrings = strRight.Split(sepSign)

        ' Refreshes only when the element belongs to a document; during construction there may be
        ' none.
        If Not Me.Document Is Nothing Then Document.Refresh()
    End Sub

    ''' <summary>
    ''' Draws the four line arrays around rect in screen coordinates. Top and bottom lines are
    ''' centred on the element width, and left and right blocks are centred vertically on rect.
    ''' </summary>
    Public Sub paintID_Name(ByVal g As Graphics, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
        Dim sb As New SolidBrush(col)

        If _topStrings.Length > 0 Then
            Dim lineheight As Integer = Font.Height
            ' Stacks the top lines upward so that the last one ends at rect.Y; with two lines, a
            ' font height of 16 and rect.Y of -10, the lines start at -42 and -26.
            Dim y As Integer = rect.Y - lineheight * _topStrings.Length
            Dim strlen As Integer
            For i As Integer = 0 To _topStrings.Length - 1
                strlen = g.MeasureString(_topStrings(i), Font).Width
                Dim x As Integer = (Width - strlen) / 2
                g.DrawString(_topStrings(i), Font, sb, x, y + lineheight * i)
            Next
        End If

        If _bottomStrings.Length > 0 Then
            Dim lineheight As Integer = Font.Height
            Dim y As Integer = rect.Y + rect.Height
            Dim strlen As Integer
            For i As Integer = 0 To _bottomStrings.Length - 1
                strlen = g.MeasureString(_bottomStrings(i), Font).Width
                Dim x As Integer = (Width - strlen) / 2
                g.DrawString(_bottomStrings(i), Font, sb, x, y + lineheight * i)
            Next
        End If

        ' Vertical start for the block is y = rect.Y + rect.Height/2 - lineheight*count/2; for
        ' rect (-10, -10, 32, 32) and one 16 px line, y = -10 + 16 - 8 = -2.
        If _leftStrings.Length > 0 Then
            Dim lineheight As Integer = Font.Height
            Dim y As Integer = rect.Y + CInt(rect.Height / 2.0) - CInt(lineheight * _leftStrings.Length / 2.0)
            Dim linelen As Integer
            Dim x As Integer = rect.X
            For i As Integer = 0 To _leftStrings.Length - 1
                linelen = g.MeasureString(_leftStrings(i), Font).Width
                ' Finds the leftmost start so that the widest line ends at rect.X; all lines share
                ' that x, giving a left-aligned block. For widths 30 and 50 with rect.X = -10, x
                ' becomes -60.
                If rect.X - linelen < x Then
                    x = rect.X - linelen
                End If
            Next
            For i As Integer = 0 To _leftStrings.Length - 1
                g.DrawString(_leftStrings(i), Font, sb, x, y + lineheight * i)
            Next
        End If

        If _rightStrings.Length > 0 Then
            Dim lineheight As Integer = Font.Height
            Dim y As Integer = rect.Y + CInt(rect.Height / 2.0) - CInt(lineheight * _rightStrings.Length / 2.0)
            ' Right-side text starts at the right edge of rect and needs no measuring.
            Dim x As Integer = rect.X + rect.Width
            For i As Integer = 0 To _rightStrings.Length - 1
                g.DrawString(_rightStrings(i), Font, sb, x, y + lineheight * i)
            Next
        End If
        sb.Dispose()
    End Sub

    ''' <summary>
    ''' Adds the same ellipse that OnPaint fills to the element's path, so the outline matches the
    ''' drawn circle.
    ''' </summary>
    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        grPath.AddEllipse(New Rectangle(0, 0, Width, Height))
    End Sub

    ''' <summary>
    ''' Uses the same colour precedence as OnPaint, but in page coordinates: the element's X and Y
    ''' shifted by the offsets, not local coordinates. The ellipse outline uses ForeColor and the
    ''' fill uses the state colour.
    ''' </summary>
    Public Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        Dim col, textCol As Color
        If isMouseInside OrElse isDragging Then
            col = HoverForeColor
            textCol = HoverTextColor
        ElseIf Selected Then
            col = SelectedForeColor
            textCol = SelectedTextColor
        Else
            col = ForeColor
            textCol = TextColor
        End If

        doc.RenderDirectEllipse(X - offsetX, Y - offsetY, Width, Height, ForeColor, 0, col)

        printID_Name(doc, New Rectangle(X - offsetX - 10, Y - offsetY - 10, Width + 20, Height + 20), Font, textCol)
    End Sub

    ''' <summary>
    ''' Print counterpart of paintID_Name using the print document's text measuring. Here top and
    ''' bottom lines are centred within rect's width, and each line is rendered in a box of its own
    ''' measured width.
    ''' </summary>
    Public Sub printID_Name(ByVal doc As C1.C1PrintDocument.C1PrintDocument, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
        If _topStrings.Length > 0 Then
            Dim lineheight As Integer = f.Height
            Dim y As Integer = rect.Y - lineheight * _topStrings.Length
            Dim strlen As Integer
            For i As Integer = 0 To _topStrings.Length - 1
                strlen = doc.MeasureDirectText(_topStrings(i), Nothing, f).Width
                doc.RenderDirectText(rect.X + CInt((rect.Width - strlen) / 2.0), y + lineheight * i, _
                            _topStrings(i), strlen, f, col, C1.C1PrintDocument.AlignHorzEnum.Center)
            Next
        End If

        If _bottomStrings.Length > 0 Then
            Dim lineheight As Integer = f.Height
            Dim y As Integer = rect.Y + rect.Height
            Dim strlen As Integer
            For i As Integer = 0 To _bottomStrings.Length - 1
                strlen = doc.MeasureDirectText(_bottomStrings(i), Nothing, f).Width
                doc.RenderDirectText(rect.X + CInt((rect.Width - strlen) / 2.0), y + lineheight * i, _
                            _bottomStrings(i), strlen, f, col, C1.C1PrintDocument.AlignHorzEnum.Center)
            Next
        End If

        If _leftStrings.Length > 0 Then
            Dim lineheight As Integer = Font.Height
            Dim y As Integer = rect.Y + CInt(rect.Height / 2.0) - CInt(lineheight * _leftStrings.Length / 2.0)
            Dim linelen As Integer
            Dim x As Integer = rect.X
            For i As Integer = 0 To _leftStrings.Length - 1
                linelen = doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width
                If rect.X - linelen < x Then
                    x = rect.X - linelen
                End If
            Next
            Dim strlen As Integer
            For i As Integer = 0 To _leftStrings.Length - 1
                ' Measures every left line a second time to give its render box the exact width; x
                ' was already fixed above from the widest line.
                strlen = doc.MeasureDirectText(_leftStrings(i), Nothing, f).Width
                doc.RenderDirectText(x, y + lineheight * i, _
                            _leftStrings(i), strlen, f, col, C1.C1PrintDocument.AlignHorzEnum.Left)
            Next
        End If

        If _rightStrings.Length > 0 Then
            Dim lineheight As Integer = Font.Height
            Dim y As Integer = rect.Y + CInt(rect.Height / 2.0) - CInt(lineheight * _rightStrings.Length / 2.0)
            Dim strlen As Integer
            Dim x As Integer = rect.X + rect.Width
            For i As Integer = 0 To _rightStrings.Length - 1
                strlen = doc.MeasureDirectText(_rightStrings(i), Nothing, f).Width
                doc.RenderDirectText(x, y + lineheight * i, _
                            _rightStrings(i), strlen, f, col, C1.C1PrintDocument.AlignHorzEnum.Left)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Selection shows all child elements and brings the branch point to the front; deselection
    ''' hides them again.
    ''' </summary>
    Private Sub RTBranchPoint_SelectedChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.SelectedChanged
        If Selected Then
            For Each ce As GraphicElement In GraphicElements
                ce.Visible = True
            Next
            Document.ToFront(Me)
        Else
            For Each ce As GraphicElement In GraphicElements
                ce.Visible = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' While the element is not selected, hovering reveals the connection points; when it is
    ''' selected they are already visible through SelectedChanged.
    ''' </summary>
    Private Sub RTBranchPoint_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseEnter
        If Not Selected Then
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = True
            Next
            Document.Refresh()
        End If
    End Sub

    Private Sub RTBranchPoint_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseLeave
        If Not Selected Then
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = False
            Next
            Document.Refresh()
        End If
    End Sub

    Private Sub RTBranchPoint_Connecting(ByVal sender As Object, ByVal e As GraphicEditorLibIII.ConnectionEventArgs) Handles Me.Connecting
        ' CType throws an InvalidCastException if the connecting element's parent is not a
        ' PathElement.
        Dim p As PathElement = CType(e.pp.Parent, PathElement)
    End Sub

    ''' <summary>
    ''' Stopping the timer first cancels a hide that an earlier DragLeave scheduled.
    ''' </summary>
    Private Sub RTBranchPoint_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.DragEnter
        connectionPointTimer.Stop()
        If Not Selected Then
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = True
            Next
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Hiding is delayed rather than immediate, so the points stay visible for a second after the
    ''' pointer drags away.
    ''' </summary>
    Private Sub RTBranchPoint_DragLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.DragLeave
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub

    Private Sub RTBranchPoint_DragEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal exclude As GraphicElement) Handles Me.DragEnd
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stops itself so it fires once per start. Selection is rechecked because it may have changed
    ''' during the delay, and a selected element keeps its points visible.
    ''' </summary>
    Private Sub connectionPointTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles connectionPointTimer.Tick
        connectionPointTimer.Stop()
        If Not Selected Then
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = False
            Next
            Document.Refresh()
        End If
    End Sub

    Private Sub RTBranchPoint_OpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal x As Integer, ByVal y As Integer) Handles Me.OpeningContextMenu
        Dim cmSubString As String = "RTBranchPoint - " & sender.ID
    End Sub

    ''' <summary>
    ''' The alignments are written as their integer values, which loadXMLAttributes parses back.
    ''' </summary>
    Public Overrides Sub saveXMLAttributes(ByVal writer As System.Xml.XmlTextWriter)
        MyBase.saveXMLAttributes(writer)
        writer.WriteAttributeString("showID", CInt(_showID).ToString())
        writer.WriteAttributeString("showName", CInt(_showName).ToString())
        writer.WriteAttributeString("transformationIDNum", "" & TransformationIDNumber)
    End Sub
    ''' <summary>
    ''' Missing attributes leave the current values unchanged; a present but non-numeric value makes
    ''' Integer.Parse throw a FormatException.
    ''' </summary>
    Public Overrides Sub loadXMLAttributes(ByVal reader As System.Xml.XmlTextReader)
        MyBase.loadXMLAttributes(reader)
        If reader.GetAttribute("showID") IsNot Nothing Then _showID = Integer.Parse(reader.GetAttribute("showID"))
        If reader.GetAttribute("showName") IsNot Nothing Then _showName = Integer.Parse(reader.GetAttribute("showName"))
        If reader.GetAttribute("transformationIDNum") IsNot Nothing Then TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
    End Sub
    ''' <summary>
    ''' The point fields must be rebound before the text is rebuilt, so that later resizes move the
    ''' loaded points.
    ''' </summary>
    Public Overrides Sub postLoadingXML()
        attachConnectionPoints()
        updateInfoStrings()
    End Sub
    ''' <summary>
    ''' Clone passes the new copy as master, so values flow from this instance into master. The
    ''' property entries there are synced only when they exist, and the labels are rebuilt
    ''' afterwards.
    ''' </summary>
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        MyBase.CloneDataImpl(master)
        Dim cg As RTBranchPoint = CType(master, RTBranchPoint)
        With cg
            .attachConnectionPoints()
            ._showID = _showID
            ._showName = _showName
            If Not .PropertyListEntryShowID Is Nothing Then _
                    .PropertyListEntryShowID.Value = .PropertyListEntryShowID.ListProperty.Items(_showID)
            If Not .PropertyListEntryShowName Is Nothing Then _
                    .PropertyListEntryShowName.Value = .PropertyListEntryShowName.ListProperty.Items(_showName)
            .updateInfoStrings()
            .TransformationIDNumber = TransformationIDNumber
        End With
    End Sub
    ''' <summary>
    ''' Creates the copy on the same document and registers it as CloneHolder before copying the
    ''' data.
    ''' </summary>
    Public Overloads Overrides Function Clone() As Object
        Dim g As New RTBranchPoint(Document)
        CloneHolder = g
        CloneDataImpl(g)
        Return g
    End Function

    ''' <summary>
    ''' Keeps each existing point on its edge midpoint; for example, a 12 by 12 element places the
    ''' top point at (6, 0) and the right point at (12, 6).
    ''' </summary>
    Private Sub RTBranchPoint_Resize(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.Resize
        If Not topCP Is Nothing Then topCP.MidPoint = New Point(Width / 2, 0)
        If Not leftCP Is Nothing Then leftCP.MidPoint = New Point(0, Height / 2)
        If Not rightCP Is Nothing Then rightCP.MidPoint = New Point(Width, Height / 2)
        If Not bottomCP Is Nothing Then bottomCP.MidPoint = New Point(Width / 2, Height)
    End Sub

    Public Property TransformationIDNumber() As Integer
        Get
            Return _transformationIDNumber
        End Get
        Set(ByVal Value As Integer)
            _transformationIDNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the inner identifier from the transformation number; a number of 3 yields
    ''' "\!\(b\_3\)".
    ''' </summary>
    Public Function getInnerTransformationID() As String
        Dim l As String = "\!\(b\_" & TransformationIDNumber & "\)"
        Return l
    End Function
    ''' <summary>
    ''' Produces a rule such as "\!\(b\_3\) -&gt; " followed by the element ID.
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToID() As String
        Dim l As String = getInnerTransformationID() & " -> " & ID
        Return l
    End Function
    ''' <summary>
    ''' Maps the inner identifier to the name. When the name is Nothing or empty, it uses the same
    ''' pattern around the ID instead, so an ID of B1 gives "\!\(b\_3\) -&gt; \!\(b\_B1\)".
    ''' </summary>
    Public Function getSubstitutionFromInnerTransformationIDToName() As String
        Dim l As String = getInnerTransformationID() & " -> "
        If (Not Name Is Nothing) AndAlso Name.Length > 0 Then
            l = l & Name
        Else
            l = l & "\!\(b\_" & ID & "\)"
        End If
        Return l
    End Function

    ''' <summary>
    ''' Rebuilds the labels after the base handling, because a shown ID must reflect the new value.
    ''' </summary>
    Public Overrides Sub OnIDChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs)
        MyBase.OnIDChanged(sender, e)

        updateInfoStrings()
    End Sub
    ''' <summary>
    ''' Likewise rebuilds the labels when the name changes, so a displayed name stays current.
    ''' </summary>
    Public Overrides Sub OnNameChanged(ByVal sender As GraphicElement, ByVal e As System.EventArgs)
        MyBase.OnNameChanged(sender, e)

        updateInfoStrings()
    End Sub
End Class
