' Models a fixed-size round summing node for a diagram editor. It paints and prints as an ellipse,
' with optional ID and Name labels placed on one of four sides. Four connection points sit at the
' top, left, right and bottom edges. The two drop-down property entries write _showID and
' _showName, and the ID/Name change overrides do the same on their side. Each path then calls
' updateInfoStrings, which rebuilds the four per-side line arrays that paintID_Name and
' printID_Name read. After XML loading or cloning, attachConnectionPoints must run before
' updateInfoStrings so the side fields point at the loaded connection points. The visibility of
' those points depends on selection, hover, drag events and a one-second timer.
Imports GraphicEditorLibIII
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Xml
Imports C1.C1PrintDocument

Public Class RTSumPoint : Inherits BaseElementConnectable
    Public Sub New()
        MyBase.New()

        ' Both constructors share this setup so that an element built with or without a document
        ' starts with identical styling and hidden labels.
        createAll()
    End Sub

    Public Sub New(ByVal doc As GraphicDocument)
        MyBase.New(doc)

        createAll()
    End Sub

    ''' <summary>
    ''' Applies default appearance and resets both label positions to none. The property entries may
    ''' not exist yet during construction, so they are only synced when non-null.
    ''' </summary>
    Public Sub createAll()
        ' After a drag leaves or ends, the connection points stay visible for this many
        ' milliseconds before the tick handler hides them.
        connectionPointTimer.Interval = 1000

        Size = New Size(30, 30)
        ForeColor = Drawing.Color.Black
        SelectedForeColor = Drawing.Color.Black
        HoverForeColor = Drawing.Color.Black
        BackColor = Drawing.Color.White
        SelectedBackColor = Drawing.Color.Yellow
        HoverBackColor = Drawing.Color.Yellow
        Resizable = False
        ' A 30x30 size puts the connection points at (15,0), (0,15), (30,15) and (15,30).
        Font = New Font("Arial", 10, FontStyle.Regular)
        _showID = TextAlignment.None
        _showName = TextAlignment.None
        If Not PropertyListEntryShowID Is Nothing Then
            ' The drop-down is indexed by the enum's integer value, so the list item order from
            ' createProperties must match the TextAlignment numbering.
            PropertyListEntryShowID.Value = PropertyListEntryShowID.ListProperty.Items(_showID)
        End If
        If Not PropertyListEntryShowName Is Nothing Then
            PropertyListEntryShowName.Value = PropertyListEntryShowName.ListProperty.Items(_showName)
        End If
    End Sub

    Public Sub initializeComponents()
        ' add connectionpoints
        Dim newCP As RTConnectionPoint
        newCP = New RTConnectionPoint(Me.Document)
        newCP.MidPoint = New Point(Me.Width / 2, 0)
        newCP.Visible = False
        GraphicElements.Add(newCP)
        topCP = newCP

        newCP = New RTConnectionPoint(Me.Document)
        newCP.MidPoint = New Point(0, Me.Height / 2)
        newCP.Visible = False
        GraphicElements.Add(newCP)
        leftCP = newCP

        newCP = New RTConnectionPoint(Me.Document)
        newCP.MidPoint = New Point(Me.Width, Me.Height / 2)
        newCP.Visible = False
        GraphicElements.Add(newCP)
        rightCP = newCP

        newCP = New RTConnectionPoint(Me.Document)
        newCP.MidPoint = New Point(Me.Width / 2, Me.Height)
        newCP.Visible = False
        GraphicElements.Add(newCP)
        bottomCP = newCP
    End Sub

    ''' <summary>
    ''' Rebinds the four side fields to existing connection points by position, assuming the order
    ''' top, left, right, bottom. With fewer than four points the fields keep their previous values,
    ''' which may be Nothing.
    ''' </summary>
    Friend Sub attachConnectionPoints()
        If ConnectionPoints.Count >= 4 Then
            topCP = ConnectionPoints(0)
            leftCP = ConnectionPoints(1)
            rightCP = ConnectionPoints(2)
            bottomCP = ConnectionPoints(3)
        End If
    End Sub

    Public Overrides Sub Dispose()
        topCP = Nothing
        leftCP = Nothing
        rightCP = Nothing
        bottomCP = Nothing

        ' The timer is stopped before disposal so that no tick reaches an element whose fields
        ' have already been cleared.
        connectionPointTimer.Stop()
        connectionPointTimer.Dispose()

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' WithEvents lets connectionPointTimer_Tick bind to this timer; it is created with the
    ''' instance, before either constructor body runs.
    ''' </summary>
    Protected WithEvents connectionPointTimer As New Timer
    ''' <summary>
    ''' These four references let the resize handler move each point without searching
    ''' ConnectionPoints; any of them can be Nothing until initializeComponents or
    ''' attachConnectionPoints has run.
    ''' </summary>
    Friend topCP As RTConnectionPoint
    Friend leftCP As RTConnectionPoint
    Friend rightCP As RTConnectionPoint
    Friend bottomCP As RTConnectionPoint

    Friend _propertyCatSumPoint As PropertyCategoryControl
    Public Property PropertyCategorySumPoint() As PropertyCategoryControl
        Get
            Return _propertyCatSumPoint
        End Get
        Set(ByVal value As PropertyCategoryControl)
            _propertyCatSumPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Where the ID and Name labels are drawn. Their integer values are stored in XML and also used
    ''' as drop-down indices.
    ''' </summary>
    Friend _showID As TextAlignment
    Friend _showName As TextAlignment
    ''' <summary>
    ''' WithEvents is what wires the PropertyChanged handlers below to whichever entry objects the
    ''' properties are assigned.
    ''' </summary>
    Friend WithEvents _entryShowID As PropertyListEntry, _entryShowName As PropertyListEntry
    Public Property PropertyListEntryShowID() As PropertyListEntry
        Get
            Return _entryShowID
        End Get
        Set(ByVal value As PropertyListEntry)
            _entryShowID = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the selected drop-down text back to an alignment and rebuilds the label lines. Any text
    ''' outside the five known entries falls back to None.
    ''' </summary>
    Private Sub _entryShowID_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowID.PropertyChanged
        Dim dummy As String = e.newValue
        Dim newAli As TextAlignment = TextAlignment.None
        If (dummy.Equals("Nein")) Then
            newAli = TextAlignment.None
        ElseIf (dummy.Equals("Oben")) Then
            newAli = TextAlignment.Top
        ElseIf (dummy.Equals("Unten")) Then
            newAli = TextAlignment.Bottom
        ElseIf (dummy.Equals("Links")) Then
            newAli = TextAlignment.Left
        ElseIf (dummy.Equals("Rechts")) Then
            newAli = TextAlignment.Right
        End If
        _showID = newAli

        updateInfoStrings()
    End Sub

    Public Property PropertyListEntryShowName() As PropertyListEntry
        Get
            Return _entryShowName
        End Get
        Set(ByVal value As PropertyListEntry)
            _entryShowName = value
        End Set
    End Property

    ''' <summary>
    ''' Same mapping as for the ID entry, applied to the Name label position.
    ''' </summary>
    Private Sub _entryShowName_PropertyChanged(ByVal sender As PropertyEntryControl, ByVal e As PropertyChangedEvent) Handles _entryShowName.PropertyChanged
        Dim dummy As String = e.newValue
        Dim newAli As TextAlignment = TextAlignment.None
        If (dummy.Equals("Nein")) Then
            newAli = TextAlignment.None
        ElseIf (dummy.Equals("Oben")) Then
            newAli = TextAlignment.Top
        ElseIf (dummy.Equals("Unten")) Then
            newAli = TextAlignment.Bottom
        ElseIf (dummy.Equals("Links")) Then
            newAli = TextAlignment.Left
        ElseIf (dummy.Equals("Rechts")) Then
            newAli = TextAlignment.Right
        End If
        _showName = newAli

        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Adds the two position drop-downs to the general category after the base properties. Each
    ''' entry is preselected from the current field, so a loaded or cloned position shows correctly.
    ''' </summary>
    Public Overrides Sub createProperties()
        MyBase.createProperties()
        Dim dummy As String

        PropertyListEntryShowID = New PropertyListEntry(Nothing, "Zeige ID", "Nein")
        With PropertyListEntryShowID
            ' DropDownList restricts input to the five entries, which keeps the text-to-alignment
            ' mapping in the handlers complete.
            .ListProperty.DropDownStyle = ComboBoxStyle.DropDownList
            .addEntry("Nein")
            .addEntry("Oben")
            .addEntry("Unten")
            .addEntry("Links")
            .addEntry("Rechts")
            ' Indexing Items with _showID selects the entry whose position equals the enum value;
            ' a stored value beyond the five entries would fail here.
            dummy = .ListProperty.Items(_showID)
            .Value = dummy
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
            dummy = .ListProperty.Items(_showName)
            .Value = dummy
        End With
        PropertyCategoryAllgemein.addElement(PropertyListEntryShowName)
    End Sub

    ''' <summary>
    ''' Each side starts with one empty line until updateInfoStrings replaces the arrays.
    ''' </summary>
    Friend _topStrings() As String = {""}
    Friend _bottomStrings() As String = {""}
    Friend _leftStrings() As String = {""}
    Friend _rightStrings() As String = {""}

    ' redefine OnPaint method
    Public Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The ellipse fills the element bounds and the label layout uses a rectangle grown by 10
        ' pixels on every side. At 30x30 that rectangle is (-10,-10,50,50).
        Dim g As Graphics = e.Graphics

        ' set colors
        Dim newBorderColor As Color
        Dim newBackColor As Color
        Dim newTextColor As Color
        ' Hover or drag styling takes priority over selection styling, so a selected element under
        ' the mouse is drawn with hover colors.
        If (isMouseInside OrElse isDragging) Then
            newBorderColor = HoverForeColor
            newBackColor = HoverBackColor
            newTextColor = HoverTextColor
        ElseIf (Selected) Then
            newBorderColor = SelectedForeColor
            newBackColor = SelectedBackColor
            newTextColor = SelectedTextColor
        Else
            newBorderColor = ForeColor
            newBackColor = BackColor
            newTextColor = TextColor
        End If
        Dim bg As New SolidBrush(newBackColor)
        g.FillEllipse(bg, New Rectangle(0, 0, Width, Height))
        ' Brush and pen are disposed right after use because OnPaint runs on every repaint.
        bg.Dispose()
        Dim p As New Pen(newBorderColor, 2)
        g.DrawEllipse(p, New Rectangle(0, 0, Width, Height))
        p.Dispose()
        paintID_Name(g, New Rectangle(-10, -10, Width + 20, Height + 20), Font, newTextColor)
    End Sub

    ''' <summary>
    ''' Builds up to one text per side from the ID and Name settings, then splits each into lines.
    ''' ID is placed first, so if both use Top the top text becomes ID, a new line, then Name.
    ''' Rebuilding from empty strings on each call means the old arrays are fully replaced, and the
    ''' document is refreshed when attached.
    ''' </summary>
    Public Sub updateInfoStrings()
        Dim topString As String = ""
        Dim bottomString As String = ""
        Dim leftString As String = ""
        Dim rightString As String = ""

        Select Case (_showID)
            Case TextAlignment.None
            Case TextAlignment.Top
                ' The strings start empty, so in this first Select the ID always becomes the whole
                ' text for its side.
                If (topString.Length = 0) Then
                    topString = ID
                Else
                    topString &= vbNewLine & ID
                End If
            Case TextAlignment.Bottom
                If (bottomString.Length = 0) Then
                    bottomString = ID
                Else
                    bottomString &= vbNewLine & ID
                End If
            Case TextAlignment.Left
                If (leftString.Length = 0) Then
                    leftString = ID
                Else
                    leftString &= vbNewLine & ID
                End If
            Case TextAlignment.Right
                If (rightString.Length = 0) Then
                    rightString = ID
                Else
                    rightString &= vbNewLine & ID
                End If
        End Select
        ' A second pass is needed because Name may target the same side as ID, in which case it is
        ' appended on a new line.
        Select Case (_showName)
            Case TextAlignment.None
            Case TextAlignment.Top
                If (topString.Length = 0) Then
                    topString = Name
                Else
                    topString &= vbNewLine & Name
                End If
            Case TextAlignment.Bottom
                If (bottomString.Length = 0) Then
                    bottomString = Name
                Else
                    bottomString &= vbNewLine & Name
                End If
            Case TextAlignment.Left
                If (leftString.Length = 0) Then
                    leftString = Name
                Else
                    leftString &= vbNewLine & Name
                End If
            Case TextAlignment.Right
                If (rightString.Length = 0) Then
                    rightString = Name
                Else
                    rightString &= vbNewLine & Name
                End If
        End Select
        ' Splitting on line feed turns each side text into one array element per label line. An
        ' empty side text still yields one empty element.
        Dim delimStr As [Char]() = vbLf.ToCharArray()
        _topStrings = topString.Split(delimStr)
        _bottomStrings = bottomString.Split(delimStr)
        _leftStrings = leftString.Split(delimStr)
        _rightStrings = rightString.Split(delimStr)

        ' Document may be Nothing for an element not yet placed, so refreshing is skipped then.
        If Not (Document Is Nothing) Then
            Document.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Draws the per-side lines around rect with the given brush color. Top lines are stacked
    ''' upward so the last one ends at rect.Y. Bottom lines start at rect's bottom. Left and right
    ''' blocks are vertically centred on rect.
    ''' </summary>
    Public Sub paintID_Name(ByVal g As Graphics, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
        Dim b As Brush = New SolidBrush(col)
        If (_topStrings.Length > 0) Then
            Dim stringHeight As Integer = Font.Height
            ' With a font height of 16 and two top lines, stringY = -10 - 32 = -42, so the lines
            ' sit at -42 and -26.
            Dim stringY As Integer = rect.Y - stringHeight * _topStrings.Length
            For ti As Integer = 0 To _topStrings.Length - 1
                Dim stringSizeF As SizeF = g.MeasureString(_topStrings(ti), Font)
                Dim stringWidth As Integer = stringSizeF.Width
                ' Horizontal centring uses the element Width rather than rect, so each top or
                ' bottom line is centred over the ellipse itself.
                g.DrawString(_topStrings(ti), Font, b, CInt((Width - stringWidth) / 2), stringY + (stringHeight * ti))
            Next
        End If
        If (_bottomStrings.Length > 0) Then
            Dim stringHeight As Integer = Font.Height
            Dim stringY As Integer = rect.Y + rect.Height
            For ti As Integer = 0 To _bottomStrings.Length - 1
                Dim stringSizeF As SizeF = g.MeasureString(_bottomStrings(ti), Font)
                Dim stringWidth As Integer = stringSizeF.Width
                g.DrawString(_bottomStrings(ti), Font, b, CInt((Width - stringWidth) / 2), stringY + (stringHeight * ti))
            Next
        End If
        If (_leftStrings.Length > 0) Then
            Dim stringHeight As Integer = Font.Height
            ' For one left line of height 16 in the 50-high paint rect: -10 + 25 - 8 = 7, so the
            ' line is centred at element y = 15.
            Dim stringY As Integer = rect.Y + CInt(rect.Height / 2) - CInt(stringHeight * _leftStrings.Length / 2)
            Dim xPos As Integer = rect.X
            For ti As Integer = 0 To _leftStrings.Length - 1
                Dim stringSizeF As SizeF = g.MeasureString(_leftStrings(ti), Font)
                Dim stringWidth As Integer = stringSizeF.Width
                ' The first pass finds the widest line so that all left lines share one x. Widths
                ' 20 and 35 give xPos = -10 - 35 = -45, so the block is left-aligned and its
                ' widest line ends at rect.X.
                If (rect.X - stringWidth < xPos) Then xPos = rect.X - stringWidth
            Next
            For ti As Integer = 0 To _leftStrings.Length - 1
                g.DrawString(_leftStrings(ti), Font, b, xPos, stringY + (stringHeight * ti))
            Next
        End If
        If (_rightStrings.Length > 0) Then
            Dim stringHeight As Integer = Font.Height
            Dim stringY As Integer = rect.Y + CInt(rect.Height / 2) - CInt(stringHeight * _rightStrings.Length / 2)
            ' Right labels need no measuring; they simply begin at the right edge of the grown
            ' rectangle.
            Dim xPos As Integer = rect.X + rect.Width
            For ti As Integer = 0 To _rightStrings.Length - 1
                g.DrawString(_rightStrings(ti), Font, b, xPos, stringY + (stringHeight * ti))
            Next
        End If
        b.Dispose()
    End Sub

    ' redefine OnDrawRegion method
    Public Overrides Sub OnDrawRegion(ByVal grPath As System.Drawing.Drawing2D.GraphicsPath)
        ' Contributes the same ellipse as OnPaint to the element's path, so the region matches the
        ' drawn circle rather than the bounding square.
        grPath.AddEllipse(New Rectangle(0, 0, Width, Height))
    End Sub

    ''' <summary>
    ''' Renders the same shape and labels into the print document at the element's own X/Y minus the
    ''' page offset. It applies the same color precedence as OnPaint.
    ''' </summary>
    Public Overrides Sub OnPrint(ByVal doc As C1.C1PrintDocument.C1PrintDocument, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        ' set colors
        Dim newBorderColor As Color
        Dim newBackColor As Color
        Dim newTextColor As Color
        If (isMouseInside OrElse isDragging) Then
            newBorderColor = HoverForeColor
            newBackColor = HoverBackColor
            newTextColor = HoverTextColor
        ElseIf (Selected) Then
            newBorderColor = SelectedForeColor
            newBackColor = SelectedBackColor
            newTextColor = SelectedTextColor
        Else
            newBorderColor = ForeColor
            newBackColor = BackColor
            newTextColor = TextColor
        End If
        doc.RenderDirectEllipse(X - offsetX, Y - offsetY, Width, Height, newBorderColor, 2, newBackColor)
        ' The label rectangle is grown by 10 on each side, as in OnPaint, but is given in page
        ' coordinates because direct rendering has no element-local origin.
        printID_Name(doc, New Rectangle(X - offsetX - 10, Y - offsetY - 10, Width + 20, Height + 20), Font, newTextColor)
    End Sub

    ''' <summary>
    ''' Mirrors paintID_Name for the print document, measuring each line with the document's own
    ''' text measurement. Unlike painting, top and bottom lines are centred within rect.
    ''' </summary>
    Public Sub printID_Name(ByVal doc As C1.C1PrintDocument.C1PrintDocument, ByVal rect As Rectangle, ByVal f As Font, ByVal col As Color)
        If (_topStrings.Length > 0) Then
            Dim stringHeight As Integer = f.Height
            Dim stringY As Integer = rect.Y - stringHeight * _topStrings.Length
            For ti As Integer = 0 To _topStrings.Length - 1
                Dim textWidth As Integer = doc.MeasureDirectText(_topStrings(ti), Nothing, f).Width
                doc.RenderDirectText(rect.X + CInt((rect.Width - textWidth) / 2), stringY + (stringHeight * ti), _topStrings(ti), textWidth, f, col, AlignHorzEnum.Center)
            Next
        End If
        If (_bottomStrings.Length > 0) Then
            Dim stringHeight As Integer = f.Height
            Dim stringY As Integer = rect.Y + rect.Height
            For ti As Integer = 0 To _bottomStrings.Length - 1
                Dim textWidth As Integer = doc.MeasureDirectText(_bottomStrings(ti), Nothing, f).Width
                doc.RenderDirectText(rect.X + CInt((rect.Width - textWidth) / 2), stringY + (stringHeight * ti), _bottomStrings(ti), textWidth, f, col, AlignHorzEnum.Center)
            Next
        End If
        If (_leftStrings.Length > 0) Then
            Dim stringHeight As Integer = Font.Height
            Dim stringY As Integer = rect.Y + CInt(rect.Height / 2) - CInt(stringHeight * _leftStrings.Length / 2)
            Dim xPos As Integer = rect.X
            For ti As Integer = 0 To _leftStrings.Length - 1
                Dim stringWidth As Integer = doc.MeasureDirectText(_leftStrings(ti), Nothing, f).Width
                ' As in painting, the widest left line sets a shared x so the block ends at
                ' rect.X. Each line is then measured again to give its render width.
                If (rect.X - stringWidth < xPos) Then xPos = rect.X - stringWidth
            Next
            For ti As Integer = 0 To _leftStrings.Length - 1
                Dim textWidth As Integer = doc.MeasureDirectText(_leftStrings(ti), Nothing, f).Width
                doc.RenderDirectText(xPos, stringY + (stringHeight * ti), _leftStrings(ti), textWidth, f, col, AlignHorzEnum.Left)
            Next
        End If
        If (_rightStrings.Length > 0) Then
            Dim stringHeight As Integer = Font.Height
            Dim stringY As Integer = rect.Y + CInt(rect.Height / 2) - CInt(stringHeight * _rightStrings.Length / 2)
            Dim xPos As Integer = rect.X + rect.Width
            For ti As Integer = 0 To _rightStrings.Length - 1
                Dim textWidth As Integer = doc.MeasureDirectText(_rightStrings(ti), Nothing, f).Width
                doc.RenderDirectText(xPos, stringY + (stringHeight * ti), _rightStrings(ti), textWidth, f, col, AlignHorzEnum.Left)
            Next
        End If
    End Sub

    ' redefine help methods
    Private Sub RTSumPoint_SelectedChanged(ByVal sender As GraphicElement, ByVal e As EventArgs) Handles Me.SelectedChanged
        ' Selection shows every child graphic element, not just the connection points, and moves
        ' the element to the front. Deselection hides them all again.
        If (Selected) Then
            ' add connectioPoints
            For Each ge As GraphicElement In GraphicElements
                ge.Visible = True
            Next

            ' bring element to the front
            Document.ToFront(Me)
        Else
            For Each ge As GraphicElement In GraphicElements
                ge.Visible = False
            Next
        End If
    End Sub

    Private Sub RTSumPoint_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseEnter
        ' Hover shows connection points only for unselected elements, because selection already
        ' made them visible and hiding on leave would otherwise undo that.
        If Not Selected Then
            ' add connectioPoints
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = True
            Next

            ' refresh document
            Document.Refresh()
        End If
    End Sub

    Private Sub RTSumPoint_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseLeave
        ' Hiding happens at once on mouse leave, but after a drag it is deferred through the timer
        ' instead.
        If Not Selected Then
            ' remove connectioPoints
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = False
            Next

            ' refresh document
            Document.Refresh()
        End If
    End Sub

    Private Sub RTSumPoint_Connecting(ByVal sender As Object, ByVal e As GraphicEditorLibIII.ConnectionEventArgs) Handles Me.Connecting
        Dim pe As PathElement = e.pp.Parent
    End Sub

    Private Sub RTSumPoint_DragEnter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.DragEnter
        ' Stopping the timer first cancels a pending hide from an earlier drag leave, so the
        ' points do not vanish while a drag is back over the element.
        connectionPointTimer.Stop()

        If Not Selected Then
            ' add connectioPoints
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = True
            Next

            ' refresh document
            Document.Refresh()
        End If
    End Sub

    Private Sub RTSumPoint_DragLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.DragLeave
        If Not Selected Then
            ' A delayed hide gives a dragged connection time to reach a point before the points
            ' disappear.
            connectionPointTimer.Start()
        End If
    End Sub

    Private Sub RTSumPoint_DragEnd(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal exclude As GraphicElement) Handles Me.DragEnd
        If Not Selected Then
            connectionPointTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' One-shot: the timer stops itself on the first tick. Points are hidden only if the element
    ''' did not become selected in the meantime.
    ''' </summary>
    Private Sub connectionPointTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles connectionPointTimer.Tick
        connectionPointTimer.Stop()

        If Not Selected Then
            ' remove connectioPoints
            For Each cp As ConnectionPoint In ConnectionPoints
                cp.Visible = False
            Next

            ' refresh document
            Document.Refresh()
        End If
    End Sub

    Private Sub RTSumPoint_OpeningContextMenu(ByVal sender As GraphicElement, ByVal cm As C1.Win.C1Command.C1ContextMenu, ByVal x As Integer, ByVal y As Integer) Handles Me.OpeningContextMenu
        Dim lb As String = ("RTSumPoint - " & sender.ID)
    End Sub

    ''' <summary>
    ''' Alignments are written as their integer values and read back with Integer.Parse in
    ''' loadXMLAttributes, so the two must stay in the same numeric form.
    ''' </summary>
    Public Overrides Sub saveXMLAttributes(ByVal writer As XmlTextWriter)
        MyBase.saveXMLAttributes(writer)

        writer.WriteAttributeString("showID", CInt(_showID).ToString())
        writer.WriteAttributeString("showName", CInt(_showName).ToString())
        writer.WriteAttributeString("transformationIDNum", "" & Me.TransformationIDNumber)
    End Sub

    Public Overrides Sub loadXMLAttributes(ByVal reader As XmlTextReader)
        MyBase.loadXMLAttributes(reader)

        ' A missing attribute keeps the current value, so older files load with the defaults from
        ' createAll; a non-numeric value makes Integer.Parse throw.
        If (Not reader.GetAttribute("showID") Is Nothing) Then
            _showID = Integer.Parse(reader.GetAttribute("showID"))
        End If
        If (Not reader.GetAttribute("showName") Is Nothing) Then
            _showName = Integer.Parse(reader.GetAttribute("showName"))
        End If
        If (Not reader.GetAttribute("transformationIDNum") Is Nothing) Then
            Me.TransformationIDNumber = Integer.Parse(reader.GetAttribute("transformationIDNum"))
        End If
    End Sub
    ''' <summary>
    ''' Runs after the whole element has been read: the side fields are rebound to the loaded
    ''' connection points, then the label lines are rebuilt from the loaded alignments.
    ''' </summary>
    Public Overrides Sub postLoadingXML()
        attachConnectionPoints()
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Despite its name, master is the new copy here; Clone passes the fresh instance. The With
    ''' block writes this element's settings into that copy.
    ''' </summary>
    Public Overrides Sub CloneDataImpl(ByVal master As GraphicElement)
        MyBase.CloneDataImpl(master)
        With CType(master, RTSumPoint)
            ' The copy's side fields are bound to its own connection points before anything else,
            ' assuming the base copy has already populated them in order.
            .attachConnectionPoints()
            ._showID = _showID
            ._showName = _showName
            If Not .PropertyListEntryShowID Is Nothing Then
                ' The copy's drop-downs are updated only if it already created its properties;
                ' otherwise createProperties will preselect from the copied fields later.
                .PropertyListEntryShowID.Value = .PropertyListEntryShowID.ListProperty.Items(_showID)
            End If
            If Not .PropertyListEntryShowName Is Nothing Then
                .PropertyListEntryShowName.Value = .PropertyListEntryShowName.ListProperty.Items(_showName)
            End If
            .updateInfoStrings()
            .TransformationIDNumber = Me.TransformationIDNumber
        End With
    End Sub

    Public Overrides Function Clone() As Object
        Dim myClone As New RTSumPoint(Document)
        ' CloneHolder is set before copying data, so the base cloning code can reach the new
        ' instance during CloneDataImpl.
        CloneHolder = myClone
        CloneDataImpl(myClone)
        Return myClone
    End Function

    ' resize Connection Points
    Private Sub RTSumPoint_Resize(ByVal sender As GraphicElement, ByVal e As System.EventArgs) Handles Me.Resize
        ' Each side point is re-centred on its edge after a size change. Point takes Integers, so
        ' an odd width such as 31 gives 31 / 2 = 15.5, which rounds to 16.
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

    ''' <summary>
    ''' Per-element number that is saved and loaded as transformationIDNum and copied by cloning.
    ''' getInnerTransformationID builds its identifier from it.
    ''' </summary>
    Friend _transformationIDNumber As Integer = 0
    Public Property TransformationIDNumber() As Integer
        Get
            Return _transformationIDNumber
        End Get
        Set(ByVal value As Integer)
            _transformationIDNumber = value
        End Set
    End Property

    Public Function getInnerTransformationID() As String
        ' Concatenates the number into a fixed literal pattern, so a value of 3 yields the text
        ' \!\(s\_3\).
        Dim tid As String = "\!\(s\_" & TransformationIDNumber & "\)"
        Return tid
    End Function

    Public Function getSubstitutionFromInnerTransformationIDToID() As String
        ' With number 3 and ID "S1" this returns "\!\(s\_3\) -> S1".
        Dim subst As String = getInnerTransformationID() & " -> " & ID
        Return subst
    End Function

    Public Function getSubstitutionFromInnerTransformationIDToName() As String
        Dim subst As String = getInnerTransformationID() & " -> "
        ' An empty or missing Name falls back to the ID in the same literal pattern, so number 3
        ' and ID "S1" give "\!\(s\_3\) -> \!\(s\_S1\)".
        If (Not Name Is Nothing AndAlso Name.Length > 0) Then
            subst &= Name
        Else
            subst &= "\!\(s\_" & ID & "\)"
        End If
        Return subst
    End Function

    ''' <summary>
    ''' Labels can show the ID, so the displayed lines are rebuilt whenever it changes.
    ''' </summary>
    Public Overrides Sub OnIDChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
        MyBase.OnIDChanged(sender, e)

        ' update System
        updateInfoStrings()
    End Sub

    ''' <summary>
    ''' Same as for the ID: a new Name must reach the cached label arrays before the next repaint.
    ''' </summary>
    Public Overrides Sub OnNameChanged(ByVal sender As GraphicElement, ByVal e As EventArgs)
        MyBase.OnNameChanged(sender, e)

        ' update System
        updateInfoStrings()
    End Sub

End Class
